/*
 * Top-level participant report: template name, Report-namespace key/value metadata, date, a
 * participant count set apart from the list, and one summary per participant.
 */
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Report
{
    public class ParticipantsResponseSummaryReportViewModel
    {
        public string TemplateName { get; set; }
        public List<TemplateMetaDataViewModel> TemplateMetaData { get; set; }
        public DateTime Date { get; set; }
        public int NumberOfParticipants { get; set; }
        public List<ParticipantResponseSummaryViewModel> ParticipantsResponseSummary { get; set; }
    }
}
