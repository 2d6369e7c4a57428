/*
 * Holds one slide image as base64 text with its image type, keyed by user id and slide ordinal.
 */
namespace MelreTor.ViewModels.Helper
{
    public class ImageViewModel
    {
        public string UserId { get; set; }
        public int SlideOrdinal { get; set; }
        public string ImageBase64 { get; set; }
        public string ImageType { get; set; }
    }
}
