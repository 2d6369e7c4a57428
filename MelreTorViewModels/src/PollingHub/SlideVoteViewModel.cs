/*
 * Holds only a slide's voting rules, as filled by SlideViewModel.ToSlideVoteViewModel.
 */
namespace MelreTor.ViewModels.PollingHub
{
    public class SlideVoteViewModel
    {
        public int AnswerOptions;        
        public bool IsMultiVote;        
        public bool IsMustVote;
        public int MaxParticipantResponse;
        public string MaxParticipantResponseType;
        public bool AllowRepeatSelection;
    }
}
