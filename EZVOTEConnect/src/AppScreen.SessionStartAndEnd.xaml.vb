' Decides the next step of a polling session from the state of the app and of the active template
' or playlist. Guard functions check the main window's blocked template ids and the local poll
' service's availability for each template id. ApplyEndOfSessionBl sets popup text and button
' flags on _PresenterViewModelObj when a template ends, using _LstTemplateIdsOfActivePlaylist,
' which StartPollNextTemplate drains one id at a time from the front. Startup runs through
' ContinueWithPollingInitialization and then ContinueWithOnlinePollingInitialization, which is
' entered again by MetadataDone and acts on the first of _IsMetadataComplete,
' _IsOperatorAuthenticated, _IsPollingSessionCreated and _IsJoinedToPollingSession that is still
' false. Once all of these are true, it shows the slideshow.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports ARServiceForFileSystem
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports LoggingLibrary
Imports LockboxManager
Imports Dorravo.Common
Imports DorravoClientLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports TorvaNex
Imports Microsoft.AspNetCore.SignalR.Client
Imports OfficeOpenXml.FormulaParsing.Utilities
Imports PollDataStore
Imports PollHubProxyForWPF
Imports Newtonsoft.Json
Imports ObjectSerializer
Imports PollModels
Imports SubscriptionModels
Imports SignalRInteractionEventDataTypes
Imports TwoButtonPrompt
Imports PollServiceLibrary
Imports PPTXConvertor
Imports ScreenLibrary
Imports Dorravo.Presenter
Imports ScholarGameAppControlLibrary
Imports TriviaGameAppControlLibrary
Imports CategoryGameAppControlLibrary
Imports Dorravo.PollHub.Models
Imports Path = System.IO.Path


#End Region ' Imports

'This partial class contains sub routines that sepcify the next action to follow based on the state of this application and the state of
'the slideshow download onto the audience viewer device.

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window
    Implements IDisposable

#Region "Query for Status and/or Safety Checks"

#Region "Template Synchronization Status"

    ''' <summary>
    ''' Returns False as soon as any playlist template id is in the main window's
    ''' BlockedTemplateIds, and True when none is blocked or the list is empty. An exception is
    ''' logged and also gives False, so a failed check counts as not synchronized.
    ''' </summary>
    Private Function VerifyPlaylistTemplatesSyncStatus(TemplateIdsOfActivePlaylist As List(Of Double)) As Object
        Try

            For Each templateId In TemplateIdsOfActivePlaylist
                If _RefMainWindow.BlockedTemplateIds.Contains(templateId) Then
                    Return False
                End If
            Next

        Catch ex As Exception
            HandleException(ex, NameOf(VerifyPlaylistTemplatesSyncStatus))
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Same rule as the playlist check, for one template id: blocked or a failed lookup gives
    ''' False, otherwise True.
    ''' </summary>
    Private Function VerifyTemplateSyncStatus(templateId As String) As Boolean
        Try

            If _RefMainWindow.BlockedTemplateIds.Contains(templateId) Then
                Return False
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(VerifyTemplateSyncStatus))
            Return False
        End Try

        Return True
    End Function

#End Region

#Region "Template Availability"

    ''' <summary>
    ''' Asks the local poll service, with the local credential, about each id in playlist order and
    ''' stops at the first unavailable one. An empty list gives True, and any exception gives False
    ''' after it is logged.
    ''' </summary>
    Private Function ArePlaylistTemplatesAvialable(TemplateIdsOfActivePlaylist As List(Of Double)) As Boolean
        Try

            For Each templateId In TemplateIdsOfActivePlaylist
                If Not _MyLocalPollService.IsActiveTemplateAvailable(CommonComponents.MyLocalCredential, templateId) Then
                    Return False
                End If

            Next

        Catch ex As Exception
            HandleException(ex, NameOf(ArePlaylistTemplatesAvialable))
            Return False
        End Try

        Return True
    End Function

#End Region

