/*
 * Detailed view of one polling record: ids, dates, template name and metadata, per-slide details
 * and session messages.
 */
using MelreTor.ViewModels.Template;
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Polling
{
    public class PollingDataDetailsViewModel
    {
        public int PollingDataId { get; set; }
        public int TemplateId { get; set; }
        /// <summary>
        /// Nullable, and its name starts lowercase, so a serializer that keeps member names as
        /// written emits participantListId while the other members start uppercase.
        /// </summary>
        public int? participantListId { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public DateTime LastModifiedDate { get; set; }
        public string TemplateName { get; set; }
        public List<TemplateMetaDataViewModel> TemplateMetaData { get; set; }
        public List<PolledSlideDetailViewModel> PolledSlides { get; set; } 
        public List<PollingSessionMessageViewModel> PollingSessionMessages { get; set; }
    }
}
