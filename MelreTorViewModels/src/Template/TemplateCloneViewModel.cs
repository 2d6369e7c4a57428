/*
 * Pairs a template id with a template name for cloning.
 */
namespace MelreTor.ViewModels.Template
{
    public class TemplateCloneViewModel
    {
        public int TemplateId { get; set; }
        public string TemplateName { get; set; }
    }
}
