' Lets the main window start the Categories and Scholar game polling, show one shared
' long-operation popup configured by a string key, and switch the proxy settings inputs between
' automatic and manual mode. Game polling starts in two stages. First the operator view is made
' visible and the game's user control is initialised and its timer started. Later a separate call
' confirms that the base was detected and hides the popup. ShowLongOperationPopup fills the same
' image, title, subtitle, body and footer controls for every key, and storyboards animate the
' popup in. Every method wraps its work in Try/Catch and passes failures to HandleException with
' its own name as the label.
Imports System.Windows
Imports System.Windows.Media

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window


#Region "Categories Game"

    ''' <summary>
    ''' The operator view is made visible before polling is set up, so it stays on screen even if
    ''' polling setup fails. InitializeCategoriesPolling catches its own exceptions, so the Catch
    ''' here only sees failures from setting the visibility.
    ''' </summary>
    Private Sub InitializeCategoriesGame()
        Try

            CategoriesOperatorView.Visibility = Visibility.Visible
            InitializeCategoriesPolling()


        Catch ex As Exception
            HandleException(ex, "InitializeCategoriesGame()")
        End Try
    End Sub


    ''' <summary>
    ''' Passes the application info and computer objects from the My namespace to the Categories
    ''' control. If Initialize_app throws, InitializeTimer is skipped and the exception is reported
    ''' under this method's label, so the timer never runs on a control that failed to initialise.
    ''' </summary>
    Private Sub InitializeCategoriesPolling()
        Try

            MyCategoryGameAppUserControl.Initialize_app(My.Application.Info, My.Computer)
            MyCategoryGameAppUserControl.InitializeTimer()

        Catch ex As Exception
            HandleException(ex, "InitializeCategoriesPolling()")
        End Try
    End Sub

    ''' <summary>
    ''' Second stage of polling setup, meant to follow base detection. HideLongOperationPopup runs
    ''' only after ConfirmBaseHasBeenDetected returns normally; if that call throws, the popup stays
    ''' visible while the error is handled.
    ''' </summary>
    Private Sub ContinueWithCategoriesPollingInitialization()
        Try

            MyCategoryGameAppUserControl.ConfirmBaseHasBeenDetected()
            HideLongOperationPopup()

        Catch ex As Exception
            HandleException(ex, "ContinueWithCategoriesPollingInitialization()")
        End Try
    End Sub


#End Region

#Region "Scholar Game"

    ''' <summary>
    ''' Same two steps as InitializeCategoriesGame, but for the Scholar operator view and control.
    ''' The view is shown first, and polling errors are caught inside InitializeScholarPolling under
    ''' its own label.
    ''' </summary>
    Private Sub InitializeScholarGame()
        Try

            ScholarOperatorView.Visibility = Visibility.Visible
            InitializeScholarPolling()


        Catch ex As Exception
            HandleException(ex, "InitializeScholarGame()")
        End Try
    End Sub


    ''' <summary>
    ''' Mirrors InitializeCategoriesPolling for the Scholar control: Initialize_app must succeed
    ''' before InitializeTimer is reached, because an exception jumps straight to the Catch.
    ''' </summary>
    Private Sub InitializeScholarPolling()
        Try

            MyScholarGameAppUserControl.Initialize_app(My.Application.Info, My.Computer)
            MyScholarGameAppUserControl.InitializeTimer()

        Catch ex As Exception
            HandleException(ex, "InitializeScholarPolling()")
        End Try
    End Sub

    ''' <summary>
    ''' Scholar counterpart of the second polling stage. The popup is hidden only when confirming
    ''' the base does not throw.
    ''' </summary>
    Private Sub ContinueWithScholarPollingInitialization()
        Try

            MyScholarGameAppUserControl.ConfirmBaseHasBeenDetected()
            HideLongOperationPopup()

        Catch ex As Exception
            HandleException(ex, "ContinueWithScholarPollingInitialization()")
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Collapsed, unlike Hidden, also removes the join code view from layout, so the space it used
    ''' is given back to the neighbouring elements.
    ''' </summary>
    Private Sub HideJoinCodeView()
        Try

            JoinCodeView.Visibility = Visibility.Collapsed

        Catch ex As Exception
            HandleException(ex, "HideJoinCodeView")
        End Try
    End Sub

