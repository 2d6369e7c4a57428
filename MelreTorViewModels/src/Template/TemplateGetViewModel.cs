/*
 * Template as read back: id, name, owner, last-modified time, a slide image URL, metadata entries
 * with their ids, and an audience view object.
 */
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Template
{
    public class TemplateGetViewModel
    {
        public int TemplateId { get; set; }
        public string TemplateName { get; set; }
        public DateTime LastModifiedDate { get; set; }
        public string UserId { get; set; }
        public string SlideImageURL { get; set; }
        public List<TemplateGetMetaDataViewModel> TemplateMetaData { get; set; }
        public AudienceViewModel AudienceView { get; set; }
    }
}
