/*
 * Summary row for a polling record: id, template name, polling start and end, and last-modified
 * time.
 */
using System;

namespace MelreTor.ViewModels.Polling
{
    public class PollingDataGetInfoViewModel
    {
        public DateTime LastModifiedDate { get; set; }
        public DateTime PollingStartDate { get; set; }
        public DateTime PollingEndDate { get; set; }
        public string TemplateName { get; set; }
        public int PollingDataId { get; set; }
    }
}
