/*
 * Input for recording one participant answer, by answer ordinal, polled slide id and participant
 * id, with optional keypad and key strings.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class ParticipantResponseAddViewModel
    {
        [Required]
        public int AnswerOrdinal { get; set; }
        /// <summary>
        /// Not marked [Required], so when omitted it stays default(DateTime), 0001-01-01.
        /// </summary>
        public DateTime Date { get; set; }
        public string KeypadId { get; set; }
        public string ParticipantKey { get; set; }
        [Required]
        public int PolledSlideId { get; set; }
        [Required]
        public int PollingParticipantId { get; set; }  
    }
}
