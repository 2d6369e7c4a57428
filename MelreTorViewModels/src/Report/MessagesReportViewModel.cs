/*
 * Report of one session's messages, with template name, date and metadata. Even with the Template
 * namespace imported, TemplateMetaDataViewModel here binds to the Report type, key and value only,
 * because a type in the enclosing namespace wins over a using directive.
 */
using MelreTor.ViewModels.Polling;
using MelreTor.ViewModels.Template;
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Report
{
    public class MessagesReportViewModel
    {
        public string TemplateName { get; set; }
        public DateTime Date { get; set; }
        public List<TemplateMetaDataViewModel> TemplateMetaData { get; set; }
        /// <summary>
        /// Set separately; nothing here ties it to the count of Messages.
        /// </summary>
        public int NumberOfMessages { get; set; }
        public List<PollingSessionMessageViewModel> Messages { get; set; }
    }
}
