/*
 * Full template as read back: slides in detail form, metadata entries with ids, audience view,
 * tags and the read-side settings model.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Template
{
    public class TemplateViewModel
    {
        /// <summary>
        /// Being an int, this is never null, so [Required] accepts any value, 0 included.
        /// </summary>
        [Required]
        public int TemplateId { get; set; }
        public string TemplateName { get; set; }
        public DateTime LastModifiedDate { get; set; }
        public DateTime CreatedDate { get; set; }

        [Required]
        public string UserId { get; set; }

        /// <summary>
        /// An empty list passes [Required], which only rejects null.
        /// </summary>
        [Required]
        public List<SlideDetailViewModel> Slides { get; set; }
        public List<TemplateGetMetaDataViewModel> TemplateMetaData { get; set; }
        public AudienceViewModel AudienceView { get; set; }
        public List<TemplateTagGetViewModel> TemplateTags { get; set;}
        public TemplateSettingGetViewModel TemplateSettings { get; set; }

    }
}
