/*
 * Template display settings as read back: every field of the create model plus the settings id,
 * decimal places, message text, last-modified time and the keep-alive and remove-vote options.
 */
using System;

namespace MelreTor.ViewModels.Template
{
    public class TemplateSettingGetViewModel
    {
        public int TemplateSettingId { get; set; }
        public int? TemplateId { get; set; }
        public string TemplateName { get; set; }
        public string DefaultChartType { get; set; }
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
        /// <summary>
        /// Present here and in the update model but not in the create model.
        /// </summary>
        public int ChartValueDecimalPlaces { get; set; }
        public string ChartValuesType { get; set; }
        public string ChartLabelType { get; set; }
        public bool ShowChart { get; set; }
        public string MessagePosition { get; set; }
        public string MessageBackgroundColor { get; set; }
        public string MessageFontColor { get; set; }
        /// <summary>
        /// Font size and opacity are doubles, and nothing in this class limits their range.
        /// </summary>
        public double MessageFontSize { get; set; }
        public double MessageBackgroundOpacity { get; set; }
        /// <summary>
        /// The update model has no timestamp member, so this value only flows outward.
        /// </summary>
        public DateTime LastModifiedDate { get; set; }
        public string MessageText { get; set; }
        /// <summary>
        /// KeepAlive, KeepAliveTimeoutDays and RemoveVote appear only in this model, so neither the
        /// create nor the update model can carry them in.
        /// </summary>
        public bool KeepAlive { get; set; }
        public int KeepAliveTimeoutDays { get; set; }
        public bool RemoveVote { get; set; }
    }
}
