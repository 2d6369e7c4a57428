' Shared application state and helpers used across the desktop app: the cloud and local
' credentials, the lockbox manager, subscription feature settings, proxy settings, paths and UI
' message text. LocalAuthenticate builds the local guest credential from lockbox data and from
' whatever the cloud credential already holds. It then loads the expiry flag and the per-app
' settings that IsFeatureEnable and GetSettingValue read. Brand logos are cached under file names
' keyed by GetCurrentLoggedInUserAccessKey, so downloading, reading and deleting a logo only agree
' while that key stays the same. Other helpers read the web app URL from the XML config and cache
' it, copy settings onto view models by reflection, and search the WPF visual tree.
Imports System.DirectoryServices
Imports System.Drawing
Imports System.Deployment.Application
Imports System.Reflection
Imports System.IO
Imports LockboxManager
Imports System.ComponentModel
Imports System.Windows
Imports PollModels
Imports LoggingLibrary
Imports PollDataStore
Imports EZVOTEConnect.FileSystemObjects

Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices


Imports SubscriptionModels
Imports System.Windows.Threading
Imports PollDataStore.DataModels
Imports PollDataStore.InMenoryDataManagement
Imports EZVOTEConnect.UDP
Imports PollHubProxyForWPF
Imports System.Windows.Forms
Imports CloudVoteAPIViewModels
Imports CloudVoteAPIClientLibrary
Imports ObjectSerializer.Serializer
Imports ListViewerControl
Imports WelneVex
Imports DorravoCloudVoteEnums
Imports System.Text
Imports CloudVoteLayoutFinder
Imports CloudVotePathsLocator
Imports WarningPopupBallon
Imports TwoButtonPrompt
Imports MelreTor.ViewModels.Subscription
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports MelreTor.ViewModels.Setting

Module CommonComponents

