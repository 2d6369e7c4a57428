/*
 * Template summary row: id, name and last-modified time, with no metadata or slides.
 */
using System;

namespace MelreTor.ViewModels.Template
{
    public class TemplateGetInfoViewModel
    {
        public int TemplateId { get; set; }
        public string TemplateName { get; set; }
        public DateTime LastModifiedDate { get; set; }
    }
}
