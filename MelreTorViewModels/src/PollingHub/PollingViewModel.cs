/*
 * Session-level settings for the polling hub. They include ids and token, the current slide,
 * message text and the participant limit. Chart, keep-alive and vote-removal options follow, along
 * with whether a web projector is allowed.
 */
using System.Collections.Generic;

namespace MelreTor.ViewModels.PollingHub
{
    public  class PollingViewModel 
    {
        public string AccessKey { get; set; }
        public int PollingDataId { get; set; }
        public int TemplateId { get; set; }
        public string Token { get; set; }
        public int SlideNumber { get; set; }
        public int SlideId { get; set; }
        public string TextMessage { get; set; }
        public int MaximumParticipants { get; set; }
        public bool ShowChart { get; set; }
        public bool KeepAlive { get; set; }
        /// <summary>
        /// Counts days and sits beside the KeepAlive flag.
        /// </summary>
        public int KeepAliveTimeoutDays { get; set; }
        public bool CanParticipantRemoveVote { get; set; }
        public bool IsWebProjectorAllowed { get; set; }
        /// <summary>
        /// Null until assigned, since nothing here initializes the list.
        /// </summary>
        public List<string> ParticipantGroupColumnNames { get; set; }
    }
}
