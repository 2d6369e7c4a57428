/*
 * Carries the voting grid's display options as one flat object with no logic of its own;
 * PollHubProxy.UpdateGridSettings hands an instance to ProjectorHubProxy.
 */
namespace PollHubProxyForWPF.Models
{
    /// <summary>
    /// The voting grid's display settings as the web projector receives them; colours travel as
    /// their text.
    /// </summary>
    public class GridSettings
    {
        public bool ShowAvatar { get; set; }
        public bool ShowKeypadID { get; set; }
        public bool ShowNames { get; set; }
        public bool ShowTotal { get; set; }
        public bool GroupAnswers { get; set; }
        public bool ShowSubTotal { get; set; }
        /// <summary>
        /// TopicText, like ListDirection and ResultsDisplay below, is an integer choice rather than
        /// a flag, and the values it may take are not defined here.
        /// </summary>
        public int TopicText { get; set; }
        public bool ShowVotes { get; set; }
        public bool ShowStatusBar { get; set; }
        public bool TruncateText { get; set; }
        public bool ShowIndicator { get; set; }
        public int ListDirection { get; set; }
        public string FontColor { get; set; }
        public string BackColor { get; set; }
        public string IndicatorColor { get; set; }
        public bool IsCompactLayout { get; set; }
        public bool DontShowSidebarOnStart { get; set; }
        public bool DelayResults { get; set; }
        /// <summary>
        /// UpdateGridResultsDisplay sends this one value alone, so it can change without resending
        /// the whole settings object.
        /// </summary>
        public int ResultsDisplay { get; set; }
        public bool Force100Percent { get; set; }
        public bool ShowHeader { get; set; }
        public bool ShowChart { get; set; }
        public bool DelaySubtotal { get; set; }
        public int NoOfDecimalPlaces { get; set; }
        public bool ShowColorBlind { get; set; }
        public bool HighlightWinner { get; set; }
        public bool SortParticipants { get; set; }
        public double CategoryFontSize { get; set; }
    }
}
