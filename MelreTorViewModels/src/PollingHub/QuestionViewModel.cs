/*
 * Gives a question's text with its answer options and teams. Both lists stay null until assigned.
 */
using System.Collections.Generic;

namespace MelreTor.ViewModels.PollingHub
{
    public class QuestionViewModel
    {
        public string Text;
        public List<SlideAnswerViewModel> Answers;
        public List<TeamViewModel> Teams;
    }
}