#Region "Next Template Availability"

    ''' <summary>
    ''' StartPollNextTemplate removes each id from the queue when that template starts, so an empty
    ''' queue means the template now playing is the last. If the count cannot be read, the result is
    ''' False and callers act as if more templates remain.
    ''' </summary>
    Private Function IsLastTemplatePlaying() As Boolean
        Try
            Return _LstTemplateIdsOfActivePlaylist.Count < 1
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return False

    End Function

#End Region

#End Region ' Query for Status and/or Safety Checks

#Region "Apply Business Logic"

#Region "Apply End of Session Business Logic"

    Private Sub ApplyEndOfSessionBl()
        Try
            ' Cleared on every call. Only the single-template branch without a participant list in
            ' demo mode turns it back on.
            _PresenterViewModelObj.ShowEndDemoSessionButton = False

            Select Case _SlideShowExecutionType
                Case SlideShowExecutionType.Playlist
                    ' Example: a playlist of three ids leaves two in the queue after the first
                    ' template starts, so that template's end falls through to the Next branch
                    ' below. After the third template starts the queue is empty, so its end takes
                    ' one of the save branches. _ForceEndSession reaches the save branches early
                    ' whatever the queue holds.
                    If IsLastTemplatePlaying() OrElse _ForceEndSession Then
                        ' A selected participant list or step-by-step mode brings up the review
                        ' panel and the participant-list buttons. Otherwise the plain save layout
                        ' further down is used.
                        If _IsPlSelected OrElse _PresenterViewModelObj.ShowStepByStepView Then
                            ReviewPLBody.Visibility = Visibility.Visible
                            _PresenterViewModelObj.ShowReviewPlButton = True
                            _PresenterViewModelObj.ShowLateComersButton = True
                            _PresenterViewModelObj.ShowImportPlButton = True
                            _PresenterViewModelObj.ShowSaveCurrentPl = True
                            _PresenterViewModelObj.ShowProcessLaterButton = False
                            _PresenterViewModelObj.SaveSessionButtonIsEnabled = True
                            _PresenterViewModelObj.SaveSessionButtonText = "Save"
                            _PresenterViewModelObj.ShowSaveSessionButton = True

                            ' On a forced exit the title is blank and the subtitle carries the
                            ' message. Next is hidden, because no further template will be
                            ' started.
                            If _ForceEndSession Then
                                LongOperationPopupTitle.Text = String.Empty
                                LongOperationPopupSubtitle.Text = "You're about to exit the session. Please review your participant list and any late comers, then save your session."
                                _PresenterViewModelObj.ShowSaveSessionButton = True
                                _PresenterViewModelObj.ShowNextPresentationBtn = False
                            Else
                                LongOperationPopupTitle.Text = "End of Session. Please Save Data."
                            End If

                            ' Step-by-step mode replaces the review buttons set just above with a
                            ' certify checkbox and the participants grid. The save button starts
                            ' disabled and is relabelled "_Complete Now", where the underscore
                            ' marks the keyboard access key in WPF content.
                            If _PresenterViewModelObj.ShowStepByStepView Then
                                _PresenterViewModelObj.ShowReviewPlButton = False
                                _PresenterViewModelObj.ShowLateComersButton = False
                                _PresenterViewModelObj.ShowSaveCurrentPl = False
                                tbNoLateComers.Visibility = Visibility.Collapsed
                                _PresenterViewModelObj.ShowICertifyPlCheckbox = True
                                _PresenterViewModelObj.ShowParticipantsGrid = True
                                _PresenterViewModelObj.ShowLateComersGrid = False
                                _PresenterViewModelObj.ShowProcessLaterButton = True
                                _PresenterViewModelObj.SaveSessionButtonIsEnabled = False
                                _PresenterViewModelObj.SaveSessionButtonText = "_Complete Now"
                                ' With no validation errors the list only needs review, so the
                                ' import button is hidden and the certify checkbox can be ticked.
                                ' With errors, import is offered and the checkbox is forced
                                ' unticked and disabled.
                                If NoValidationErrorExists() Then
                                    _PresenterViewModelObj.ShowImportPlButton = False
                                    LongOperationPopupSubtitle.Text = "Review your Participant List."
                                    _PresenterViewModelObj.ICertifiedCheckboxEnabled = True
                                Else
                                    _PresenterViewModelObj.ShowImportPlButton = True
                                    LongOperationPopupSubtitle.Text = "Import, or review and edit your Participant List."
                                    _PresenterViewModelObj.ICertifiedCheckboxChecked = False
                                    _PresenterViewModelObj.ICertifiedCheckboxEnabled = False
                                End If
                            End If
                            ' Leaves the Select so the save layout without a participant list
                            ' below does not overwrite the review layout.
                            Exit Select
                        End If

                        ' Last or forced end without a participant list or step-by-step mode: a
                        ' plain save screen with every participant-list control hidden.
                        ReviewPLBody.Visibility = Visibility.Collapsed
                        LongOperationPopupTitle.Text = "End of Session. Please Save Data."
                        LongOperationPopupSubtitle.Text = String.Empty
                        _PresenterViewModelObj.ShowReviewPlButton = False
                        _PresenterViewModelObj.ShowLateComersButton = False
                        _PresenterViewModelObj.ShowImportPlButton = False
                        _PresenterViewModelObj.ShowSaveCurrentPl = False
                        _PresenterViewModelObj.ShowSaveSessionButton = True
                        _PresenterViewModelObj.ShowNextPresentationBtn = False
                        _PresenterViewModelObj.ShowProcessLaterButton = False
                        _PresenterViewModelObj.SaveSessionButtonIsEnabled = True
                        _PresenterViewModelObj.SaveSessionButtonText = "Save"
                        Exit Select
                    End If

                    ' More templates remain and no forced end was asked for. Saving is hidden and
                    ' Next is offered, which leads to StartPollNextTemplate.
                    LongOperationPopupTitle.Text = "End of Session."
                    LongOperationPopupSubtitle.Text = String.Empty
                    _PresenterViewModelObj.ShowReviewPlButton = False
                    _PresenterViewModelObj.ShowLateComersButton = False
                    _PresenterViewModelObj.ShowImportPlButton = False
                    _PresenterViewModelObj.ShowSaveSessionButton = False
                    _PresenterViewModelObj.ShowSaveCurrentPl = False
                    _PresenterViewModelObj.ShowNextPresentationBtn = True
                    _PresenterViewModelObj.ShowProcessLaterButton = False
                    _PresenterViewModelObj.ShowICertifyPlCheckbox = False

                ' A single template has no queue, so its end always leads to a save or end-demo
                ' layout and never to Next.
                Case SlideShowExecutionType.SingleTemplate
                    If _IsPlSelected OrElse _PresenterViewModelObj.ShowStepByStepView Then
                        ReviewPLBody.Visibility = Visibility.Visible

                        _PresenterViewModelObj.ShowReviewPlButton = True
                        _PresenterViewModelObj.ShowLateComersButton = True
                        _PresenterViewModelObj.ShowImportPlButton = True
                        _PresenterViewModelObj.ShowSaveCurrentPl = True
                        _PresenterViewModelObj.ShowSaveSessionButton = True
                        _PresenterViewModelObj.ShowNextPresentationBtn = False
                        _PresenterViewModelObj.ShowProcessLaterButton = False
                        _PresenterViewModelObj.SaveSessionButtonIsEnabled = True
                        _PresenterViewModelObj.SaveSessionButtonText = "Save"
                        ' In every case this title is replaced by one of the two branches just
                        ' below.
                        LongOperationPopupTitle.Text = "End of Session"

                        ' Unlike the playlist branch, a forced end here does not need to hide
                        ' Next, because it was already set to hidden above.
                        If _ForceEndSession Then
                            LongOperationPopupTitle.Text = String.Empty
                            LongOperationPopupSubtitle.Text = "You're about to exit the session. Please review your participant list and any late comers, then save your session."
                        Else
                            LongOperationPopupTitle.Text = "End of Session. Please Save Data."
                        End If

                        If _PresenterViewModelObj.ShowStepByStepView Then
                            _PresenterViewModelObj.ShowReviewPlButton = False
                            _PresenterViewModelObj.ShowLateComersButton = False
                            _PresenterViewModelObj.ShowSaveCurrentPl = False
                            _PresenterViewModelObj.ShowProcessLaterButton = True
                            _PresenterViewModelObj.SaveSessionButtonIsEnabled = False
                            _PresenterViewModelObj.ShowICertifyPlCheckbox = True
                            tbNoLateComers.Visibility = Visibility.Collapsed
                            _PresenterViewModelObj.ShowParticipantsGrid = True
                            _PresenterViewModelObj.ShowLateComersGrid = False
                            _PresenterViewModelObj.SaveSessionButtonText = "_Complete Now"
                            If NoValidationErrorExists() Then
                                _PresenterViewModelObj.ShowImportPlButton = False
                                LongOperationPopupSubtitle.Text = "Review your Participant List."
                                _PresenterViewModelObj.ICertifiedCheckboxEnabled = True
                            Else
                                _PresenterViewModelObj.ShowImportPlButton = True
                                LongOperationPopupSubtitle.Text = "Import, or review and edit your Participant List."
                                _PresenterViewModelObj.ICertifiedCheckboxChecked = False
                                _PresenterViewModelObj.ICertifiedCheckboxEnabled = False
                            End If
                        End If
                    Else
                        ReviewPLBody.Visibility = Visibility.Collapsed
                        ' Demo sessions get the end-demo button in place of Save. Their title does
                        ' not ask the user to save data.
                        If _IsDemoMode Then
                            _PresenterViewModelObj.ShowEndDemoSessionButton = True
                            _PresenterViewModelObj.ShowSaveSessionButton = False
                            LongOperationPopupTitle.Text = "End of Session."
                        Else
                            _PresenterViewModelObj.ShowSaveSessionButton = True
                            LongOperationPopupTitle.Text = "End of Session. Please Save Data."
                        End If
                        LongOperationPopupSubtitle.Text = String.Empty
                        _PresenterViewModelObj.ShowReviewPlButton = False
                        _PresenterViewModelObj.ShowLateComersButton = False
                        _PresenterViewModelObj.ShowImportPlButton = False
                        _PresenterViewModelObj.ShowSaveCurrentPl = False
                        _PresenterViewModelObj.ShowNextPresentationBtn = False
                        _PresenterViewModelObj.ShowProcessLaterButton = False
                        _PresenterViewModelObj.SaveSessionButtonIsEnabled = True
                        _PresenterViewModelObj.SaveSessionButtonText = "Save"
                    End If
            End Select

            ' The force flag is used up by each evaluation, so a later call follows the queue
            ' state alone. An exception thrown earlier skips this reset and leaves the flag set.
            _ForceEndSession = False

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region

#End Region ' Apply Business Logic

#Region "Start Next Template Play"

    ''' <summary>
    ''' Takes the front id of the playlist queue as the active template key, marks the deck source
    ''' as Template and restarts initialization for it. Calling it with an empty queue clears the
    ''' current participant list instead and only hides the popup.
    ''' </summary>
    Private Sub StartPollNextTemplate()
        Try
            If _LstTemplateIdsOfActivePlaylist.Count > 0 Then
                _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template
                _ActivePollingTemplateSessionKey = _LstTemplateIdsOfActivePlaylist(0)
                _LstTemplateIdsOfActivePlaylist.RemoveAt(0)

                ' Example: with queue [12, 15], template 12 starts, [15] remains and the button
                ' reads "_Next". The next call starts 15, the queue becomes empty, Next is hidden
                ' and Save is shown.
                If _LstTemplateIdsOfActivePlaylist.Count = 0 Then
                    _PresenterViewModelObj.ShowNextPresentationBtn = False
                    _PresenterViewModelObj.ShowSaveSessionButton = True
                Else
                    _PresenterViewModelObj.StartNextPresentationButtonText = "_Next"
                End If

                ' The popup is hidden before initialization, which may show its own popup
                ' (hardware, metadata or create poll).
                HideLongOperationPopup()
                ContinueWithPollingInitialization()
            Else
                ClearCurrentPl()
                HideLongOperationPopup()
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region 'Start Next Template Play

