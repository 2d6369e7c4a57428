/*
 * One tally line in a slide summary: question and answer labels, a count and a percent.
 */
namespace MelreTor.ViewModels.Report
{
    public class SlideResponseSummaryHelperViewModel
    {
        public string QuestionLabel { get; set; }
        public int Count { get; set; }
        public double Percent { get; set; }
        public string AnwerLabel { get; set; }
    }
}
