/*
 * A team's name, its color as three separate strings ColorSCR, ColorSCG and ColorSCB, and a
 * question id.
 */
namespace MelreTor.ViewModels.Template
{
    public class TeamViewModel
    {
        public string Name { get; set; }
        public string ColorSCR { get; set; }
        public string ColorSCG { get; set; }
        public string ColorSCB { get; set; }
        public int QuestionId { get; set; }
    }
}
