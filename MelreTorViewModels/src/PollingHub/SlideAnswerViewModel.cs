/*
 * Describes one answer choice on a slide: its ordinal, label type and label, text, weight, points,
 * correctness and group id.
 */
namespace MelreTor.ViewModels.PollingHub
{
    public class SlideAnswerViewModel
    {
        public int AnswerOrdinal;        
        public int OrdinalLabelType;        
        public string AnswerLabel;        
        public string AnswerText;        
        public int AnswerWeight;        
        public int AnswerPoints;        
        public bool AnswerIsCorrect;        
        public int AnswerGroupId;               

    }
}
