/*
 * Identifies a polling session by access key, polling data id and template id. A larger class with
 * the same name lives in PollingHub.
 */
using System.Web;

namespace MelreTor.ViewModels.Polling {
    public class PollingViewModel {        
        public string AccessKey { get; set; }                      
        public int PollingDataId { get; set; }        
        public int TemplateId { get; set; }
    }
}