#Region "Get the Array of TemplateIds of The Active Playlist"

    ''' <summary>
    ''' Splits the playlist's comma-separated TemplateIds and keeps only the parts that IsNumeric
    ''' accepts, keeping order and duplicates. Example: "12,15,,x" gives [12, 15]. An exception,
    ''' such as TemplateIds being Nothing, is logged and leaves the list as it was built so far,
    ''' possibly empty.
    ''' </summary>
    Private Function GetTemplateIdsOfActivePlaylist(activePlaylist As PlaylistModel) As List(Of Double)
        Dim templateIdArray As New List(Of Double)

        Try
            Dim arrTemplateIds() As String = activePlaylist.TemplateIds.Split(","c)

            If arrTemplateIds.Length > 0 Then
                For Each templateId As String In arrTemplateIds
                    If IsNumeric(templateId) Then
                        templateIdArray.Add(Convert.ToDouble(templateId))
                    End If
                Next
            End If

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return templateIdArray
    End Function

#End Region

#Region "Start a Selected Template"

    ''' <summary>
    ''' Reads the control's own SelectedItems rather than the argument. One template enables Start,
    ''' two or more enable Create Playlist, and none or Nothing disables both.
    ''' </summary>
    Private Sub TemplateListViewerControl_SelectionChanged(selectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)) Handles TemplateListViewerControl.SelectionChanged
        Try
            If Not TemplateListViewerControl.SelectedItems Is Nothing Then
                If TemplateListViewerControl.SelectedItems.Count = 0 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableCreatePlaylistButton = False
                ElseIf TemplateListViewerControl.SelectedItems.Count = 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = True
                    _PresenterViewModelObj.EnableCreatePlaylistButton = False
                ElseIf TemplateListViewerControl.SelectedItems.Count > 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableCreatePlaylistButton = True
                End If
            Else
                _PresenterViewModelObj.EnableStartPresentationButton = False
                _PresenterViewModelObj.EnableCreatePlaylistButton = False
            End If

            ' When the playlist tab items are hidden, every selection change starts the selected
            ' presentation at once, whatever the count worked out above.
            If Not _PresenterViewModelObj.ShowPlaylistTabItems Then
                StartSelectedPresentation()
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' One playlist enables Start and Delete. Several playlists enable Delete only, because only
    ''' one can be started. None disables both.
    ''' </summary>
    Private Sub PlaylistsListViewerControl_SelectionChanged(selectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)) Handles PlaylistsListViewerControl.SelectionChanged
        Try
            If Not PlaylistsListViewerControl.SelectedItems Is Nothing Then
                If PlaylistsListViewerControl.SelectedItems.Count = 0 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableDeletePlaylistButton = False
                ElseIf PlaylistsListViewerControl.SelectedItems.Count = 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = True
                    _PresenterViewModelObj.EnableDeletePlaylistButton = True
                ElseIf PlaylistsListViewerControl.SelectedItems.Count > 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableDeletePlaylistButton = True
                End If
            Else
                _PresenterViewModelObj.EnableStartPresentationButton = False
                _PresenterViewModelObj.EnableDeletePlaylistButton = False
            End If

            If Not _PresenterViewModelObj.ShowPlaylistTabItems Then
                StartSelectedPresentation()
            End If

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region

