/*
 * Per-participant report entry: identity strings, the answered questions, and answered count,
 * correct percentage and points, which this class stores but does not compute from the list.
 */
using System.Collections.Generic;

namespace MelreTor.ViewModels.Report
{
    public class ParticipantResponseSummaryViewModel
    {
        public string KeypadId { get; set; }
        public string ParticipantName { get; set; } 
        public string ParticipantKey { get; set; }
        public List<ParticipantResponseQuestionAnswerViewModel> ParticipantResponse { get; set; }
        public int AnsweredCount { get; set; }
        public double CorrectPercentage { get; set; }
        public int Points { get; set; }
    }
}
