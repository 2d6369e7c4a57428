/*
 * Display settings for creating a template's settings: chart type, ten numbered option colors,
 * value and label display, chart visibility and message styling. Unlike the get and update models
 * it has no ChartValueDecimalPlaces or MessageText.
 */
namespace MelreTor.ViewModels.Template
{
    public class TemplateSettingCreateViewModel
    {
        /// <summary>
        /// Nullable, so settings can be created without a template id.
        /// </summary>
        public int? TemplateId { get; set; }
        public string TemplateName { get; set; }
        public string DefaultChartType { get; set; }
        /// <summary>
        /// Ten fixed slots, ChartOption1Color through ChartOption10Color, rather than a list; an
        /// eleventh color would need a new property here and in the get and update models.
        /// </summary>
        public string ChartOption1Color { get; set; }
        public string ChartOption2Color { get; set; }
        public string ChartOption3Color { get; set; }
        public string ChartOption4Color { get; set; }
        public string ChartOption5Color { get; set; }
        public string ChartOption6Color { get; set; }
        public string ChartOption7Color { get; set; }
        public string ChartOption8Color { get; set; }
        public string ChartOption9Color { get; set; }
        public string ChartOption10Color { get; set; }
        public string ChartValuesType { get; set; }
        public string ChartLabelType { get; set; }
        public bool ShowChart { get; set; }
        public string MessagePosition { get; set; }
        public string MessageBackgroundColor { get; set; }
        public string MessageFontColor { get; set; }
        public double MessageFontSize { get; set; }
        public double MessageBackgroundOpacity { get; set; }
    }
}
