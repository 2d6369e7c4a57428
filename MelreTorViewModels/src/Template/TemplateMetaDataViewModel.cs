using System;

namespace MelreTor.ViewModels.Template
{
    /// <summary>
    /// The Template-namespace metadata shape. Types inside MelreTor.ViewModels.Report resolve the
    /// same name to the Report class instead.
    /// </summary>
    public class TemplateMetaDataViewModel
    {
        public string MetaDataKey { get; set; }
        public string MetaDataValue { get; set; }
        public bool IsRequired { get; set; }
        public int ValueType { get; set; }
    }
}
