namespace MelreTor.ViewModels.Template
{
    /// <summary>
    /// The audience view sent with a template update; it carries the same chart options.
    /// </summary>
    public class AudienceViewUpdateViewModel : AudienceViewModel
    {
    }
}
