/*
 * Pairs a session message's text with its date.
 */
using System;

namespace MelreTor.ViewModels.Polling
{
    public class PollingSessionMessageViewModel
    {
        public string Text { get; set; }
        public DateTime Date { get; set; }
    }
}
