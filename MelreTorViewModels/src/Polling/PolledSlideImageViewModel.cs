/*
 * Carries one slide image as a Base64 string, with its type and ordinal.
 */
namespace MelreTor.ViewModels.Polling
{
    public class PolledSlideImageViewModel
    {
        public string ImageBase64 { get; set; }
        public string ImageType { get; set; }
        public int ImageOrdinal { get; set; }
    }
}
