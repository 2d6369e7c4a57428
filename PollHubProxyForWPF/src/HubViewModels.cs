using System;
using System.Collections.Generic;

namespace PollHubProxyForWPF
{
    /// <summary>One entry of a joined participant's data, as the hub reports a join.</summary>
    public class GetPLJoinSessionDataVM
    {
        public int PollingParticipantId { get; set; }
        public string ParticipantUniqueId { get; set; }
        public string Key { get; set; }
        public string Value { get; set; }
    }

    /// <summary>One participant list value of a joined participant.</summary>
    public class ParticipantData
    {
        public string Key { get; set; }
        public string Value { get; set; }
    }

    /// <summary>A participant who is in the session, and whether it has answered the open poll.</summary>
    public class ActiveParticipantViewModel
    {
        public int ParticipantId { get; set; }
        public bool HasCompleted { get; set; }
        public List<GetPLJoinSessionDataVM> ParticipantData { get; set; }
    }

    /// <summary>One value a late participant entered (column and value).</summary>
    public class ValidateParticipantHelperViewModel
    {
        public string Key { get; set; }
        public string Value { get; set; }
    }

    /// <summary>
    /// A late participant waiting for the operator's approval, named by its hash string.
    /// </summary>
    public class ValidateParticipantViewModel
    {
        public string HashString { get; set; }
        public List<ValidateParticipantHelperViewModel> ParticipantData { get; set; } = new List<ValidateParticipantHelperViewModel>();
        public bool IsParticipantRemovedFromSession { get; set; }
        public bool IsLocallyApproved { get; set; }
    }

    /// <summary>A keypad (clicker) response that the desktop sends to the hub for an online session.</summary>
    public class ClickerParticipantResponseViewModel
    {
        public string AccessKey { get; set; }
        public string ParticipantUniqueId { get; set; }
        public int AnswerOrdinal { get; set; }
        public double WeightedResponse { get; set; }
        public DateTime Timestamp { get; set; }
    }
}
