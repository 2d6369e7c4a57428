using System.Collections.Generic;

namespace MelreTor.ViewModels.Template
{
    /// <summary>
    /// A template question with its answers and the voting rule it is decided by. Rule, pass
    /// percentage, grid type and result status travel as text.
    /// </summary>
    public class QuestionViewModel
    {
        public string Text { get; set; }
        public List<AnswerViewModel> Answers { get; set; }
        public string Rule { get; set; }
        public string DefinedPassPercentage { get; set; }
        public bool IsCustomSubRulePercent { get; set; }
        public bool IgnoreNonVoters { get; set; }
        public string GridType { get; set; }
        public string GroupField { get; set; }
        public string ResultStatus { get; set; }
        public string Notes { get; set; }
    }
}