#Region "Properties"

    Public appSettingsMod As New AppSettingsModel

    Public ConnectAppInstallDirRootPath As String = System.AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Read by GetWebAppURL, which looks in this file for the web app address.
    ''' </summary>
    Public AppConfigXMLFilePath As String = ConnectAppInstallDirRootPath & "appConfig.xml"

    ''' <summary>
    ''' Relative page path that GetSubscriptionExpiredWebPageURL appends to the web app base URL.
    ''' </summary>
    Public SubscriptionExpiredPagePath As String = "MySubscription/SubscriptionExpired"
    Public proxySettingsMod As New ProxySettingsModel

    ''' <summary>
    ''' Shared lockbox used by LocalAuthenticate and IsSubscriptionAuthenticated; IsLicenseModeDemo
    ''' creates its own instance instead of using this one.
    ''' </summary>
    Public MyLockboxManager As New LockboxManager.LockboxManager("")
    Public SubscriptionSettingsMod As SubscriptionSettingsGetViewModel = Nothing

    ''' <summary>
    ''' Temporary CSV export file; DeleteTempPl removes it.
    ''' </summary>
    Public _TemporaryExportPLFilePath As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.Temp) & "\TempPL.csv"
    ''' <summary>
    ''' Filled by cloud sign-in. GetCurrentLoggedInUserAccessKey prefers its access key, and
    ''' LocalAuthenticate copies its plan fields into the local credential.
    ''' </summary>
    Public MyCloudCredential As New Credential
    Public MyLocalCredential As New Credential
#Region "Brand Logo"
    ''' <summary>
    ''' Cached logos are stored here as the access key followed by "_BrandLogo.jpg", so each access
    ''' key has its own file.
    ''' </summary>
    Dim _CacheBrandLogoRoot As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.BrandLogoImage)
    Dim _DefaultBrandLogoRoot As String = ConnectAppInstallDirRootPath & "\Resources\BrandLogo\Default\"
    Dim _BrandLogoExtension As String = ".jpg"
#End Region
    ''' <summary>
    ''' Shared by HandleException and by the subscription service proxy below.
    ''' </summary>
    Private _Loger As New Logging("Common")
    Public MyWebAppIdentifier As New SubscriptionModels.WebAppIdentifier(SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration.DESKTOP_APP)
    Public MultiVoteDataManagerObj As New MultiVoteDataManager()
    Public ActiveTemplateSlide As Slide = Nothing
    Public ActivePollingSlide As Slide = Nothing
    Public CloudServerUpdateStatus As CloudServerUpdateStatusEnum = CloudServerUpdateStatusEnum.None
    Public CloudServerUpdateManager As New CloudServerStatusManager
    Public Property IsDemoMode As Boolean = False
    Public UseWindowsMediaPlayer As Boolean = True
    Public Property BaseTypeToDetect As HardwarePollingManager.HardwarePollingManager.BaseType
    Public PollingHubService As New PollingHubService()
    Public CloudVoteApiClientObj As New CloudVoteAPIClient
    Public MySubscriptionCloudServiceProxy As New SubscriptionProServiceProxy(_Loger)
    Public Repository As New LiteDBRepository(New Logging("Litedb"))
    ''' <summary>
    ''' Replaced as a whole by LocalAuthenticate, and read by IsFeatureEnable and GetSettingValue.
    ''' </summary>
    Public SubscriptionAppSettings As New List(Of SubscriptionAppSetting)
    Public Const FEATURE_DISABLED_MSG_SHORT As String = "This feature is currently disabled in your subscription."
    Public Const FEATURE_EXPIRED_MSG_SHORT As String = "This feature is currently disabled becuase your subscription has expired."
    Public Const FEATURE_DISABLED_MSG As String = "This feature is currently disabled in your subscription. Please contact " & vbNewLine & "help@vendor.example to learn more about and/or enable it."
    Public Const FEATURE_EXPIRED_MSG As String = "This feature is disabled because your subscription has expired." & vbNewLine & " Click the Renew button to activate it."
    Public Const SYNC_TEMPLATES As String = "Sync templates with cloud."
    Public Const SYNC_POLLS As String = "Sync remote polls to your CloudVOTE account."
    Public Const NOPOLLSTOSYNC As String = "There is no report(s) to sync with cloud."
    Public Const NOTEMPLATESTOSYNC As String = "There is no template(s) to sync with cloud."
    Public Const NOREPORTTOARCHIVE As String = "There is no report(s) to archive."
    Public Const NOREPORTTOSELECT As String = "There is no report(s) to select."
    Public Const CLICKREPORTTOARCHIVE As String = "Click on report(s) to archive."
    Public Const CLICKREPORTTOSELECT As String = "Click on report(s) to select."


    Public Const NOTEMPLATETOARCHIVE As String = "There is no template(s) to archive."
    Public Const CLICKTEMPLATETOARCHIVE As String = "Click on template(s) to archive."


    Public Const NOREPORTTORESTORE As String = "There is no report(s) to Restore."
    Public Const NOREPORTTODELETE As String = "There is no report(s) to Delete."
    Public Const CLICKREPORTTORESTORE As String = "Click on report(s) to restore."
    Public Const CLICKREPORTTODELETE As String = "Click on report(s) to delete."

    Public Const NOARCHIVETEMPLATETORESTORE As String = "There is no archived template(s) to restore."
    Public Const CLICKARCHIVETEMPLATETORESTORE As String = "Click on archived template(s) to restore."
    Public Const ANYWHERE_APP_NAME As String = "Anywhere Polling"
    Public Const TOWNVOTE_APP_NAME As String = "Voting & Elections"
    Public Const GAMES_APP_NAME As String = "Team Games"
    Public Const MOBILE_POLLING_APP_NAME As String = "CloudVOTE Desktop"
    Public Const TIMELINE_APP_NAME As String = "Timeline"
    Public Const EZVOTE_APP_NAME As String = "PowerPoint Polling"
    ''' <summary>
    ''' Set by LocalAuthenticate from the lockbox plan.
    ''' </summary>
    Public IsSubscriptionExpired As Boolean = False
