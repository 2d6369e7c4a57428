/*
 * A template tag as read back: id and name.
 */
namespace MelreTor.ViewModels.Template
{
    public class TemplateTagGetViewModel
    {
        public int TemplateTagId { get; set; }
        public string Name { get; set; }
    }
}
