namespace MelreTor.ViewModels.Template
{
    /// <summary>
    /// One slide read back by id, in the same shape as a slide of a full template.
    /// </summary>
    public class SlideGetViewModel : SlideDetailViewModel
    {
    }
}