#Region "Start Polling Session"

    ''' <summary>
    ''' Fills the shared two-button prompt with the hardware text just before
    ''' ContinueWithPollingInitialization shows it as a dialog.
    ''' </summary>
    Private Sub SetupHardwareInitializationPopup()
        Try
            tbpGeneric.PopupTitle = "Initialize Hardware & Start Presentation?"
            tbpGeneric.PopupSubtitle = "To begin this polling session, please make sure base is plugged into computer before continuing."
            tbpGeneric.ButtonOneText = "OK"
            tbpGeneric.ButtonTwoText = "Cancel"
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Starts polling for _ActivePollingTemplateSessionKey by one of three routes. Keypad sessions
    ''' without initialized hardware stop at the hardware prompt or hardware setup. Web-only
    ''' sessions without initialized hardware load the template and continue online or offline.
    ''' Sessions with hardware already initialized set the state to Running first and then do the
    ''' same.
    ''' </summary>
    Private Sub ContinueWithPollingInitialization()
        Try
            HideLongOperationPopup()

            ' Focus goes back to the presenter window first, so QuitApp below does not sign off
            ' the main window after the user leaves the metadata popup.
            Presenter.Focus() 'This gets focus back to the main window, so the QuitApp function below does not sign off the main window when the user exits the meta data key/value pair popup control.

            If Not _IsPollingHardwareInitialized Then
                If _AudienceDeviceType = AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads Or _AudienceDeviceType = AudienceDeviceTypeEnumeration.KeypadsOnly Then
                    ' The join-key info stays disabled while hardware is being set up.
                    ' StartOnlinePollingSession enables it again once the slideshow is shown.
                    DisableJoinKeyInfoView()

                    Dim response As Boolean = False
                    ' Unless auto-detection is bypassed, the user is asked first. Anywhere apps
                    ' use a long-operation popup and return here, leaving the next step to that
                    ' popup.
                    If Not _ByPassAutoDetectionPrompt Then
                        TemplateListViewerControl.UnselectAll()
                        If AppStateModel.PollingAppType = PollingAppType.Anywhere Then
                            SlideShowSetupView.Visibility = Visibility.Collapsed
                            ShowLongOperationPopup("AnywhereHardwarePrompt")
                            Exit Sub
                        Else
                            SetupHardwareInitializationPopup()
                            ' The dialog result is taken as the user's choice. The start-polling
                            ' prompt is bypassed afterwards whatever the answer, so the user is
                            ' not asked twice.
                            response = tbpGeneric.ShowDialog()
                            tbpGeneric.BringIntoView()
                            _ByPassStartPollingPrompt = True
                            ' Cancelling with no slide deck quits the app. Cancelling with a deck
                            ' skips hardware setup below and does nothing more.
                            If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck AndAlso Not response Then
                                QuitApp()
                            End If
                        End If
                    End If
                    ' Bypassing the prompt or answering OK starts hardware initialization behind
                    ' the "InitializeHardware" popup.
                    If _ByPassAutoDetectionPrompt OrElse response Then
                        ShowLongOperationPopup("InitializeHardware")
                        InitializeHardware()
                    End If
                Else
                    _ActiveTemplateSession = _MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, _ActivePollingTemplateSessionKey)

                    ' Marks the template as used before polling reads its first slide.
                    SetTemplateAsUsedAfterSync(_ActiveTemplateSession)

                    ' An empty Slides collection throws here and ends the method in the catch
                    ' block. The hardware-initialized path below checks the count first.
                    CommonComponents.ActiveTemplateSlide = _ActiveTemplateSession.Slides(0)

                    ' Copies the operator's setting for deleting late comers onto
                    ' ParticipantViewModel before the session continues.
                    ParticipantViewModel.AllowLateComerDeletionFlag = _PresenterViewModelObj.AllowLateComerDeletion

                    If _SlideShowType = SlideShowTypeEnumeration.Online Then
                        ContinueWithOnlinePollingInitialization()
                    Else
                        ContinueWithOfflinePollingInitialization()
                    End If
                End If
            Else
                ParticipantViewModel.AllowLateComerDeletionFlag = _PresenterViewModelObj.AllowLateComerDeletion

                ' Only this route sets the session state to Running, before the template is
                ' loaded.
                AppStateModel.PollingSessionState = PollingSessionState.Running
                _ActiveTemplateSession = _MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, _ActivePollingTemplateSessionKey)

                SetTemplateAsUsedAfterSync(_ActiveTemplateSession)

                If _ActiveTemplateSession.Slides.Count > 0 Then
                    CommonComponents.ActiveTemplateSlide = _ActiveTemplateSession.Slides(0)
                End If

                If _SlideShowType = SlideShowTypeEnumeration.Online Then
                    ContinueWithOnlinePollingInitialization()
                Else
                    ContinueWithOfflinePollingInitialization()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ContinueWithPollingInitialization()")
        End Try
    End Sub

#Region "Start Online Polling Session"

    ''' <summary>
    ''' Sets IsUsedAfterSync once and writes the session back through PutTemplateSession. A session
    ''' already marked skips the write, so starting the same template again costs no further write.
    ''' </summary>
    Private Sub SetTemplateAsUsedAfterSync(templateSession As Session)
        Try
            If templateSession.IsUsedAfterSync = False Then
                templateSession.IsUsedAfterSync = True
                templateSession = _MyLocalPollService.PutTemplateSession(CommonComponents.MyLocalCredential, templateSession.SessionKey, templateSession)
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(SetTemplateAsUsedAfterSync))
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the metadata popup's next step. It only forwards to MetadataDone.
    ''' </summary>
    Private Sub MetadataNextButton_Click()
        Try
            MetadataDone()
        Catch ex As Exception
            HandleException(ex, "MetadataNextButton_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Sets _IsMetadataComplete before going back into initialization, so the online path moves
    ''' past metadata collection to the hub connection stage. Nothing here clears the flag.
    ''' </summary>
    Private Sub MetadataDone()
        Try
            HideLongOperationPopup()
            _IsMetadataComplete = True

            If _SlideShowType = SlideShowTypeEnumeration.Online Then
                ContinueWithOnlinePollingInitialization()
            Else
                ContinueWithOfflinePollingInitialization()
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(MetadataDone))
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the first stage still open, in this order: required metadata, operator hub
    ''' authentication, poll creation, joining, then showing the slideshow. Each call does one
    ''' stage.
    ''' </summary>
    Private Sub ContinueWithOnlinePollingInitialization()
        Try
            ' First pass: collects the blank metadata. CheckForIncompleteMetadataOnline then shows
            ' the metadata popup, or calls MetadataDone, which comes back here with the flag set.
            If Not _IsMetadataComplete Then
                LoadRequiredMetadataKeyValuePairViewModelsFromOnlineTemplate(_ActivePollingTemplateSessionKey)

                CheckForIncompleteMetadataOnline()
            Else
                ShowLongOperationPopup("CreatePoll")

                ' If the hub proxy starts and the cloud credential is already authenticated,
                ' HubAuthenticationComplete is called directly. If the proxy fails, the app
                ' reports off-line mode and the "CreatePoll" popup shown above is not hidden here.
                If Not _IsOperatorAuthenticated Then
                    If InitializeOperatorHubProxy() Then
                        _IsConnectedToCloudVoteHub = True
                        CreatePollStatusTextBlock.Text = "Connecting to CloudVOTE..."
                        If CommonComponents.MyCloudCredential.IsAuthenticated Then
                            HubAuthenticationComplete()
                        End If
                    Else
                        _IsConnectedToCloudVoteHub = False
                        MsgBox("Running in OFF-LINE ONLY mode.  Unable to connect to web service.")
                    End If
                ElseIf Not _IsPollingSessionCreated Then
                    ' Nothing is 0 for MsgBoxResult, which is not Ok, so only bypassing or an
                    ' actual OK creates the poll. The bypass flag is cleared once used, so a later
                    ' template is prompted again unless the hardware prompt sets it.
                    Dim createPollResponse As MsgBoxResult = Nothing
                    If Not _ByPassStartPollingPrompt Then
                        createPollResponse = MsgBox("Are you sure you want to start this session.", MsgBoxStyle.OkCancel, "Initialize & Start Polling Session?")
                    End If

                    If _ByPassStartPollingPrompt OrElse (createPollResponse <> Nothing AndAlso createPollResponse = MsgBoxResult.Ok) Then
                        _ByPassStartPollingPrompt = False
                        CreatePollStatusTextBlock.Text = "Creating CloudVOTE poll from template..."
                        HubCreatePollingSession(_ActivePollingTemplateSessionKey, 0, Nothing, False)
                    Else
                        HideLongOperationPopup()

                        DisplayTemplateSessionsAsync()
                    End If
                Else
                    ' Joins with the lockbox subscription key and the cloud credential's join
                    ' access key.
                    If Not _IsJoinedToPollingSession Then
                        _IsConnectedToCloudVoteHub = True
                        CreatePollStatusTextBlock.Text = "Joining CloudVOTE poll session..."
                        HubJoin(CommonComponents.MyLockboxManager.GetMySubscriptionKey(), CommonComponents.MyCloudCredential.JoinAccessKey)
                    Else
                        ' The resource folder of the template is resolved with "\" as the
                        ' separator before the slideshow setup uses it.
                        _ActiveTemplatesSessionResourcePath = _MyLocalPollService.GetTemplateSessionResourcesFolderAbsolutePath(CommonComponents.MyLocalCredential, _ActivePollingTemplateSessionKey, "\", Session.SessionState.Template)
                        ' If the setup control is already loaded, it is initialized now. Otherwise
                        ' initialization waits for its Loaded event. Removing the handler before
                        ' adding it keeps repeated calls from attaching it more than once.
                        If MobilePollingSlideShowSetupControl.IsLoaded Then
                            InitializeMobilePollingSlideShowSetup()
                        Else
                            RemoveHandler MobilePollingSlideShowSetupControl.Loaded, AddressOf MobilePollingSlideShowSetupControlLoaded
                            AddHandler MobilePollingSlideShowSetupControl.Loaded, AddressOf MobilePollingSlideShowSetupControlLoaded
                        End If
                        SlideShowSetupView.Visibility = Visibility.Collapsed
                        StartOnlinePollingSession()
                    End If
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ContinueWithOnlinePollingInitialization()")
        End Try
    End Sub

#Region "Get Missing Required Metadatakey/value for the Template Session"

    ''' <summary>
    ''' Rebuilds the required metadata list from scratch on each call, after authenticating to the
    ''' cloud with the most recent access key and password when needed. Only pairs with an empty
    ''' value are kept. VB string equality treats Nothing as equal to String.Empty, so a Nothing
    ''' value counts as missing too. Example: Room="" and Course="Bio" give one view model, for
    ''' Room.
    ''' </summary>
    Private Sub LoadRequiredMetadataKeyValuePairViewModelsFromOnlineTemplate(targetTemplateSessionKey As String)
        Try
            Dim missingMetadatakey As String = String.Empty
            _RequiredMetadataKeyValuePairViewModels = New BindingList(Of MetadataKeyValuePairViewModel)

            If Not CommonComponents.MyCloudCredential.IsAuthenticated Then
                CloudAuthenticate(CommonComponents.MyLockboxManager.GetMostRecentAccessKey, CommonComponents.MyLockboxManager.GetMostRecentPassword)
            End If

            Dim targetTemplate As Session = _MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, targetTemplateSessionKey)

            For Each metadataKVP As MetadataKeyValuePair In targetTemplate.MetadataKeyValuePairs
                If metadataKVP.MetadataValue = String.Empty Then
                    Dim metadataKVPViewModel As New MetadataKeyValuePairViewModel
                    metadataKVPViewModel.MetadataKey = metadataKVP.MetadataKey
                    metadataKVPViewModel.MetadataValue = metadataKVP.MetadataValue
                    _RequiredMetadataKeyValuePairViewModels.Add(metadataKVPViewModel)
                End If

            Next
        Catch ex As Exception
            ' On failure the list may be partly filled. The exception also goes to the main
            ' window's authentication handler.
            HandleException(ex, "LoadRequiredMetadataKeyValuePairViewModelsFromOnlineTemplate()")
            _RefMainWindow.HandleAuthenticationException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any required pair binds the list and shows the "Metadata" popup, whose next button leads to
    ''' MetadataDone. An empty list goes straight to MetadataDone.
    ''' </summary>
    Private Sub CheckForIncompleteMetadataOnline()
        Try
            Dim missingMetadatakey As String = String.Empty

            If _RequiredMetadataKeyValuePairViewModels.Count > 0 Then
                MetadataListBox.ItemsSource = _RequiredMetadataKeyValuePairViewModels
                ShowLongOperationPopup("Metadata")
            Else
                MetadataDone()
            End If
        Catch ex As Exception
            HandleException(ex, "CheckForIncompleteMetadataOnline()")
        End Try
    End Sub

