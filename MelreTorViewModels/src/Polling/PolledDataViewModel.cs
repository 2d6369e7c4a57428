/*
 * Bundles one polling session: template id, session name and dates, and nested lists of polled
 * slides, participants, session messages, tag links and non-polled topics. Only TemplateId carries
 * [Required], and since an int is never null that check accepts any value, 0 included.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class PolledDataViewModel
    {
        [Required]
        public int TemplateId { get; set; }
        public string SessionName { get; set; }
        public int PollingDataId { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        /// <summary>
        /// None of these lists has an initializer, so each stays null unless the caller or the
        /// serializer assigns it.
        /// </summary>
        public List<PolledSlideViewModel> PolledSlidesViewModel { get; set; }
        public List<PollingParticipantViewModel> PollingParticipantsViewModel { get; set; }
        public List<PollingSessionMessageViewModel> PollingSessionMessagesViewModel { get; set; }
        public bool IsArchived { get; set; }
        public DateTime LastModifiedDate { get; set; }
        public List<AddPollingDataTagViewModel> PollingSessionTagAddViewModel { get; set; }
        public List<NonPolledQuestionViewModel> NonPolledTopics { get; set; }
    }
}
