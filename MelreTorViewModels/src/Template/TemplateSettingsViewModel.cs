/*
 * A compact settings shape named differently from the template setting models: one FontSize and
 * FontColor, Opacity, and a single ColorPalette string where those models have ten option color
 * properties. Its strings default to empty.
 */
using System;

namespace MelreTor.ViewModels.Template
{
    public class TemplateSettingsViewModel
    {
        public double FontSize { get; set; }
        public string FontColor { get; set; } = String.Empty;
        public string ColorPalette { get; set; } = String.Empty;
        public string ChartType { get; set; } = String.Empty;
        public bool ShowChart { get; set; }
        public double Opacity { get; set; }
        public int ChartValueDecimalPlaces { get; set; }
        public string MessagePosition { get; set; } = String.Empty;
        public string MessageBackgroundColor { get; set; } = String.Empty;
        public string ChartValuesType { get; set; } = String.Empty;
        public string ChartLabelType { get; set; } = String.Empty;
    }
}
