/*
 * Key/value metadata pair used by the report types in this namespace.
 */
namespace MelreTor.ViewModels.Report
{
    public class TemplateMetaDataViewModel
    {
        public string MetaDataKey { get; set; }
        public string MetaDataValue { get; set; }
    }
}
