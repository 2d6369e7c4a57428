/*
 * Holds a team's name, its color split across ColorSCR, ColorSCG and ColorSCB as strings, and a
 * question id.
 */
namespace MelreTor.ViewModels.PollingHub
{
    public class TeamViewModel
    {
        public string Name;        
        public string ColorSCR;
        public string ColorSCG;
        public string ColorSCB;
        public int QuestionId;        

    }
}