#End Region

    ''' <summary>
    ''' Lockbox entry whose stored text IsSubscriptionAuthenticated converts with CBool.
    ''' </summary>
    Public Const LockboxKey_IsAuthenticated As String = "IsAuthenticated"

#Region "SuscbirptionManagment"
    ''' <summary>
    ''' CallerMemberName fills in the calling method's name, so the log shows where the failure
    ''' happened. Errors raised while logging are swallowed, so this never throws back into a Catch
    ''' block.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As Exception, <CallerMemberName> Optional CallerMessage As String = "")
        Try
            _Loger.LogException(CallerMessage, TargetException)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "EZVoteConnect "
    ''' <summary>
    ''' A failed delete is logged and not rethrown, so callers carry on.
    ''' </summary>
    Public Sub DeleteTempPl()
        Try
            If System.IO.File.Exists(_TemporaryExportPLFilePath) Then
                System.IO.File.Delete(_TemporaryExportPLFilePath)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each key/value setting, looks up a public property of T with the same name and assigns
    ''' the converted value; keys with no matching property are skipped. Boolean and Int32
    ''' properties are parsed, and text that fails to parse becomes False or 0 because TryParse sets
    ''' its result to the default. For example, "MaxCount" = "abc" sets an Int32 MaxCount to 0. Any
    ''' other property type gets the raw string value as is.
    ''' </summary>
    Public Sub CopySettingsDataToViewModel(Of T)(ByRef viewModelObj As T, subscriptionSettingsMod As SubscriptionSettingsGetViewModel)
        Dim MyPropInfo As PropertyInfo = Nothing
        Dim MyType As Type = GetType(T)
        For Each setting In subscriptionSettingsMod.Settings
            MyPropInfo = MyType.GetProperty(setting.Key)
            If MyPropInfo IsNot Nothing Then
                ' Matches on the lowercased short type name, so "Boolean" becomes "boolean" and
                ' "Int32" becomes "int32". A Nullable(Of Boolean) property has the name
                ' "Nullable`1" and falls to the Case Else branch.
                Select Case MyPropInfo.PropertyType.Name.ToLower
                    Case "boolean"
                        Dim b As Boolean = False
                        Boolean.TryParse(setting.Value, b)
                        MyPropInfo.SetValue(viewModelObj, b)
                    Case "int32"
                        Dim b As Integer = 0
                        Integer.TryParse(setting.Value, b)
                        MyPropInfo.SetValue(viewModelObj, b)
                    Case Else
                        MyPropInfo.SetValue(viewModelObj, setting.Value)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Treats the argument as a file path and creates its parent folder. For "C:\a\b\f.txt" it
    ''' creates C:\a\b, and for "C:\a\b\" the folder is C:\a\b itself. Create does nothing if the
    ''' folder already exists.
    ''' </summary>
    Public Sub CreateDirectoryPath(path As String)
        Dim fileInfo As New System.IO.FileInfo(path)
        If fileInfo.Directory IsNot Nothing Then
            fileInfo.Directory.Create()
        End If
    End Sub

#End Region

