using System.Collections.Generic;

namespace CloudVoteAPIViewModels.ViewModels.ParticipantList
{
    /// <summary>
    /// The columns of the subscription's global participant list.
    /// </summary>
    public class GlobalListMetaDataGetViewModel
    {
        public int GlobalListId { get; set; }
        public List<GlobalListMetaDataGetHelperViewModel> GlobalListMetaData { get; set; }
    }

    /// <summary>
    /// One column of the global list: who sees it, whether it identifies a participant, and
    /// whether it is the keypad (offline support) column. The *Description texts are tooltips.
    /// </summary>
    public class GlobalListMetaDataGetHelperViewModel
    {
        public int GlobalListMetaDataId { get; set; }
        public string ColumnTitle { get; set; }
        public string ColumnDescription { get; set; }
        public string BKForegroundColor { get; set; }
        public bool IsEditable { get; set; }
        public bool IsVisible { get; set; }
        public string IsVisibleDescription { get; set; }
        public bool IsOperatorVisible { get; set; }
        public string IsOperatorVisibleDescription { get; set; }
        public bool IsIdentifyingColumn { get; set; }
        public string IsIdentifyingColumnDescription { get; set; }
        public bool OfflineSupport { get; set; }
        public string OfflineSupportDescription { get; set; }
    }

    /// <summary>
    /// The new column roles of the global list, as lists of column ids.
    /// </summary>
    public class GlobalListMetaDataUpdateViewModel
    {
        public int GlobalListId { get; set; }
        public List<int> VisibleColumnIds { get; set; }
        public List<int> HiddenColumnIds { get; set; }
        public List<int> OperatorVisibleColumnIds { get; set; }
        public List<int> OperatorHiddenColumnIds { get; set; }
        public List<int> IdentifyingColumnIds { get; set; }
        public List<int> NonIdentifyingColumnIds { get; set; }
        public int? OfflineSupportColumnId { get; set; }
    }
}
