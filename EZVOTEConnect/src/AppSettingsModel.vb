' Holds application settings as public fields with defaults: participant registration, list viewer
' layout and sort, online mode, audience device type and report settings.
Imports DorravoCloudVoteEnums
Imports ListViewerControl.Enums

Public Class AppSettingsModel
    Public RegisterParticipantFlag As Boolean = False
    Public ListViewerLayoutType As LayoutTypeEnumeration = LayoutTypeEnumeration.VerticalDetails
    Public ListViewerSortOrder As SortOrderEnumeration = SortOrderEnumeration.Caption
    Public OnlineModeFlag As Boolean = False
    Public AudienceDeviceType As AudienceDeviceTypeEnumeration = AudienceDeviceTypeEnumeration.KeypadsOnly
    ''' <summary>
    ''' Both nested settings objects are created with each instance, so they start non-null.
    ''' </summary>
    Public ExportSettings As New ExportSettingsViewModel
    Public VotingReportSettings As New VotingReportViewModel
End Class
