using System;
using System.Collections.Generic;

namespace DorravoCoreAPI.ViewModels.ParticipantList
{
    /// <summary>
    /// One participant group (participant list) in the list of groups.
    /// </summary>
    public class GetParticipantListInfoViewModel
    {
        public int ParticipantListId { get; set; }
        public DateTime CreatedDate { get; set; }
    }

    /// <summary>
    /// A participant group with its data: one row per participant field.
    /// </summary>
    public class GetParticipantListViewModel
    {
        public List<ParticipantListDataViewModel> ParticipantListData { get; set; }
    }

    /// <summary>
    /// One field of one participant. Rows with the same ParticipantUniqueId belong to one
    /// participant.
    /// </summary>
    public class ParticipantListDataViewModel
    {
        public string ParticipantUniqueId { get; set; }
        public string Key { get; set; }
        public string Value { get; set; }
        public bool IsOperatorVisible { get; set; }
        public decimal WeightedResponse { get; set; }
    }

    /// <summary>
    /// The colour of one value of one metadata column of a group.
    /// </summary>
    public class ParticipantListMetaDataViewModel
    {
        public string Key { get; set; }
        public string Value { get; set; }
        public string CategoryColor { get; set; }
    }

    /// <summary>
    /// The new column colours of a group.
    /// </summary>
    public class ParticipantListMetaDataUpdateViewModel
    {
        public int ParticipantListId { get; set; }
        public List<ParticipantListMetaDataViewModel> ParticipantListMetaData { get; set; }
    }
}
