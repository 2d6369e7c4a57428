/*
 * Repeats the fields of PollingDataGetInfoViewModel without inheriting from it, and adds an image
 * URL and the template metadata list.
 */
using MelreTor.ViewModels.Template;
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Polling
{
    public class PollingDataGetViewModel
    {
        public string ImageUrl { get; set; }
        public DateTime LastModifiedDate { get; set; }
        public DateTime PollingStartDate { get; set; }
        public DateTime PollingEndDate { get; set; }
        public string TemplateName { get; set; }
        public int PollingDataId { get; set; }
        public List<TemplateMetaDataViewModel> TemplateMetaData { get; set; }
    }
}