#Region "Local Guest Authentication"
    ''' <summary>
    ''' Key order is the argument first, then the lockbox subscription key. The credential is always
    ''' marked GuestMode and authenticated. After that, cloud values override lockbox values where
    ''' present: the subscription id unless it is "0", and the access key unless it is blank. Errors
    ''' are logged and swallowed, so an exception partway through leaves the credential partly
    ''' filled.
    ''' </summary>
    Public Sub LocalAuthenticate(Optional ByVal TargetSubscriptionKey As String = "")
        Try
            If TargetSubscriptionKey = "" Then
                TargetSubscriptionKey = MyLockboxManager.GetMySubscriptionKey()
            End If
            ' With no key from either source, a fixed key is used and the access key is cleared.
            ' Otherwise an existing access key is kept, and the lockbox's most recent one is used
            ' only when it is blank.
            If TargetSubscriptionKey = "" Then
                TargetSubscriptionKey = "000000"
                MyLocalCredential.AccessKey = String.Empty
            Else
                If String.IsNullOrWhiteSpace(MyLocalCredential.AccessKey) Then
                    MyLocalCredential.AccessKey = MyLockboxManager.GetMostRecentAccessKey()
                End If
            End If
            MyLocalCredential.CredentialType = Credential.CredentialTypeEnumeration.GuestMode
            MyLocalCredential.IsAuthenticated = True
            MyLocalCredential.SubscriptionKey = TargetSubscriptionKey
            MyLocalCredential.SubscriptionId = MyLockboxManager.GetMySubscriptionId()
            MyLocalCredential.WebAppID = MyWebAppIdentifier.WebAppID
            MyLocalCredential.AuthenticationDateTime = Now
            If MyCloudCredential IsNot Nothing Then
                If String.IsNullOrWhiteSpace(MyCloudCredential.JoinAccessKey) = False Then
                    MyLocalCredential.JoinAccessKey = MyCloudCredential.JoinAccessKey
                End If
            End If
            ' Only the subscription type depends on the cloud sign-in state. The fields in the
            ' With block are copied even when the cloud credential is not authenticated.
            If MyCloudCredential.IsAuthenticated Then
                MyLocalCredential.SubscriptionType = MyCloudCredential.SubscriptionType
            End If
            With MyLocalCredential
                .AdHocOptions = MyCloudCredential.AdHocOptions
                .AssemblyName = MyCloudCredential.AssemblyName
                .EnableTimeline = MyCloudCredential.EnableTimeline
                .MaxParticipants = MyCloudCredential.MaxParticipants
                ' A cloud id of "0" leaves the lockbox id assigned above in place.
                If MyCloudCredential.SubscriptionId <> "0" Then
                    .SubscriptionId = MyCloudCredential.SubscriptionId
                End If
                If String.IsNullOrWhiteSpace(MyCloudCredential.AccessKey) = False Then
                    .AccessKey = MyCloudCredential.AccessKey
                End If

            End With
            ' The plan and its expiry come from the lockbox, where the offline licence or the cloud sign-in stored them.
            Dim lockboxPlan As New LocalSubscriptionSettingsManager(MyLockboxManager)
            ' Runs after the credential is complete because the app settings are looked up by the
            ' final SubscriptionId.
            IsSubscriptionExpired = lockboxPlan.IsSubscriptionExpired()
            SubscriptionAppSettings = lockboxPlan.GetSubscriptionAppSettings(MyLocalCredential.SubscriptionId)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The cloud access key wins over the local one; the result is an empty string when neither has
    ''' one or when an error occurs.
    ''' </summary>
    Public Function GetCurrentLoggedInUserAccessKey() As String
        Dim AccessKey As String = String.Empty
        Try
            If MyCloudCredential IsNot Nothing AndAlso
                    String.IsNullOrWhiteSpace(MyCloudCredential.AccessKey) = False Then
                AccessKey = MyCloudCredential.AccessKey
                Return AccessKey
            ElseIf MyLocalCredential IsNot Nothing AndAlso
                    String.IsNullOrWhiteSpace(MyLocalCredential.AccessKey) = False Then
                AccessKey = MyLocalCredential.AccessKey
                Return AccessKey
            End If
        Catch ex As Exception
        End Try
        Return AccessKey
    End Function

#Region "Brand Logo"
    '1. Download, cache, assign, and refresh it if the BL been updated or changed(web/desktop) 
    '(Done after each login and on app startup)
    Private Sub DeleteCachedBrandLogo()
        Try
            ' Uses the current access key, which can differ from the key passed to
            ' DownloadBrandLogo.
            Dim TargetPath As String = _CacheBrandLogoRoot & GetCurrentLoggedInUserAccessKey() & "_BrandLogo" & _BrandLogoExtension
            If System.IO.File.Exists(TargetPath) Then
                System.IO.File.Delete(TargetPath)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    'Using Stream approach to avoid locking physical image files (which is caused from direct image source setting)
    Public ReadOnly Property CachedBrandLogoImg As BitmapImage
        Get
            Dim imgBrandLogo As BitmapImage = Nothing
            Dim TargetPath As String = String.Empty
            Try
                TargetPath = _CacheBrandLogoRoot & GetCurrentLoggedInUserAccessKey() & "_BrandLogo" & _BrandLogoExtension
                If System.IO.File.Exists(TargetPath) Then
                    imgBrandLogo = New BitmapImage()
                    ' With OnLoad the whole image is read during EndInit, so the stream can close
                    ' when Using ends. Freeze makes the bitmap usable from other threads. The
                    ' result is Nothing when no cached file exists, and errors go to the caller.
                    Using stream = New FileStream(TargetPath, FileMode.Open, FileAccess.Read)
                        imgBrandLogo.BeginInit()
                        imgBrandLogo.CacheOption = BitmapCacheOption.OnLoad
                        imgBrandLogo.StreamSource = stream
                        imgBrandLogo.EndInit()
                        imgBrandLogo.Freeze()
                    End Using
                End If
            Catch ex As Exception
                Throw (ex)
            End Try
            Return imgBrandLogo
        End Get
    End Property

    Public ReadOnly Property DefaultBrandLogoImg As BitmapImage
        Get
            Dim imgBrandLogo As BitmapImage = Nothing
            Dim TargetPath As String = String.Empty
            Try
                ' Fixed default logo in the install folder; the result is Nothing if the file is
                ' missing.
                TargetPath = _DefaultBrandLogoRoot & "EZVoteConnectLogo.png"
                If System.IO.File.Exists(TargetPath) Then
                    imgBrandLogo = New BitmapImage()
                    Using stream = New FileStream(TargetPath, FileMode.Open, FileAccess.Read)
                        imgBrandLogo.BeginInit()
                        imgBrandLogo.CacheOption = BitmapCacheOption.OnLoad
                        imgBrandLogo.StreamSource = stream
                        imgBrandLogo.EndInit()
                        imgBrandLogo.Freeze()
                    End Using
                End If
            Catch ex As Exception
                Throw (ex)
            End Try
            Return imgBrandLogo
        End Get
    End Property

    ''' <summary>
    ''' Downloads to a fixed temporary name first, then deletes the current cached logo and renames
    ''' the temporary file. The old logo is therefore removed only after the download succeeds. A
    ''' blank URL does nothing, and errors are logged under this method's name.
    ''' </summary>
    Public Async Function DownloadBrandLogo(imageURL As String, accessKey As String) As Task
        Try
            CreateDirectoryPath(_CacheBrandLogoRoot)
            Using Client As New ProxyAwareComponents.ProxyAwareWebClient(proxySettingsMod.IsAutoProxy, proxySettingsMod.proxyAddress, proxySettingsMod.Proxyport, proxySettingsMod.Proxyusername, proxySettingsMod.Proxypasswd, proxySettingsMod.UseDefaultCreds)
                If Not String.IsNullOrWhiteSpace(imageURL) Then
                    Dim components = imageURL.Split("/")

                    Client.DownloadFile(New Uri(imageURL), _CacheBrandLogoRoot & "Temp_BrandLogo" & ".jpg")
                    DeleteCachedBrandLogo()
                    ' File.Move fails if the target exists; the delete just before removes the
                    ' file for the current access key, so this works when accessKey matches that
                    ' key.
                    System.IO.File.Move(_CacheBrandLogoRoot & "Temp_BrandLogo" & ".jpg", _CacheBrandLogoRoot & accessKey & "_BrandLogo" & ".jpg")
                End If
            End Using
        Catch ex As Exception
            HandleException(ex, "DownloadBrandLogo")
        End Try
    End Function
