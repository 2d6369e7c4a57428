/*
 * Changes a template's display settings, found by TemplateSettingId, with the same chart and
 * message fields as the get model, decimal places and message text included.
 */
namespace MelreTor.ViewModels.Template
{
    public class TemplateSettingUpdateViewModel
    {
        /// <summary>
        /// Non-nullable, so an omitted id binds as 0.
        /// </summary>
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
        public int ChartValueDecimalPlaces { get; set; }
        public string ChartValuesType { get; set; }
        public string ChartLabelType { get; set; }
        public bool ShowChart { get; set; }
        public string MessagePosition { get; set; }
        public string MessageBackgroundColor { get; set; }
        public string MessageFontColor { get; set; }
        public double MessageFontSize { get; set; }
        public double MessageBackgroundOpacity { get; set; }
        /// <summary>
        /// Last member; the get model's LastModifiedDate, KeepAlive, KeepAliveTimeoutDays and
        /// RemoveVote have no counterpart here.
        /// </summary>
        public string MessageText { get; set; }
    }
}
