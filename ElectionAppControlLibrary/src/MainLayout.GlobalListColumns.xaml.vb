' Handles parts of the main layout: choosing the topic import format, the global list column
' manager, keyboard shortcuts and confirming the session mode. The column manager is opened after
' raising a request event for column metadata. setColumnManagerSource loads that metadata into the
' participant list view model. Edits leave through globalListColumnsMetadataUpdateEvent, and the
' popup closes only when globalColumnsdataUpdatedSuccessfully is called.
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ElectionAppControlLibrary.MainLayout
Imports ElectionAppControlLibrary.SpeedBar
Imports ElectionAppControlLibrary.UserControls.ParticipantList
Imports ElectionAppEnums
Imports ElectionAppModels
Imports CloudVoteAPIViewModels
Partial Public Class MainLayout
    Inherits UserControl
    Implements INotifyPropertyChanged


    Private Sub TopicImportClickHandler(sender As Object, e As RoutedEventArgs)
        Dim topicTypeToImport As Button = sender
        ' The clicked button's Tag becomes the import type. A tag of "Json" highlights the JSON
        ' button, and any other tag highlights the Excel button.
        typeToImport = topicTypeToImport.Tag

        If typeToImport = "Json" Then
            Importjsonbtn.Background = selectedColor
            ImportExcelbtn.Background = notSelectedColor
        Else

            Importjsonbtn.Background = notSelectedColor
            ImportExcelbtn.Background = selectedColor
        End If
    End Sub

    ''' <summary>
    ''' Shows Column Manager
    ''' </summary>
    Private Sub ShowGlobalListColumnManager_handler()
        ' The metadata request is raised before the popup is shown.
        RaiseEvent GetGlobalListColumnsMetaData()
        ShowPopup(MainLayoutPopupType.ShowGlobalListColumnManager)
    End Sub


    ''' <summary>
    ''' This function set the column data received from Event Handler to the 
    ''' Column Manager List Item Source
    ''' </summary>
    ''' <param name="manageColumnsMetaData"></param>
    Public Sub setColumnManagerSource(manageColumnsMetaData As CloudVoteAPIViewModels.ViewModels.ParticipantList.GlobalListMetaDataGetViewModel)
        ElectionParticipantListViewModel.setListItemSource(manageColumnsMetaData)
    End Sub

    Public Sub SetOfflineSupport(status As Boolean)
        GlobalListColumnsManager.IsOfflineSupportAllowed = status
    End Sub

    Private Sub updateGlobalListColumnsMetaData(updateModel As CloudVoteAPIViewModels.ViewModels.ParticipantList.GlobalListMetaDataUpdateViewModel)
        ' This only forwards the change to listeners. The popup stays open until
        ' globalColumnsdataUpdatedSuccessfully runs.
        RaiseEvent globalListColumnsMetadataUpdateEvent(updateModel)
    End Sub


    Public Sub globalColumnsdataUpdatedSuccessfully()
        HidePopups()
    End Sub


    Private Sub TipsCount_Updated(sender As Object, e As RoutedEventArgs)
        ' While onStart is true, the first call only clears the flag and returns. Settings are
        ' forwarded only on the second and later calls.
        If (onStart) Then
            onStart = False
            Exit Sub
        End If
        TipCount = 2
        MainSideBarSettings_Updated(sender, e)
    End Sub

    Private Sub identifierBox_keyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            ConfirmPolledTopicUpdate_handler()
        End If
    End Sub

    Public Sub MainLayout_KeyDownNew(e As KeyEventArgs)
        ' R opens the question list and L opens the participant list, and both hide the left menu.
        ' T raises the reports event and leaves the menu as it is.
        If e.Key = Key.R Then
            OpenQuestionList()
            HideLeftMenu()
        ElseIf e.Key = Key.L Then
            OpenParticipantList()
            HideLeftMenu()
        ElseIf e.Key = Key.T Then
            RaiseEvent ShowReportsView()
        End If
    End Sub

    Private Sub Grid_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' Enter is consumed only while the preload popup is visible. Otherwise the key passes on.
        If e.Key = Key.Enter Then
            If OpenPollingPreloadPopUp.Visibility = Visibility.Visible Then
                OpenVotePreloadHandler(Nothing, Nothing)
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub ConfirmOfflineSession_Handler(sender As Object, e As RoutedEventArgs)
        ' Offline mode turns off the online participants tab and sets ForceUseOffline.
        ElectionParticipantListViewModel.OnlineParticipantsTab = False
        ForceUseOffline = True

        HidePopups()
    End Sub

    Private Sub ConfirmUnifiedSession_Handler(sender As Object, e As RoutedEventArgs)
        ' Hybrid mode enables the online tab and offline support, shows a 3000 ms error toast, and
        ' then closes the popups.
        ElectionParticipantListViewModel.OnlineParticipantsTab = True
        ElectionParticipantListViewModel.OfflineSupport = True
        RaiseEvent ShowToastMessage("The hybrid session must be started before proceeding. Please initiate the session and try again.", "Error", 3000)
        HidePopups()
    End Sub

    Private Sub ConfirmSession_Cancel(sender As Object, e As RoutedEventArgs)
        ' Cancelling closes the popups without changing any session flags.
        HidePopups()
    End Sub
End Class