#Region "Long Operation Methods"

    ''' <summary>
    ''' Chooses the popup content from operationType; cases such as ResumeOnlineSession,
    ''' Authentication and DownloadTemplates are each set up in their own branch. Most branches
    ''' follow one order: image, title, subtitle, body and footer for the same key, then visible,
    ''' then the show storyboard, with a progress bar storyboard only for work the user waits on.
    ''' For example, "Authentication" shows CloudLogin.png titled "Login", starts no progress bar
    ''' and puts focus in AccessKeyTextBox.
    ''' </summary>
    Private Sub ShowLongOperationPopup(operationType As String)
        Try

            ' Runs before the Select Case, so keyboard input is disabled for every key, including
            ' the empty key that shows nothing.
            DisableKeyboardState()

            Select Case operationType

                Case "ResumeOnlineSession"

                    ' The image is built at run time by appending a file name to
                    ' _ResouresPackRootPath and converting the string with ImageSourceConverter. A
                    ' wrong root path or file name throws here and is reported as
                    ' ShowLongOperationPopup before the popup becomes visible.
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    Me.LongOperationPopupTitle.Text = "Resume Session"
                    Me.LongOperationPopupSubtitle.Text = "Resuming online Polling Session"

                    ' Body and footer are chosen with the same key, before the popup is made
                    ' visible and animated, so it never appears with the previous operation's
                    ' content.
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    ' Resuming a session is waited on, so the progress animation starts alongside
                    ' the popup animation.
                    BeginShowProgressBarStoryboard()


                Case "Authentication"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudLogin.png")
                    Me.LongOperationPopupTitle.Text = "Login"
                    Me.LongOperationPopupSubtitle.Text = "Login to your CloudVOTE subscription"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    ' Login needs user input, so no progress bar storyboard is started.
                    BeginShowLongOperationPopupStoryboard()

                    ' Focus is requested only after the popup is made visible, because WPF does
                    ' not give focus to an element inside a collapsed parent.
                    AccessKeyTextBox.Focus()

                Case "DownloadTemplates"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudDownload.png")
                    Me.LongOperationPopupTitle.Text = "Download"
                    Me.LongOperationPopupSubtitle.Text = "Downloading Templates from CloudVOTE"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                Case "InitializeHardware"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "KeypadGeneric.png")
                    Me.LongOperationPopupTitle.Text = "Hardware"
                    Me.LongOperationPopupSubtitle.Text = "Detect and Initialize Keypad Hardware"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                ' Uses the same title and subtitle as DownloadTemplates but the CloudTask image,
                ' so the two look alike apart from the icon.
                Case "ImportTemplate"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    Me.LongOperationPopupTitle.Text = "Download"
                    Me.LongOperationPopupSubtitle.Text = "Downloading Templates from CloudVOTE"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                ' Metadata is a form for the user to fill in, so like Authentication it starts no
                ' progress animation.
                Case "Metadata"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    Me.LongOperationPopupTitle.Text = "Info"
                    Me.LongOperationPopupSubtitle.Text = "Enter Metadata Infromation for Polling Session"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()


                Case "CreatePoll"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    Me.LongOperationPopupTitle.Text = "Create Poll"
                    Me.LongOperationPopupSubtitle.Text = "Creating poll in CloudVOTE"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                Case "EndPoll"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    ' Title is left blank; only the subtitle tells the user the session is ending.
                    Me.LongOperationPopupTitle.Text = ""
                    Me.LongOperationPopupSubtitle.Text = "Ending CloudVOTE Session..."
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                Case "JoinPoll"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    Me.LongOperationPopupTitle.Text = "Join Poll"
                    Me.LongOperationPopupSubtitle.Text = "Joining web poll in CloudVOTE"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                ' Only body and footer are set for this key. The image, title, subtitle, popup
                ' visibility and storyboards are not touched here, so they keep whatever state
                ' they already had.
                Case "SettingsPopup"

                    ShowLongOperationPopupBodyAndFooter(operationType)

                ' Handled the same way as SettingsPopup: only the body and footer are chosen for
                ' the key.
                Case "TutorialPopup"

                    ShowLongOperationPopupBodyAndFooter(operationType)

                ' Proxy settings is an input form: it sets the Settings image and title with an
                ' empty subtitle and starts no progress bar.
                Case "ProxySettings"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = "Proxy Settings"
                    Me.LongOperationPopupSubtitle.Text = ""
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                ' ApplyEndOfSessionBl runs after the body and footer are chosen and before the
                ' popup is shown, so its changes are in place when the popup first appears.
                Case "EndSessionSaveView"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = String.Empty
                    Me.LongOperationPopupSubtitle.Text = String.Empty
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    ApplyEndOfSessionBl()
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                ' Confirmation prompts like this one leave the title empty and put the question in
                ' the subtitle.
                Case "CloseAppPopup"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = ""
                    Me.LongOperationPopupSubtitle.Text = "What would you like to do?"
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                Case "CloseElectionAppPopup"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = ""
                    Me.LongOperationPopupSubtitle.Text = "Are you sure you want to exit the app?"
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()

                ' As with Authentication, focus goes to the playlist name box only after the popup
                ' is visible.
                Case "CreatePlaylist"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = "Create Playlist"
                    Me.LongOperationPopupSubtitle.Text = String.Empty
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    txtPlaylistName.Focus()
                Case "SaveDataPopup"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = ""
                    Me.LongOperationPopupSubtitle.Text = "Current polling session contains data. Do you want to save it?"
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()

                Case "SetFilters"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = "Filters"
                    Me.LongOperationPopupSubtitle.Text = String.Empty
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                ' Prompts before starting, so the subtitle asks for the base to be plugged in and
                ' no progress bar runs.
                Case "AnywhereHardwarePrompt"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = "Initialize Hardware & Start Presentation?"
                    Me.LongOperationPopupSubtitle.Text = "To begin this polling session, please make sure base is plugged into computer before continuing."
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                Case "ClickersLimitReached"
                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    Me.LongOperationPopupTitle.Text = ""
                    Me.LongOperationPopupSubtitle.Text = "Maximum participants limit has been reached."
                    ShowLongOperationPopupBodyAndFooter(operationType)
                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                ' Uses the CloudDownload image like DownloadTemplates and starts the progress
                ' animation, since participants are being synchronised.
                Case "SyncParticipants"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudDownload.png")
                    Me.LongOperationPopupTitle.Text = "Synchronizing"
                    Me.LongOperationPopupSubtitle.Text = "Synchronizing Participants from CloudVOTE"
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                Case "OpenPoll"

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    Me.LongOperationPopupTitle.Text = "Open Poll"
                    Me.LongOperationPopupSubtitle.Text = ""
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

                ' An empty key does nothing beyond the keyboard being disabled above; no popup
                ' content is set or shown.
                Case ""

                ' Any key not listed, including a misspelled one, gets the generic "Working..."
                ' popup with a progress bar rather than an error.
                Case Else

                    Me.LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    Me.LongOperationPopupTitle.Text = "Working..."
                    Me.LongOperationPopupSubtitle.Text = "One moment please."
                    ShowLongOperationPopupBodyAndFooter(operationType)

                    Me.LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()

            End Select


        Catch ex As Exception
            HandleException(ex, "ShowLongOperationPopup")
        End Try
    End Sub


