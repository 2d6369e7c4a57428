/*
 * Summary for one polled slide: its poll ordinal, image URL and its list of tally lines.
 */
using System.Collections.Generic;

namespace MelreTor.ViewModels.Report
{
    public class SlideResponseSummaryViewModel
    {
        public int PollOrdinal { get; set; }
        public string ImageURL { get; set; }
        public List<SlideResponseSummaryHelperViewModel> PollingData { get; set; }
    }
}
