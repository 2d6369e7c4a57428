/*
 * Top-level per-slide report: template name, Report-namespace key/value metadata, date, a poll
 * count set apart from the list, and the slide summaries.
 */
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Report
{
    public class SlidesResponseSummaryReportViewModel
    {
        public string TemplateName { get; set; }
        public List<TemplateMetaDataViewModel> TemplateMetaData { get; set; }
        public DateTime Date { get; set; }
        public int NumberOfPolls { get; set; }
        public List<SlideResponseSummaryViewModel> SlideResponseData { get; set; }
    }
}
