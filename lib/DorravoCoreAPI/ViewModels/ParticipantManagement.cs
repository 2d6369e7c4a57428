using System.Collections.Generic;

namespace DorravoCoreAPI.ViewModels.ParticipantManagement
{
    /// <summary>
    /// A new participant group with its members' unique ids.
    /// </summary>
    public class ParticipantGroupAddViewModel
    {
        public string Name { get; set; }
        public List<string> ParticipantUniqueIds { get; set; }
    }

    /// <summary>
    /// Adds participants to an existing group.
    /// </summary>
    public class GroupParticipantAddViewModel
    {
        public int ParticipantGroupId { get; set; }
    }

    /// <summary>
    /// One field of a new participant of the global list; all fields of one participant share
    /// its ParticipantUniqueId.
    /// </summary>
    public class ParticipantDataAddViewModel
    {
        public string ParticipantUniqueId { get; set; }
        public string Key { get; set; }
        public string Value { get; set; }
        public decimal WeightedResponse { get; set; }
    }
}
