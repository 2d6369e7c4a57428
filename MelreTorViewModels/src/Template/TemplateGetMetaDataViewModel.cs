/*
 * One stored metadata entry with its own id, key, value, required flag and integer value type.
 */
using System;

namespace MelreTor.ViewModels.Template
{
    public class TemplateGetMetaDataViewModel
    {
        public int TemplateMetaDataId { get; set; }
        public string MetaDataKey { get; set; }
        public string MetaDataValue { get; set; }
        public bool IsRequired { get; set; }
        public int ValueType { get; set; }
    }
}
