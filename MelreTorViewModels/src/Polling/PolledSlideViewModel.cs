/*
 * Full state of one polled slide: ordinals, answer count, time window, nested responses, images
 * and video filters, plus rule, pass-percentage, result, notes and grid-type strings.
 */
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Polling
{
    public class PolledSlideViewModel
    {
        public int SlideOrdinal { get; set; }
        public int PollOrdinal { get; set; }
        public bool IgnoreNonVoters { get; set; }
        public int PollAnswerCount { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public List<ParticipantResponseViewModel> ParticipantsResponse { get; set; }
        public List<PolledSlideImageViewModel> PolledSlideImages { get; set; }
        public List<VideoFilterViewModel> VideoFilters { get; set; }
        /// <summary>
        /// Each string member here defaults to an empty string, so an unset one serializes as ""
        /// rather than null.
        /// </summary>
        public string Rule { get; set; } = String.Empty;
        public string DefinedPassPercentage { get; set; } = String.Empty;
        /// <summary>
        /// Defaults to true, unlike IgnoreNonVoters, so an instance built without setting it reads
        /// true.
        /// </summary>
        public bool IsCustomSubRulePercent { get; set; } = true;
        public string ResultStatus { get; set; } = String.Empty;

        public string Notes { get; set; } = String.Empty;

        public string GridType { get; set; } = String.Empty;
    }
}