#End Region

#Region "Show and Start the Demo SESSION"

    ''' <summary>
    ''' Hides the popup, shows the slideshow and advances to the first slide by calling
    ''' OnNextSlideHandler with an empty key. Join sources skip that advance. The join-key info
    ''' turned off during hardware setup is turned back on afterwards.
    ''' </summary>
    Private Sub StartOnlinePollingSession()
        Try
            HideLongOperationPopup()
            ShowSlideShowView()
            Select Case _SlideDeckSourceType
                Case SlideDeckSourceTypeEnumeration.Join
                Case Else
                    Dim activeSlideSessionKey As String = ""
                    OnNextSlideHandler(activeSlideSessionKey)
            End Select
            EnableJoinKeyInfoView()

        Catch ex As Exception
            HandleException(ex, NameOf(StartOnlinePollingSession))
        End Try
    End Sub

    Private Sub ShowSlideShowView()
        Try
            ' Slide ordinal tracking starts again at 0 for each new show, before the window goes
            ' full screen.
            _PreviousActivePollSlideOrdinal = 0
            SetWindowStateToFullScreen()
            SlideShowAudienceView.Visibility = Visibility.Visible

            ' With no slide deck, the presenter window stays on top and the operator view is shown
            ' and updated at once. With a deck, the window is not kept on top.
            If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                Presenter.Topmost = True
                ShowOperatorView()
                UpdateOperatorView(Nothing)
            Else
                Presenter.Topmost = False
            End If

            InitializeOperatorView()
        Catch ex As Exception
            HandleException(ex, "ShowSlideShowView()")
        End Try
    End Sub

    ''' <summary>
    ''' Undoes ShowSlideShowView: hides the audience view, returns the window to maximized rather
    ''' than full screen, and drops topmost.
    ''' </summary>
    Private Sub HideSlideShowView()
        Try
            SlideShowAudienceView.Visibility = Visibility.Collapsed

            SetWindowStateToMaximized()
            Presenter.Topmost = False
        Catch ex As Exception
            HandleException(ex, "HideSlideShowView()")
        End Try
    End Sub

#End Region

#End Region

#End Region ' Start Polling Session

End Class
End Namespace