#End Region

#Region "Settings Popup Handlers"

    ''' <summary>
    ''' Automatic proxy mode disables the manual address, port, user name and password inputs, and
    ''' ticks and enables the default credentials box. Each control is tested for Nothing because a
    ''' Checked handler can run while the window's XAML is still loading, before controls declared
    ''' later exist.
    ''' </summary>
    Private Sub rbtnAutoProxy_Checked(sender As Object, e As RoutedEventArgs) Handles rbtnAutoProxy.Checked
        Try

            If Not IsNothing(Me.pbxProxyPassword) Then
                Me.pbxProxyPassword.IsEnabled = False
            End If
            If Not IsNothing(Me.txtProxyAddress) Then
                Me.txtProxyAddress.IsEnabled = False
            End If
            If Not IsNothing(Me.txtProxyPort) Then
                Me.txtProxyPort.IsEnabled = False
            End If
            If Not IsNothing(Me.txtProxyUserName) Then
                Me.txtProxyUserName.IsEnabled = False
            End If
            ' Automatic mode always ticks the default credentials box. Its enabled state is then
            ' set in a separate check.
            If Not IsNothing(Me.cbxUseDefaultCreds) Then
                Me.cbxUseDefaultCreds.IsChecked = True
            End If
            If Not IsNothing(Me.cbxUseDefaultCreds) Then
                Me.cbxUseDefaultCreds.IsEnabled = True
            End If

        Catch ex1 As NullReferenceException
            'This is to deal with an internet connection quirk upon windows login that throws a NullReferenceException for Wi-Fi adapters. Do nothing.
        Catch ex As Exception
            HandleException(ex, "Presenter.rbtnAutoProxy_Checked")
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the automatic mode settings. The manual inputs are enabled, and the default
    ''' credentials box is unticked and disabled, so manual proxy details and default credentials
    ''' cannot both be in effect. Unlike the automatic handler, there is no Nothing check, so a call
    ''' before the controls exist is caught and reported through HandleException.
    ''' </summary>
    Private Sub rbtnManualProxy_Checked(sender As Object, e As RoutedEventArgs) Handles rbtnManualProxy.Checked
        Try

            Me.pbxProxyPassword.IsEnabled = True
            Me.txtProxyAddress.IsEnabled = True
            Me.txtProxyPort.IsEnabled = True
            Me.txtProxyUserName.IsEnabled = True
            Me.cbxUseDefaultCreds.IsChecked = False
            Me.cbxUseDefaultCreds.IsEnabled = False

        Catch ex As Exception
            HandleException(ex, "Presenter.rbtnManualProxy_Checked")
        End Try
    End Sub


#End Region


End Class
End Namespace
