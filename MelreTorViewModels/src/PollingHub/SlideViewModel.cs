/*
 * Holds slide state for the polling hub: URL, whether the slide is being polled or showing a
 * chart, and chart data keyed by int. It also holds the voting rules: option count, response limit
 * and its type, repeat selection, multi-vote and must-vote.
 */
using System.Collections.Generic;

namespace MelreTor.ViewModels.PollingHub
{
    public class SlideViewModel
    {
        public string URL;
        public bool IsBeingPolled;
        public bool IsChartShown;
        public Dictionary<int, int> ChartData;       
        public int AnswerOptions;
        public int MaxParticipantResponse;
        public string MaxParticipantResponseType;
        public bool AllowRepeatSelection;
        public bool IsMultiVote;
        public bool IsMustVote;

        /// <summary>
        /// Copies the six vote-rule fields into a new SlideVoteViewModel. URL, the polling and
        /// chart flags and ChartData are not carried over. A field added to both classes is only
        /// copied once it is also assigned here.
        /// </summary>
        public SlideVoteViewModel ToSlideVoteViewModel()
        {
            return new SlideVoteViewModel
            {

                AllowRepeatSelection=this.AllowRepeatSelection,
                AnswerOptions=this.AnswerOptions,
                IsMultiVote=this.IsMultiVote,
                IsMustVote=this.IsMustVote,
                MaxParticipantResponse=this.MaxParticipantResponse,
                MaxParticipantResponseType=this.MaxParticipantResponseType
            };
        }

    }
}
