' Handles two-factor authentication setup and login, plus the small popups, keyboard shortcuts and
' stored toggles of the main window. DisplayConfigure2FA fetches a shared key and authenticator
' URI and shows them as text and a QR code. The three code handlers check their text box, record
' the mode in AuthenticationOperation, run AuthenticateThrough2FACode on a background task and
' chain PostAuthenticationWork after it. Failures from Verify2FACode are routed through
' Display2FAErrorMsg by that same field, so the field must be set before the task starts.
' ShowPopup always calls HidePopup first, so at most one of its popups is visible at a time.
#Region "Option and Import Statements"
Option Explicit On
Option Infer On

Imports System.Net.NetworkInformation
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports ElectionAppControlLibrary
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Windows.Media.Animation
Imports Microsoft.AspNetCore.SignalR.Client
Imports System.Text
Imports System.Management
Imports System.Windows.Markup
Imports System.Windows.Input
Imports System.Reflection
Imports Microsoft.Win32
Imports CategoryGameAppControlLibrary
Imports WelneVex
Imports CSVLibrary
Imports TriviaGameAppControlLibrary
Imports ScholarGameAppControlLibrary
Imports GlassYesNoPrompt
Imports SubscriptionModels
Imports CloudVoteAPIViewModels
Imports PollModels
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ComponentModel

#End Region

Partial Public Class MainWindow
    Inherits Window
    Implements IComponentConnector


