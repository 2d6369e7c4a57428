' Holds the bindable state for one feature tile in a WPF view, raising PropertyChanged on every
' setter so bound controls refresh. Most properties are plain stored values, but several setters
' derive other properties. AppImageType picks a resource image for the shared FeatureImage
' control. InstallStatus toggles four status-image visibilities and a status text. AppState and
' SubscriptionExpirationDate rerun UpdateSubscriptionDependentInfo, which resets colours,
' messages, enablement and visibility and then adjusts them for the current state. Errors raised
' inside the InstallStatus setter go to HandleException, which always rethrows them wrapped in a
' new exception.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Each instance describes one tile. The defaults below already match the Demo state that AppState
''' starts in, so a tile looks consistent before any setter runs.
''' </summary>
Public Class FeatureViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The InstallStatus setter maps each value to one status text and at most one visible status
    ''' image. Unknown leaves every image collapsed.
    ''' </summary>
    Public Enum InstallStatusEnumeration
        Unknown
        Pending
        InProgress
        CompletedNormal
        CompletedAbnormal
    End Enum

    ''' <summary>
    ''' Raised only through NotifyPropertyChanged, which supplies the name of the property whose
    ''' setter called it.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _FeatureID As String = String.Empty
    Property FeatureID As String
        Get
            Return _FeatureID
        End Get
        Set(value As String)
            _FeatureID = value
            ' CallerMemberName fills in "FeatureID" here, so the event names the property without
            ' a hard-coded string.
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Short headline and identifier
    ''' </summary>
    Private _FeatureTitle As String = String.Empty
    Public Property FeatureTitle As String
        Get
            Return _FeatureTitle
        End Get
        Set(value As String)
            _FeatureTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _FeatureSubtitle As String = String.Empty
    Public Property FeatureSubtitle As String
        Get
            Return _FeatureSubtitle
        End Get
        Set(value As String)
            _FeatureSubtitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _FeatureDescription As String = String.Empty
    Public Property FeatureDescription As String
        Get
            Return _FeatureDescription
        End Get
        Set(value As String)
            _FeatureDescription = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _AppRegistryName As String = String.Empty
    Public Property AppRegistryName As String
        Get
            Return _AppRegistryName
        End Get
        Set(value As String)
            _AppRegistryName = value
            NotifyPropertyChanged()
        End Set
    End Property

    ' When user presses Test the app is launched with these parameters
    Private _Parameters As String = String.Empty
    Public Property Parameters As String
        Get
            Return _Parameters
        End Get
        Set(value As String)
            _Parameters = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _AppImageType As String = String.Empty
    Public Property AppImageType As String
        Get
            Return _AppImageType
        End Get
        Set(value As String)
            ' The notification goes out before the image is changed, so a listener reacting to
            ' AppImageType still sees the old image source at that moment.
            _AppImageType = value
            NotifyPropertyChanged()
            Dim ImagePath As String
            ' The match is against the value just stored. Any unrecognised name, including the
            ' default empty string, falls through to CloudTask.png.
            Select Case AppImageType
                Case "PowerPointAddInLogo"
                    ImagePath = "PPT.png"
                Case "CloudVoteGlassLogo"
                    ImagePath = "Desktop.png"
                Case "CloudVoteSlideDeckLogo"
                    ImagePath = "CloudVoteSlideDeckLogo.png"
                Case "CloudVoteGamesLogo"
                    ImagePath = "Winners.png"
                Case "CloudVoteElectionsLogo"
                    ImagePath = "Checkbox.png"
                Case "TimelineLogo"
                    ImagePath = "TimelineLogo.png"
                Case Else
                    ImagePath = "CloudTask.png"
            End Select
            ' This changes the Source of the existing Image rather than replacing FeatureImage, so
            ' no FeatureImage notification is raised. For assembly X and "TimelineLogo" the URI
            ' becomes "/X;component/Resources/TimelineLogo.png", resolved against the assembly's
            ' embedded resources.
            FeatureImage.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri($"/{My.Application.Info.AssemblyName};component/Resources/{ImagePath}", UriKind.Relative))
        End Set
    End Property

    Private _IsKeypadCapable As Boolean = True
    Property IsKeypadCapable As Boolean
        Get
            Return _IsKeypadCapable
        End Get
        Set(value As Boolean)
            _IsKeypadCapable = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsWebpadCapable As Boolean = False
    Property IsWebpadCapable As Boolean
        Get
            Return _IsWebpadCapable
        End Get
        Set(value As Boolean)
            _IsWebpadCapable = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsActivatedBySubscription As Boolean = True
    Public Property IsActivatedBySubscription As Boolean
        Get
            Return _IsActivatedBySubscription
        End Get
        Set(value As Boolean)
            _IsActivatedBySubscription = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _SubscriptionExpirationDate As Date = Date.MinValue
    Public Property SubscriptionExpirationDate As Date
        Get
            Return _SubscriptionExpirationDate
        End Get
        Set(value As Date)
            _SubscriptionExpirationDate = value
            NotifyPropertyChanged()
            ' The recompute reads AppState and the shared expiration flag, not this date, so
            ' setting the date refreshes the tile with whatever state is already set.
            UpdateSubscriptionDependentInfo()
        End Set
    End Property

    ' NOTE: Next two lines sync'ed across all FeatureViewModel classes
    ' But would be better as singles from platform constants application
    Private _LearnMoreURL As String = "https://www.vendor.example/audience-response-software"
    Property LearnMoreURL As String
        Get
            Return _LearnMoreURL
        End Get
        Set(value As String)
            _LearnMoreURL = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Only stored and notified here; nothing in this class derives it or reads it.
    ''' </summary>
    Private _internetDisabledAndWebpadAllowed As Boolean
    Property InternetDisabledAndWebpadAllowed As Boolean
        Get
            Return _internetDisabledAndWebpadAllowed
        End Get
        Set(value As Boolean)
            _internetDisabledAndWebpadAllowed = value
            NotifyPropertyChanged()
        End Set
    End Property

    ' CloudTask install status
    Private _InstallStatus As InstallStatusEnumeration = InstallStatusEnumeration.Unknown
    Property InstallStatus As InstallStatusEnumeration
        Get
            Return _InstallStatus
        End Get
        Set(value As InstallStatusEnumeration)
            _InstallStatus = value
            NotifyPropertyChanged()
            ' All four images are collapsed first, so after the switch at most one is visible even
            ' when the status moves from one value to another.
            Try
                PendingImageVisibility = Visibility.Collapsed
                InProgressImageVisibility = Visibility.Collapsed
                CompletedNormalImageVisibility = Visibility.Collapsed
                CompletedAbnormalImageVisibility = Visibility.Collapsed
                Select Case _InstallStatus
                    Case InstallStatusEnumeration.Pending
                        InstallStatusText = "Pending"
                        PendingImageVisibility = Visibility.Visible
                    Case InstallStatusEnumeration.InProgress
                        InstallStatusText = "In Progress"
                        InProgressImageVisibility = Visibility.Visible
                    Case InstallStatusEnumeration.CompletedNormal
                        InstallStatusText = "Successful"
                        CompletedNormalImageVisibility = Visibility.Visible
                    Case InstallStatusEnumeration.CompletedAbnormal
                        InstallStatusText = "Problem"
                        CompletedAbnormalImageVisibility = Visibility.Visible
                    ' Unknown, or any value outside the enumeration, lands here and keeps every
                    ' status image collapsed.
                    Case Else
                        InstallStatusText = "?"
                End Select
            Catch ex As Exception
                ' HandleException rethrows, so a failure still escapes the setter. By then
                ' _InstallStatus is already stored and its change has been announced.
                HandleException(ex)
            End Try
        End Set
    End Property

    ' Show tile or not
    Private _IsShown As Boolean = True
    Property IsShown As Boolean
        Get
            Return _IsShown
        End Get
        Set(value As Boolean)
            _IsShown = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' An auto-property with no change notification, so bindings to it will not refresh when it is
    ''' reassigned.
    ''' </summary>
    Public Property App As DorravoCloudVoteEnums.AppSetting

    ''' <summary>
    ''' One Image instance is created per view model. The AppImageType setter writes its Source, so
    ''' a view hosting this control sees image changes without a FeatureImage notification.
    ''' </summary>
    Private _FeatureImage As New Image()
    Public Property FeatureImage As Image
        Get
            Return _FeatureImage
        End Get
        Set(value As Image)
            _FeatureImage = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Foreground font color 
    ''' </summary>
    Private _FeatureForegroundColor As New SolidColorBrush(Colors.Gray)
    Public Property FeatureForegroundColor As SolidColorBrush
        Get
            Return _FeatureForegroundColor
        End Get
        Set(value As SolidColorBrush)
            _FeatureForegroundColor = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' ConvertFrom returns Object, and the result is narrowed to SolidColorBrush on assignment. The
    ''' same hex colour is the baseline that UpdateSubscriptionDependentInfo restores.
    ''' </summary>
    Private _FeatureBackgroundColor As SolidColorBrush = New BrushConverter().ConvertFrom("#3a4c65")
    Public Property FeatureBackgroundColor As SolidColorBrush
        Get
            Return _FeatureBackgroundColor
        End Get
        Set(value As SolidColorBrush)
            _FeatureBackgroundColor = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' This starting text matches what the Demo branch of UpdateSubscriptionDependentInfo sets, and
    ''' Demo is AppState's default.
    ''' </summary>
    Private _ExpirationMessage As String = "Demo"
    Public Property ExpirationMessage As String
        Get
            Return _ExpirationMessage
        End Get
        Set(value As String)
            _ExpirationMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ExpirationMessageForegroundColor As SolidColorBrush = New SolidColorBrush(Colors.Gold)
    Public Property ExpirationMessageForegroundColor As SolidColorBrush
        Get
            Return _ExpirationMessageForegroundColor
        End Get
        Set(value As SolidColorBrush)
            _ExpirationMessageForegroundColor = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ExpirationMessageBackgroundColor As SolidColorBrush = New BrushConverter().ConvertFrom("#3a4c65")
    Public Property ExpirationMessageBackgroundColor As SolidColorBrush
        Get
            Return _ExpirationMessageBackgroundColor
        End Get
        Set(value As SolidColorBrush)
            _ExpirationMessageBackgroundColor = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' "?" is the same text the InstallStatus setter gives for Unknown, the initial status.
    ''' </summary>
    Private _InstallStatusText As String = "?"
    Public Property InstallStatusText As String
        Get
            Return _InstallStatusText
        End Get
        Set(value As String)
            _InstallStatusText = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Starts collapsed, like the other three status images, which matches the Unknown starting
    ''' status.
    ''' </summary>
    Private _PendingImageVisibility As Visibility = Visibility.Collapsed
    Public Property PendingImageVisibility As Visibility
        Get
            Return _PendingImageVisibility
        End Get
        Set(value As Visibility)
            _PendingImageVisibility = value
            NotifyPropertyChanged()
        End Set
    End Property


    Private _InProgressImageVisibility As Visibility = Visibility.Collapsed
    Public Property InProgressImageVisibility As Visibility
        Get
            Return _InProgressImageVisibility
        End Get
        Set(value As Visibility)
            _InProgressImageVisibility = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _CompletedNormalImageVisibility As Visibility = Visibility.Collapsed
    Public Property CompletedNormalImageVisibility As Visibility
        Get
            Return _CompletedNormalImageVisibility
        End Get
        Set(value As Visibility)
            _CompletedNormalImageVisibility = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _CompletedAbnormalImageVisibility As Visibility = Visibility.Collapsed
    Public Property CompletedAbnormalImageVisibility As Visibility
        Get
            Return _CompletedAbnormalImageVisibility
        End Get
        Set(value As Visibility)
            _CompletedAbnormalImageVisibility = value
            NotifyPropertyChanged()
        End Set
    End Property


    Private _IsEnabled As Boolean = True
    ''' <summary>
    ''' If true use background images and allow all tasks
    ''' If false use back images and preclude running the task with IsEnabled false
    ''' </summary>
    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            _IsEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Setting this reruns UpdateSubscriptionDependentInfo. The initial Demo value is assigned to
    ''' the field directly, so that method has not run for it.
    ''' </summary>
    Private _AppState As DorravoCloudVoteEnums.AppSettingState = DorravoCloudVoteEnums.AppSettingState.Demo
    Public Property AppState As DorravoCloudVoteEnums.AppSettingState
        Get
            Return _AppState
        End Get
        Set(value As DorravoCloudVoteEnums.AppSettingState)
            _AppState = value
            NotifyPropertyChanged()
            UpdateSubscriptionDependentInfo()
        End Set
    End Property

    ''' <summary>
    ''' Not supported with custom control yet.
    ''' </summary>
    Private _ToolTipMsg As String = Nothing
    Public Property ToolTipMsg As String
        Get
            Return _ToolTipMsg
        End Get
        Set(value As String)
            _ToolTipMsg = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Denotes whether a free app or premium one requiring subscription. 
    ''' </summary>
    Private _IsFreeFeature As Boolean = True
    ''' <summary>
    ''' Stored and notified only. Nothing in this class reads it when deciding the state-dependent
    ''' display.
    ''' </summary>
    Public Property IsFreeFeature As Boolean
        Get
            Return _IsFreeFeature
        End Get
        Set(value As Boolean)
            _IsFreeFeature = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Resetting to a baseline first means a tile leaving Disabled or Hidden gets re-enabled and
    ''' shown again. Each assignment raises its own PropertyChanged, so one call can fire several
    ''' notifications. ExpirationMessage is not part of the baseline and keeps its previous text
    ''' unless a branch sets it.
    ''' </summary>
    Private Sub UpdateSubscriptionDependentInfo()
        IsEnabled = True ' Can run until disabled due to full expiration
        IsShown = True ' Shown until hidden due to full expiration
        ToolTipMsg = Nothing
        FeatureBackgroundColor = New BrushConverter().ConvertFrom("#3a4c65")
        ExpirationMessageBackgroundColor = New BrushConverter().ConvertFrom("#3a4c65")
        ' The White baseline applies to Disabled and Full. Demo replaces it with Gold just below.
        ExpirationMessageForegroundColor = New BrushConverter().ConvertFrom("White")
        Select Case AppState

            Case DorravoCloudVoteEnums.AppSettingState.Demo
                ExpirationMessage = "Demo"
                ExpirationMessageForegroundColor = New BrushConverter().ConvertFrom("Gold")

            Case DorravoCloudVoteEnums.AppSettingState.Disabled
                ' In both Disabled sub-cases the tile gets a red message background and a grey
                ' tile background.
                ExpirationMessageBackgroundColor = New BrushConverter().ConvertFrom("Red")
                FeatureBackgroundColor = New BrushConverter().ConvertFrom("#555555")
                ' Expired keeps IsEnabled True, so the task can still run. Only the non-expired
                ' Disabled case clears IsEnabled.
                If CommonComponents.IsSubscriptionExpired Then
                    ExpirationMessage = "Expired"
                    ToolTipMsg = "This feature is disabled because your subscription has expired." & vbCrLf & " Click the Renew button to activate it."
                Else
                    ExpirationMessage = "Disabled"
                    ToolTipMsg = "Click Learn More for more information and demonstration of the full product."
                    IsEnabled = False
                End If

            ' Full only changes the message, keeping every baseline colour and flag.
            Case DorravoCloudVoteEnums.AppSettingState.Full
                ExpirationMessage = "Full Access"

                ' Give a second chance at demonstrating the product before eliminating it from view
            Case DorravoCloudVoteEnums.AppSettingState.Hidden
                ' Hidden hides the tile but sets no message, so ExpirationMessage keeps whatever
                ' text it had before.
                IsShown = False

        End Select
    End Sub

    ''' <summary>
    ''' Handle exception here to display and/or log appropriately
    ''' </summary>
    ''' <param name="TargetException"></param>
    Public Sub HandleException(TargetException As Exception)
        ' Uses a generic caption and non-fatal as defaults, then delegates to the three-argument
        ' overload.
        HandleException(TargetException, "Exception Encountered", False)
    End Sub

    ''' <summary>
    ''' Handle exception here to display and/or log appropriately
    ''' </summary>
    ''' <param name="TargetException"></param>
    ''' <param name="CallerMessage"></param>
    Public Sub HandleException(TargetException As Exception, CallerMessage As String)
        ' Delegates with IsFatal set to False.
        HandleException(TargetException, CallerMessage, False)
    End Sub

    ''' <summary>
    ''' Handle exception here to display and/or log appropriately
    ''' </summary>
    ''' <param name="TargetException">Thrown exception to be processed</param>
    ''' <param name="CallerMessage">Custom messaging to be incorporated</param>
    ''' <param name="IsFatal">Set true if unrecoverable error </param>
    Public Sub HandleException(TargetException As Exception, CallerMessage As String, IsFatal As Boolean)
        ' Every path through the overloads ends here. It throws a new Exception that carries
        ' CallerMessage as its message and the original exception as InnerException, so the
        ' failure propagates to the caller.
        Throw New Exception(CallerMessage, TargetException)
    End Sub

    ''' <summary>
    ''' Called with no argument, propertyName becomes the calling member's name, for example
    ''' "IsShown" from that setter. Passing Nothing explicitly would tell WPF that every property
    ''' changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
