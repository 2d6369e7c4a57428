/*
 * One question-and-answer line in a participant's report: labels, question text, a correctness
 * flag, points and the poll ordinal.
 */
namespace MelreTor.ViewModels.Report
{
    public class ParticipantResponseQuestionAnswerViewModel
    {
        public string QuestionLabel { get; set; }
        public string QuestionText { get; set; }
        public string AnswerLabel { get; set; }
        public bool IsCorrect { get; set; }
        public int Points { get; set; }
        public int PollOrdinal { get; set; }
    }
}
