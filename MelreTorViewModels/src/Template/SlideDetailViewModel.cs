namespace MelreTor.ViewModels.Template
{
    /// <summary>
    /// A template slide as the service returns it in full: the SlideViewModel fields plus audio,
    /// timeline and visibility.
    /// </summary>
    public class SlideDetailViewModel : SlideViewModel
    {
        public bool HasAudio { get; set; }
        public string AudioURL { get; set; }
        public bool IsTimeline { get; set; }
        public bool IsVisible { get; set; }
    }
}
