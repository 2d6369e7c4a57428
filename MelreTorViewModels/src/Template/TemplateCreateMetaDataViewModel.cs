/*
 * Adds one metadata key/value pair to the template given by id.
 */
namespace MelreTor.ViewModels.Template
{
    public class TemplateCreateMetaDataViewModel
    {
        public int TemplateId { get; set; }
        public string MetaDataKey { get; set; }
        public string MetaDataValue { get; set; }
    }
}
