/*
 * Holds a question's text, notes and answers, each initialized so a new instance starts with empty
 * strings and an empty answer list rather than nulls.
 */
using System;
using System.Collections.Generic;

using MelreTor.ViewModels.Template;

namespace MelreTor.ViewModels.Polling
{
    public class NonPolledQuestionViewModel
    {
        public string Notes { get; set; } = String.Empty;
        public string QuestionText { get; set; } = String.Empty;
        public List<AnswerViewModel> Answers { get; set; } = new List<AnswerViewModel>();
    }
}
