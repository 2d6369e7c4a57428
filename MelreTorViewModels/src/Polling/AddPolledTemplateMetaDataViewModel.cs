/*
 * Carries one metadata key and value to attach to a polling record by PollingDataId, with a
 * required flag and an integer value type.
 */
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class AddPolledTemplateMetaDataViewModel
    {
        public int PollingDataId { get; set; }
        public string MetaDataKey { get; set; }
        public string MetaDataValue { get; set; }
        public bool IsRequired { get; set; }
        public int ValueType { get; set; }
    }
}