#End Region

#Region "RegistrationManager"

    ''' <summary>
    ''' Demo mode means the lockbox has no activation date, which it reports as DateTime.MinValue.
    ''' </summary>
    Public Function IsLicenseModeDemo() As Boolean
        Try
            Dim lm As New LockboxManager.LockboxManager("")
            Dim activationDateTime As New DateTime
            activationDateTime = lm.GetActivationDateTime()
            If Not activationDateTime.Equals(DateTime.MinValue) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Reads a named property through reflection and returns its ToString. If the property is
    ''' missing or its value is Nothing, the exception is logged and the default string set below is
    ''' returned.
    ''' </summary>
    Public Function GetPropertyValue(src As Object, propName As String) As String
        Dim myResult As String = "#FF223355"
        Try
            myResult = src.GetType().GetProperty(propName).GetValue(src, Nothing).ToString()
        Catch ex As Exception
            HandleException(ex)
        End Try
        Return myResult
    End Function

    ''' <summary>
    ''' Returns the text of the first answer with the given ordinal, or an empty string when none
    ''' matches or an error occurs.
    ''' </summary>
    Public Function GetAnswerText(ByRef lstAnswer As System.ComponentModel.BindingList(Of PollModels.Answer), answerOrdinal As Integer) As String
        Dim result As String = String.Empty
        Try
            Dim targetAns = From ans In lstAnswer
                            Where ans.AnswerOrdinal = answerOrdinal
                            Select ans
            If targetAns.Count > 0 Then
                Return targetAns(0).AnswerText
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
        Return result

    End Function

    Public Function GetSubscriptionExpiredWebPageURL() As String
        Return GetWebAppURL() & SubscriptionExpiredPagePath
    End Function

    Dim _WebAppURL = String.Empty
    ''' <summary>
    ''' After the first successful read the value is cached. Otherwise the DorravoWebAppURL entry is
    ''' read from the config XML. If the file, the entry or the read fails, a fixed fallback URL is
    ''' returned without caching, so the file is read again on the next call.
    ''' </summary>
    Public Function GetWebAppURL() As String
        If Not String.IsNullOrEmpty(_WebAppURL) Then
            Return _WebAppURL
        Else
            Try
                Dim appConfig = New ObjectSerializer().DeserializeFromFile(Of SubscriptionSettingsGetViewModel)(AppConfigXMLFilePath)
                Dim settings As List(Of SettingGetViewModel) = appConfig.Settings
                Dim result As IEnumerable(Of SettingGetViewModel) = From setting In settings
                                                                    Where setting.Key.Equals("DorravoWebAppURL")
                                                                    Select setting
                If result IsNot Nothing AndAlso result.Count > 0 Then
                    _WebAppURL = result(0).Value
                    Return _WebAppURL
                End If
            Catch ex As Exception
                HandleException(ex)
            End Try
        End If
        Return "http://app.pollingservice.example"
    End Function

    Public Const LockboxKey_UserEmailAddress As String = "UserEmailAddress"
    Public Const LockboxKey_UserPasswd As String = "UserPasswd"


    ''' <summary>
    ''' SubscriptionAppSettings starts empty, every feature off, until a plan is assigned. If entries
    ''' for an app repeat, one enabled entry is enough to return True.
    ''' </summary>
    Public Function IsFeatureEnable(ByVal app As AppSetting) As Boolean
        Return SubscriptionAppSettings.Any(Function(x As SubscriptionAppSetting) x.App = app AndAlso x.IsEnable = True)
    End Function

    ''' <summary>
    ''' Returns the Value of the first entry for the app, or 0 when there is none. Unlike
    ''' IsFeatureEnable, it ignores IsEnable.
    ''' </summary>
    Public Function GetSettingValue(ByVal app As AppSetting) As Integer
        Dim value As Integer
        Dim setting = SubscriptionAppSettings.FirstOrDefault(Function(x As SubscriptionAppSetting) x.App = app)

        If setting IsNot Nothing Then
            value = setting.Value
        End If
        Return value
    End Function

    ''' <summary>
    ''' Depth-first search through the visual tree in child order. A child that is not a T is
    ''' searched recursively. A T child is returned if its Name matches, or if childName is empty.
    ''' The result is Nothing if nothing matches. For example, a Button named "Ok" inside a Grid is
    ''' found by searching the Grid's children.
    ''' </summary>
    Public Function FindChild(Of T As DependencyObject)(parent As DependencyObject, ByVal childName As String) As T

        ' Confirm parent is valid.
        If parent Is Nothing Then Return Nothing

        Dim foundChild As T = Nothing

        Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(parent)
        For i As Integer = 0 To childrenCount - 1
            Dim child = VisualTreeHelper.GetChild(parent, i)

            ' If the child is not of the request child type child
            Dim childType = TryCast(child, T)
            If childType Is Nothing Then
                ' recursively drill down the tree
                foundChild = FindChild(Of T)(child, childName)

                ' If the child is found, break so we do not overwrite the found child. 
                If foundChild IsNot Nothing Then
                    Exit For
                End If
            ElseIf Not String.IsNullOrEmpty(childName) Then
                Dim frameworkElement = TryCast(child, FrameworkElement)
                ' If the child's name is set for search
                If frameworkElement IsNot Nothing AndAlso frameworkElement.Name = childName Then
                    ' if the child's name is of the request name
                    foundChild = CType(child, T)
                    Exit For
                End If
            Else
                ' child element found.
                foundChild = CType(child, T)
                Exit For
            End If
        Next

        Return foundChild
    End Function

    ''' <summary>
    ''' The stored text must convert with CBool, for example "True". A value that cannot convert
    ''' raises an exception that is logged, and the result is False.
    ''' </summary>
    Public Function IsSubscriptionAuthenticated() As Boolean
        Dim IsAuthethicated As Boolean = False
        Try
            If CBool(MyLockboxManager.GetString(CommonComponents.LockboxKey_IsAuthenticated)) Then
                IsAuthethicated = True
                Return True
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
        Return IsAuthethicated
    End Function

    ''' <summary>
    ''' Encodes the GDI+ bitmap as BMP into memory and loads it with OnLoad, so the pixels are
    ''' copied before the stream is disposed. Unlike the logo properties, the result is not frozen.
    ''' </summary>
    Public Function BitmapToImageSource(ByVal bitmap As Bitmap) As BitmapImage
        Dim bitmapImage = New BitmapImage()
        Using memory As MemoryStream = New MemoryStream()
            bitmap.Save(memory, System.Drawing.Imaging.ImageFormat.Bmp)
            ' Save leaves the stream at its end, so it is rewound before the decoder reads it.
            memory.Position = 0
            With bitmapImage
                .BeginInit()
                .StreamSource = memory
                .CacheOption = BitmapCacheOption.OnLoad
                .EndInit()
            End With
        End Using
        Return bitmapImage
    End Function

End Module