#Region "Form load"
    ''' <summary>
    ''' Asks the API for setup data: the "data" object's sharedKey is shown for manual entry, and
    ''' its authenticatorUri is encoded as a QR code at error-correction level H, drawn at 20 pixels
    ''' per module. The bitmap and the QR objects are disposed once the image source has been set.
    ''' </summary>
    Private Sub DisplayConfigure2FA()
        Dim response = CommonComponents.CloudVoteApiClientObj.GetQRCodeUriAndKey()
        If response IsNot Nothing Then
            Dim Data = response.Item("data")
            AuthKey.Text = Data("sharedKey")
            Dim QRCodeGen = New QRCoder.QRCodeGenerator()
            Dim qrCodeData = QRCodeGen.CreateQrCode(Data("authenticatorUri").ToString, QRCoder.QRCodeGenerator.ECCLevel.H)
            Dim qrCode = New QRCoder.QRCode(qrCodeData)
            Dim bitmapImg = qrCode.GetGraphic(20)
            QRCodeImg.Source = CommonComponents.BitmapToImageSource(bitmapImg)
            bitmapImg.Dispose()
            qrCode.Dispose()
            qrCodeData.Dispose()
            QRCodeGen.Dispose()
            ' The configure popup opens only when the API returned data; a Nothing response sets
            ' the failure message instead and opens no popup.
            ShowLongOperationPopup(LongOperationType.ConfigureTwoFactorAuthentication)
        Else
            _MainWindowViewModelObj.ShowAuthenticateFailedMessage = True
            _MainWindowViewModelObj.AuthenticateFailedMessage = "Error! Enable to get the Authentication Key."
        End If
    End Sub
    ''' <summary>
    ''' IsNullOrEmpty lets a whitespace-only code through to the server. The mode is set before
    ''' Task.Run because the background work and Display2FAErrorMsg both read it. ContinueWith is
    ''' given no options, so PostAuthenticationWork runs after the task ends whether it succeeded or
    ''' threw.
    ''' </summary>
    Private Sub Verify2FACodeHandler(sender As Object, e As RoutedEventArgs)
        If Not String.IsNullOrEmpty(AuthVerificationCode.Text) Then
            BeginShowProgressBarStoryboard()
            _MainWindowViewModelObj.AuthenticateFailedMessage = String.Empty
            AuthenticationOperation = TwoFactorAuthOpertion.VerifyAuthApp
            _LocalAuthenticationTask = Task.Run(Function() AuthenticateThrough2FACode())
            _LocalAuthenticationTask.ContinueWith(Sub(a) PostAuthenticationWork(a))
        Else
            ConfigureTwoFAErrorMsg.Visibility = System.Windows.Visibility.Visible
            _MainWindowViewModelObj.AuthenticateFailedMessage = "Verification Code is empty"
        End If
    End Sub
    ''' <summary>
    ''' Follows the same sequence as Verify2FACodeHandler, but reads the login code box, shows its
    ''' own error label and uses the LoginWith2FA mode.
    ''' </summary>
    Private Sub LoginWith2FACodeHandler(sender As Object, e As RoutedEventArgs)
        If Not String.IsNullOrEmpty(TwoFactorAuthVerificationCode.Text) Then
            BeginShowProgressBarStoryboard()
            _MainWindowViewModelObj.AuthenticateFailedMessage = String.Empty
            AuthenticationOperation = TwoFactorAuthOpertion.LoginWith2FA
            _LocalAuthenticationTask = Task.Run(Function() AuthenticateThrough2FACode())
            _LocalAuthenticationTask.ContinueWith(Sub(a) PostAuthenticationWork(a))
        Else
            TwoFAErrorMsg.Visibility = System.Windows.Visibility.Visible
            _MainWindowViewModelObj.AuthenticateFailedMessage = "Verification Code is empty"
        End If
    End Sub
    ''' <summary>
    ''' Follows the same sequence for a recovery code, using the recovery text box, its error label
    ''' and the LoginWithRecoveryCode mode.
    ''' </summary>
    Private Sub LoginWithRecoveryCodeHandler(sender As Object, e As RoutedEventArgs)
        If Not String.IsNullOrEmpty(TwoFactorAuthRecoveryCode.Text) Then
            BeginShowProgressBarStoryboard()
            _MainWindowViewModelObj.AuthenticateFailedMessage = String.Empty
            AuthenticationOperation = TwoFactorAuthOpertion.LoginWithRecoveryCode
            _LocalAuthenticationTask = Task.Run(Function() AuthenticateThrough2FACode())
            _LocalAuthenticationTask.ContinueWith(Sub(a) PostAuthenticationWork(a))
        Else
            RecoveryCodErrorMsg.Visibility = System.Windows.Visibility.Visible
            _MainWindowViewModelObj.AuthenticateFailedMessage = "Recovery Code is empty"
        End If
    End Sub
    ''' <summary>
    ''' The auth type comes from the AuthenticationOperation parameter, which hides the field of the
    ''' same name, and the access key sent is read from LoginAccessKeyTextBox. Any exception is
    ''' logged, shown next to the matching input and turned into a Nothing result, so callers must
    ''' treat Nothing as a failed verification.
    ''' </summary>
    Private Function Verify2FACode(verificationCode As String, TargetAccessKey As String, AuthenticationOperation As String) As Object
        Dim subscriptionObject As Object = Nothing
        Try
            Dim authType As String = AuthenticationOperation.ToString
            subscriptionObject = CommonComponents.CloudVoteApiClientObj.Verify2FACode(verificationCode, LoginAccessKeyTextBox.Text, authType)
        Catch ex As Exception
            HandleException(ex, "Verify2FACode")
            Display2FAErrorMsg(ex)
            subscriptionObject = Nothing
        End Try
        Return subscriptionObject
    End Function
    ''' <summary>
    ''' Chooses the error label from the class field, not from a parameter. Any mode other than the
    ''' two login modes, including VerifyAuthApp, shows the message on the configure-2FA label.
    ''' </summary>
    Private Sub Display2FAErrorMsg(ex As Exception)
        If AuthenticationOperation = TwoFactorAuthOpertion.LoginWith2FA Then
            TwoFAErrorMsg.Visibility = System.Windows.Visibility.Visible
            _MainWindowViewModelObj.AuthenticateFailedMessage = ex.Message
        ElseIf AuthenticationOperation = TwoFactorAuthOpertion.LoginWithRecoveryCode Then
            RecoveryCodErrorMsg.Visibility = System.Windows.Visibility.Visible
            _MainWindowViewModelObj.AuthenticateFailedMessage = ex.Message
        Else
            ConfigureTwoFAErrorMsg.Visibility = System.Windows.Visibility.Visible
            _MainWindowViewModelObj.AuthenticateFailedMessage = ex.Message
        End If
    End Sub
    ''' <summary>
    ''' Switches the long-operation popup to its recovery-code login body and footer.
    ''' </summary>
    Private Sub LoginInByRecoveryCodeClickHandler(sender As Object, e As RoutedEventArgs)
        ShowLongOperationPopupBodyAndFooter(LongOperationType.LoginWithTwoRecoveryCode)
    End Sub
    ''' <summary>
    ''' A type not listed here, or one with no case, leaves every popup hidden.
    ''' </summary>
    Private Sub ShowPopup(popuptype As MainWindowPopupType)
        HidePopup()
        Select Case popuptype
            Case MainWindowPopupType.SubscriptionInformation
                SubscriptionInfoPopup.Visibility = Windows.Visibility.Visible
            Case MainWindowPopupType.RenamePollSession
                RenamePollSessionPopup.Visibility = Windows.Visibility.Visible
        End Select
    End Sub
    ''' <summary>
    ''' An empty name shows the error and leaves the popup open. Otherwise the stored session id is
    ''' copied and then cleared before the rename, so the same id cannot be renamed a second time
    ''' without being chosen again. The list is reloaded and the popup closed before the toast
    ''' appears.
    ''' </summary>
    Private Sub RenameSession_Handler()
        Dim newName As String = NewSessionName.Text
        If String.IsNullOrEmpty(newName) Then
            RenameSessionErrorMsg.Visibility = System.Windows.Visibility.Visible
        Else
            RenameSessionErrorMsg.Visibility = System.Windows.Visibility.Collapsed
            Dim sessionId As String = PollSessionId
            PollSessionId = String.Empty
            MyLocalPollService.ChangePollingSessionName(CommonComponents.MyLocalCredential, sessionId, newName)
            DisplayPollSessionsAsync()
            HidePopup()
            ResetRenameSessionPopup()
            ShowToastMessage("Session successfully renamed", "Success", 1500)
        End If
    End Sub
    Private Sub ResetRenameSessionPopup()
        NewSessionName.Text = String.Empty
        RenameSessionErrorMsg.Visibility = System.Windows.Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Closing popups this way also stops any running keypad test and clears the rename form.
    ''' </summary>
    Private Sub HidePopup()
        SubscriptionInfoPopup.Visibility = Windows.Visibility.Collapsed
        RenamePollSessionPopup.Visibility = Windows.Visibility.Collapsed
        TestKeypadPopup.Visibility = System.Windows.Visibility.Collapsed
        _MainWindowViewModelObj.StopTestKeypads()
        ResetRenameSessionPopup()
    End Sub
    ''' <summary>
    ''' Only the subscription and test-keypad popups count here; a visible rename popup returns
    ''' False.
    ''' </summary>
    Private Function CheckPopupsVisibility() As Boolean
        Dim result As Boolean = False
        If SubscriptionInfoPopup.Visibility = System.Windows.Visibility.Visible Or TestKeypadPopup.Visibility = System.Windows.Visibility.Visible Then
            result = True
        End If
        Return result
    End Function
    Private Sub ShowSubscriptionInfoPopUp(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The plan of the signed-in subscription, as LocalAuthenticate read it: the apps are its on/off
        ' settings that are on, the features its settings that carry a value. Hidden settings are left out.
        Dim plan = CommonComponents.SubscriptionAppSettings.Where(Function(s) s.AppState <> AppSettingState.Hidden).ToList()
        ' A setting counts as an on/off switch when its value is empty or parses as a Boolean. For
        ' example, "true" and "" are switches, but "25" is a feature value. The New Boolean only
        ' receives the discarded parse result.
        Dim isSwitch As Func(Of SubscriptionAppSetting, Boolean) = Function(s) String.IsNullOrEmpty(s.Value) OrElse Boolean.TryParse(s.Value, New Boolean)
        ' Switches that are off are left out, so the list shows only the enabled apps.
        UserApps.ItemsSource = plan.Where(Function(s) isSwitch(s) AndAlso s.IsEnable).Select(Function(s) GetDescription(s.App)).ToList()
        ' Each feature is shown as "description: value". For a feature with Value "25", the line
        ' reads "<description>: 25".
        UserFeatures.ItemsSource = plan.Where(Function(s) Not isSwitch(s)).Select(Function(s) GetDescription(s.App) & ": " & GetFeatureSettingValue(s)).ToList()
        ShowPopup(MainWindowPopupType.SubscriptionInformation)
    End Sub
    ''' <summary>
    ''' Looks up the enum field by its name through reflection and returns its Description attribute
    ''' text. When the field has no such attribute, the plain member name is returned.
    ''' </summary>
    Public Function GetDescription(ByVal EnumConstant As [Enum]) As String
        Dim fi As FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())
        Dim attributes As DescriptionAttribute() =
        DirectCast(fi.GetCustomAttributes(
        GetType(DescriptionAttribute), False), DescriptionAttribute())

        If (attributes.Length > 0) Then
            Return attributes(0).Description
        Else
            Return EnumConstant.ToString()
        End If
    End Function
    ''' <summary>
    ''' In VB, comparing a String with "= Nothing" is also true for "", so an empty value gives "ON"
    ''' or "OFF" from IsEnable. Any other value is returned unchanged.
    ''' </summary>
    Public Function GetFeatureSettingValue(setting As SubscriptionAppSetting) As String
        Dim value As String = String.Empty
        If setting.Value = Nothing Then
            If setting.IsEnable = True Then
                value = "ON"
            Else
                value = "OFF"
            End If
        Else
            value = setting.Value
        End If
        Return value
    End Function
    ''' <summary>
    ''' Copies the session access key, which the toast calls the Event Code.
    ''' </summary>
    Private Sub CopyAccessKeyToClipBoard(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        System.Windows.Clipboard.SetText(_MainWindowViewModelObj.SessionAccessKey)
        ShowToastMessage("Event Code copied to clipboard", "Success", 1500)
    End Sub
    ''' <summary>
    ''' Hands a mailto link to the system so that the default mail client opens.
    ''' </summary>
    Private Sub contactSupport(sender As Object, e As RoutedEventArgs)
        Process.Start("mailto:support@company.example")
    End Sub
    ''' <summary>
    ''' Only shows the popup; the base id and IP are read when OK is clicked.
    ''' </summary>
    Private Sub GetEthernetInfo()
        EthernetInfoPopUp.Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Checks only that both fields are filled, not their format. The popup is closed before
    ''' ConnectToEthernet is called.
    ''' </summary>
    Private Sub ethernetbaseOkClick(sender As Object, e As RoutedEventArgs)
        If BaseIps.Text = "" Or BaseIds.Text = "" Then
            ShowToastMessage("Please Enter valid data for Base Id and Ip.", "Invalid Data", 3000)
            Return
        End If
        EthernetInfoPopUp.Visibility = Windows.Visibility.Collapsed
        _MainWindowViewModelObj.ConnectToEthernet(BaseIds.Text, BaseIps.Text)
    End Sub
    Private Sub ethernetbaseCancelClick(sender As Object, e As RoutedEventArgs)
        EthernetInfoPopUp.Visibility = Windows.Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Opens the same Ethernet popup that GetEthernetInfo shows.
    ''' </summary>
    Private Sub AdvancedEthernetClicked(sender As Object, e As RoutedEventArgs)
        EthernetInfoPopUp.Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Screenshots are taken only when the exporting session's key is "0", which the messages call
    ''' the active session. The spinner is hidden through the dispatcher at Normal priority on both
    ''' the success path and the exception path.
    ''' </summary>
    Private Sub GenerateScreenShots_Handler(sender As Object, e As RoutedEventArgs)
        Try
            If PollingSessionToExport.SessionKey = "0" Then
                Task.Run(AddressOf RunScreenShotsBackgroundTask)
                If presenterAppObj.GenerateScreenShotForActiveSession = True Then
                    ShowToastMessage("Screenshots generated successfully. Click the Export button to access them.", "", 3000)
                Else
                    ShowToastMessage("No data to generate screenshots, or they already have been generated. Click the Export button to open the Screenshots folder.", "", 3000)
                End If
            Else
                ShowToastMessage("Screenshots can only be generated for active sessions.", "", 3000)
            End If
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal,
            New ThreadStart(Sub()
                                LoadingSpinner.HideSpinner()
                            End Sub))
        Catch ex As Exception
            HandleException("MainWindow.GenerateScreenShots_Handler", ex)
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal,
            New ThreadStart(Sub()
                                LoadingSpinner.HideSpinner()
                            End Sub))
        End Try
    End Sub
    ''' <summary>
    ''' Stores the checkbox state as the text "True" or "False" under the ScreenShotProperty key.
    ''' IsChecked is read late-bound from sender.
    ''' </summary>
    Private Sub ScreenShotPropertyUpdate_handler(sender As Object, e As RoutedEventArgs)
        CommonComponents.MyLockboxManager.PutString(ScreenShotProperty, sender.IsChecked.ToString())
    End Sub
    ''' <summary>
    ''' Collapses only the test-keypad popup and leaves the other popups as they are.
    ''' </summary>
    Private Sub BtnTestKeypadPopupClose(sender As Object, e As RoutedEventArgs)
        TestKeypadPopup.Visibility = Windows.Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Escape is checked first and only closes the reports view while the presenter is active.
    ''' Delete opens the archive-polls operation, except when the key came from a text or password
    ''' box, so deleting typed text does not start an archive.
    ''' </summary>
    Private Sub MyMainWindow_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape AndAlso presenterAppObj IsNot Nothing AndAlso presenterAppObj.IsActive Then
            presenterAppObj.HideReportsView()
        ElseIf e.Key = System.Windows.Input.Key.Delete AndAlso Not TypeOf e.OriginalSource Is System.Windows.Controls.Primitives.TextBoxBase AndAlso Not TypeOf e.OriginalSource Is System.Windows.Controls.PasswordBox Then
            ShowLongOperationPopup(LongOperationType.ArchivePolls)
        End If
    End Sub
    ''' <summary>
    ''' Opens the link through the shell in the default browser. Setting Handled stops the hosting
    ''' control from also navigating to it.
    ''' </summary>
    Private Sub ReportsNavigationFromSettings(sender As Object, e As RequestNavigateEventArgs)
        Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri) With {.UseShellExecute = True})
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Persists the current view-model flag under the "ShowSyncNotification" key.
    ''' </summary>
    Private Sub ShowSyncNotificationClick(sender As Object, e As RoutedEventArgs)
        CommonComponents.MyLockboxManager.PutString("ShowSyncNotification", _MainWindowViewModelObj.ShowSyncNotification)
    End Sub
    ''' <summary>
    ''' Loads the stored flag into the view model. If no value is stored yet, the current view-model
    ''' value is written as the default, so the key exists after the first run.
    ''' </summary>
    Private Function SetShowSyncNotification()
        If CommonComponents.MyLockboxManager.GetString("ShowSyncNotification") IsNot Nothing Then
            _MainWindowViewModelObj.ShowSyncNotification = CommonComponents.MyLockboxManager.GetString("ShowSyncNotification")
        Else
            CommonComponents.MyLockboxManager.PutString("ShowSyncNotification", _MainWindowViewModelObj.ShowSyncNotification)
        End If
    End Function
#End Region

End Class
