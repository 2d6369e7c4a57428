' Code-behind for a popup that edits which participant-list columns participants and operators can
' see, which columns identify a participant, and which column supports offline use. The class
' keeps no column state of its own. It reads the column settings from the DataContext, builds an
' update model from them and hands all work to the host through events. Save checks the column
' rules in a fixed order and raises either one toast message or the update event. Cancel only asks
' the host to hide popups.
Imports System.Windows
Imports System.Windows.Controls
Imports CloudVoteAPIViewModels.ViewModels.ParticipantList

Public Class ManageGlobalList

    Public Event HidePopUps()
    Public Event UpdateGlobalListColumnData(updateModel As GlobalListMetaDataUpdateViewModel)
    Public Event OfflineSupportUpdateEvent(_GlobalListMetaDataId As String)
    Public Event ShowToastMessage(message As String, header As String, toastVisibilityTime As Double)

    ''' <summary>
    ''' Read only by the offline-support click handler; when False, that click's routed event is
    ''' marked handled.
    ''' </summary>
    Public Property IsOfflineSupportAllowed As Boolean

    Private Sub Cancel_handler(sender As Object, e As RoutedEventArgs)
        RaiseEvent HidePopUps()
    End Sub

    Private Sub Save_handler(sender As Object, e As RoutedEventArgs)
        ' Without a participant-list view model there is nothing to save, so the handler quietly
        ' does nothing.
        Dim _ParticipantList = TryCast(DataContext, ElectionParticipantListViewModel)
        If _ParticipantList Is Nothing Then
            Return
        End If
        Dim _globalListMetaDataGetHelperViewModels = _ParticipantList.ManageColumnsData
        ' The offline-support column is forced hidden and non-identifying before the id lists are
        ' built, so it ends up in the hidden and non-identifying lists.
        Dim _offlineSupportColumn = _globalListMetaDataGetHelperViewModels.FirstOrDefault(Function(x) x.OfflineSupport)
        If _offlineSupportColumn IsNot Nothing Then
            _offlineSupportColumn.IsVisible = False
            _offlineSupportColumn.IsIdentifyingColumn = False
        End If

        Dim _VisibleColumnIds As List(Of Integer) = _globalListMetaDataGetHelperViewModels.Where(Function(x) x.IsVisible).Select(Function(x) x.GlobalListMetaDataId).ToList()
        Dim _OperatorVisibleColumnIds As List(Of Integer) = _globalListMetaDataGetHelperViewModels.Where(Function(x) x.IsOperatorVisible).Select(Function(x) x.GlobalListMetaDataId).ToList()
        Dim _IdentifyingColumnIds As List(Of Integer) = _globalListMetaDataGetHelperViewModels.Where(Function(x) x.IsIdentifyingColumn).Select(Function(x) x.GlobalListMetaDataId).ToList()
        ' Each setting is sent as a pair of complementary id lists. OfflineSupportColumnId is
        ' Nothing when no column is flagged, and SingleOrDefault throws if more than one is.
        Dim _NewUpdateModel As New GlobalListMetaDataUpdateViewModel With {
            .GlobalListId = _ParticipantList.GlobalListId,
            .HiddenColumnIds = _globalListMetaDataGetHelperViewModels.Where(Function(x) Not x.IsVisible).Select(Function(x) x.GlobalListMetaDataId).ToList(),
            .VisibleColumnIds = _VisibleColumnIds,
            .OperatorHiddenColumnIds = _globalListMetaDataGetHelperViewModels.Where(Function(x) Not x.IsOperatorVisible).Select(Function(x) x.GlobalListMetaDataId).ToList(),
            .OfflineSupportColumnId = _globalListMetaDataGetHelperViewModels.SingleOrDefault(Function(x) x.OfflineSupport)?.GlobalListMetaDataId,
            .OperatorVisibleColumnIds = _OperatorVisibleColumnIds,
            .NonIdentifyingColumnIds = _globalListMetaDataGetHelperViewModels.Where(Function(x) Not x.IsIdentifyingColumn).Select(Function(x) x.GlobalListMetaDataId).ToList(),
            .IdentifyingColumnIds = _IdentifyingColumnIds
            }
        ' Only the first failing rule is reported, and the update event fires only when every rule
        ' passes. Example: visible {1,2}, operator-visible {1,2,3} and identifying {3} pass the
        ' first three checks but fail the intersection check, because no visible column
        ' identifies.
        If _OperatorVisibleColumnIds.Count <= 0 Then
            RaiseEvent ShowToastMessage("At least one column should be visible to Operator.", "", 4000)
        ElseIf _VisibleColumnIds.Count <= 0 Then
            RaiseEvent ShowToastMessage("At least one column should be visible to Participant.", "", 4000)
        ElseIf _VisibleColumnIds.Except(_OperatorVisibleColumnIds).Any() Then
            RaiseEvent ShowToastMessage("All participant visible columns must be visible to Operator.", "", 4000)
        ElseIf Not _VisibleColumnIds.Intersect(_IdentifyingColumnIds).Any() Then
            RaiseEvent ShowToastMessage("At least one participant visible column must be required to identify the participant.", "", 4000)
        ElseIf _IdentifyingColumnIds.Except(_VisibleColumnIds).Any() Then
            RaiseEvent ShowToastMessage("All required columns must be visible to Participant.", "", 4000)
        Else
            RaiseEvent UpdateGlobalListColumnData(_NewUpdateModel)
        End If
    End Sub

    Private Sub OfflineSupportRadioButton_Click(sender As Object, e As RoutedEventArgs)
        Dim _radioButton As RadioButton = DirectCast(sender, RadioButton)
        ' DirectCast throws if the button's DataContext is not a column helper view model.
        Dim _data As GlobalListMetaDataGetHelperViewModel = DirectCast(_radioButton.DataContext, GlobalListMetaDataGetHelperViewModel)
        Dim _globalListMetaDataId As String = _data.GlobalListMetaDataId
        RaiseEvent OfflineSupportUpdateEvent(_globalListMetaDataId)

        ' The host is notified in every case; the event is marked handled only when offline
        ' support is disallowed, which stops it routing further.
        e.Handled = Not IsOfflineSupportAllowed
    End Sub

End Class
