/*
 * Per-slide detail within a polling record: poll and slide ordinals, answer count, time window,
 * image URL and participant responses.
 */
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Polling
{
    public class PolledSlideDetailViewModel
    {
        public int SlideId { get; set; }
        public int PollOrdinal { get; set; }
        public int PollAnswerCount { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public string ImageURL { get; set; }
        /// <summary>
        /// No initializer, so this is null until assigned.
        /// </summary>
        public List<ParticipantResponseViewModel> ParticipantsResponse { get; set; }
        public int SlideOrdinal { get; set; }
    }
}
