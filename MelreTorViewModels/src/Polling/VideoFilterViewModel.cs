/*
 * Links one video filter id to one polled slide id.
 */
namespace MelreTor.ViewModels.Polling
{
    
    public class VideoFilterViewModel
    {
        public int VideoFilterId { get; set; }                        
        public int PolledSlideId { get; set; }        
    }
}
