using System.Collections.Generic;

namespace CloudVoteAPIViewModels.ViewModels.ModeratorList
{
    /// <summary>
    /// One moderator of the subscription as the moderator list returns it. IsSelected is the
    /// operator's pick for an invitation.
    /// </summary>
    public class GetModeratorListDataViewModel
    {
        public string Id { get; set; }
        public bool IsSelected { get; set; }
    }

    /// <summary>
    /// Paging, order and search for the moderator list request.
    /// </summary>
    public class ModeratorsFilter
    {
        public bool IsArchived { get; set; }
        public string OrderByColumn { get; set; }
        public string OrderByType { get; set; }
        public int PageSize { get; set; }
        public string SearchKeyword { get; set; }
        public int SkipRecords { get; set; }
        public string TimeZone { get; set; }
    }

    /// <summary>
    /// Invites the listed moderators to the running polling data.
    /// </summary>
    public class ModeratorsSendInvitationViewModel
    {
        public List<string> ModeratorIdList { get; set; }
        public int PollingDataId { get; set; }
    }
}
