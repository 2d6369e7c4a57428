/*
 * Renames a template by id and carries an audience view update object.
 */
namespace MelreTor.ViewModels.Template
{
    public class TemplateUpdateViewModel
    {
        public int TemplateId { get; set; }
        public string TemplateName { get; set; }
        public AudienceViewUpdateViewModel AudienceView { get; set; }
    }
}
