using System;

namespace PollHubProxyForWPF.Models
{
    /// <summary>One answer of a participant on the current slide and when the hub received it.</summary>
    public class ResponseWithTimestampModel
    {
        public int AnswerOrdinal { get; set; }
        public DateTime Timestamp { get; set; }
    }
}
