/*
 * Uploads a whole template: name, dates, owner, slides, metadata, audience view and initial
 * display settings in the create settings shape.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Template
{
    public class TemplateUploadViewModel
    {
        public string FileId { get; set; }
        public string TemplateName { get; set; }
        public DateTime CreatedDate { get; set; }
        public DateTime LastModifiedDate { get; set; }

        [Required]
        public string UserId { get; set; }

        /// <summary>
        /// [Required] on a list only rejects null, so an empty Slides list passes.
        /// </summary>
        [Required]
        public List<SlideViewModel> Slides { get; set; }
        /// <summary>
        /// Resolves to the Template-namespace type, which carries IsRequired and ValueType.
        /// </summary>
        public List<TemplateMetaDataViewModel> TemplateMetaData { get; set; }
        public AudienceViewModel AudienceView { get; set;}
        public TemplateSettingCreateViewModel TemplateSettings { get; set;}
    }
}
