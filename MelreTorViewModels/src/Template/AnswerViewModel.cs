namespace MelreTor.ViewModels.Template
{
    /// <summary>
    /// One answer option of a template question, with its scoring data. OrdinalLabelType carries
    /// the label type as its number.
    /// </summary>
    public class AnswerViewModel
    {
        public int AnswerOrdinal { get; set; }
        public int OrdinalLabelType { get; set; }
        public string AnswerText { get; set; }
        public int AnswerWeight { get; set; }
        public int AnswerPoints { get; set; }
        public bool AnswerIsCorrect { get; set; }
        public int AnswerGroupId { get; set; }
    }
}
