/*
 * Changes the key and value of one metadata entry, found by its id.
 */
namespace MelreTor.ViewModels.Template
{
    public class TemplateUpdateMetaDataViewModel
    {
        public int TemplateMetaDataId { get; set; }
        public string MetaDataKey { get; set; }
        public string MetaDataValue { get; set; }
    }
}
