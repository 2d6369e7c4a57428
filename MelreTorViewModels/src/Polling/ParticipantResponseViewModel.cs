/*
 * Read shape of one participant answer: keypad, key, timestamp, answer ordinal and a long
 * VideoTime, without the slide and participant ids the add model has.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class ParticipantResponseViewModel
    {
        public string KeypadId { get; set; }
        public string ParticipantKey { get; set; }
        public DateTime Date { get; set; }
        public int AnswerOrdinal { get; set; }
        public long VideoTime { get; set; }
    }
}
