' Adds a two-factor sign-in step to the main window. It reads the entered code from the box that
' matches the current AuthenticationOperation and passes it, with the access key and the operation
' name, to Verify2FACode. A non-null credential is converted, stored in
' CommonComponents.MyCloudCredential and handed to PostUserVerifiedWork. The file also declares
' deployment kinds, two delegates and small export helpers: file type and orientation wrappers
' whose display Name is set each time their ID is assigned, and a question record holding poll and
' slide ordinals.
Option Strict On
Option Explicit On
Option Infer Off
Imports System
Imports System.Windows
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports EZVOTEConnect.Presenter
Imports System.ComponentModel
Imports System.Windows.Media.Animation
Imports System.Windows.Interop
Imports System.Net.Http
Imports System.Net.NetworkInformation
Imports PollModels
Imports System.IO.Path
Imports ObjectSerializer
Imports LoggingLibrary
Imports ARServiceForFileSystem
Imports ARModels
Imports System.Windows.Forms
Imports System.Net.Mail
Imports System.Security.Policy
Imports PollServiceLibrary
Imports System.Security.Claims
Imports Microsoft.AspNetCore.SignalR.Client
Imports TorvaNex
Imports CloudVoteAPIClientLibrary
Imports Newtonsoft.Json
Imports TriviaGameAppControlLibrary
Imports SubscriptionModels

Partial Public Class MainWindow
    Inherits Window

    'EVENTS
#Region "Events"
    ''' <summary>
    ''' Signature for callbacks that report a new install status for the app at a given index.
    ''' </summary>
    Public Delegate Sub UpdateInstallStatusDelegate(ByVal TargetAppIndex As Integer, ByVal TargetInstallStatus As FeatureViewModel.InstallStatusEnumeration)

    Public Delegate Sub BackToAgendaEventEventHandler()
#End Region

    'ENUMERATIONS
#Region "Enumerations"
    Public Enum DeploymentTypeEnumeration
        Full = 0
        Demo = 1
        Test = 2
        Production = 3
    End Enum
#End Region

    'FUNCTIONS
#Region "Functions"
    ''' <summary>
    ''' Returns True only when a credential comes back and the awaited post-verification work
    ''' finishes without throwing. A null credential or any exception gives False, and exceptions go
    ''' to HandleException instead of reaching the caller.
    ''' </summary>
    Private Async Function AuthenticateThrough2FACode() As Task(Of Boolean)
        ' These locals are filled inside Dispatcher.Invoke lambdas. Invoke runs each lambda
        ' synchronously on the UI thread, so the control values are already set when each call
        ' returns.
        Dim AuthVerificationCode As Object
        Dim LoginAccessKey As Object
        Dim CloudCredential As Object
        Dim Result As Boolean = True

        Try
            ' Any operation other than the two login variants falls back to the general
            ' AuthVerificationCode text box.
            Select Case AuthenticationOperation
                Case DorravoCloudVoteEnums.TwoFactorAuthOpertion.LoginWith2FA
                    Dispatcher.Invoke(Sub() AuthVerificationCode = TwoFactorAuthVerificationCode.Text)
                Case DorravoCloudVoteEnums.TwoFactorAuthOpertion.LoginWithRecoveryCode
                    Dispatcher.Invoke(Sub() AuthVerificationCode = TwoFactorAuthRecoveryCode.Text)
                Case Else
                    Dispatcher.Invoke(Sub() AuthVerificationCode = Me.AuthVerificationCode.Text)
            End Select

            Dispatcher.Invoke(Sub() LoginAccessKey = LoginAccessKeyTextBox.Text)
            ' Verify2FACode runs inside the UI-thread lambda and reads LoginAccessKeyTextBox.Text
            ' directly. The operation is sent as its enum member name.
            Dispatcher.Invoke(Sub() CloudCredential = Me.Verify2FACode(CType(AuthVerificationCode, String), LoginAccessKeyTextBox.Text, AuthenticationOperation.ToString))

            If CloudCredential IsNot Nothing Then
                ' CType throws if the returned object is not a
                ' CloudVoteAPIClientLibrary.CredentialModel. That exception is caught below and
                ' the function returns False.
                CommonComponents.MyCloudCredential = CommonComponents.MySubscriptionCloudServiceProxy.ToModelCredential(CType(CloudCredential, CloudVoteAPIClientLibrary.CredentialModel))

                ' The shared credential is already stored before this await. If the
                ' post-verification work throws, it stays set while the function returns False.
                Await PostUserVerifiedWork(CommonComponents.MyCloudCredential)
            Else
                Result = False
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(AuthenticateThrough2FACode))
            Result = False
        End Try

        Return Result
    End Function
#End Region

End Class

    'CLASS DECLARATIONS
#Region "Support Classes"
    ''' <summary>
    ''' Pairs an export file type with a display name. Name is kept in step with ID only through the
    ''' ID setter.
    ''' </summary>
    Public Class ExportFileType
        Private _ID As Integer
        Private _Name As String
        Public Property ID As IExportManager.ExportFileTypeEnumeration
            Get
                Return CType(Me._ID, IExportManager.ExportFileTypeEnumeration)
            End Get
            Set(ByVal value As IExportManager.ExportFileTypeEnumeration)
                ' A value outside the four handled cases leaves Name unchanged, which is Nothing
                ' on a fresh instance. The enum widens to Integer here, so Option Strict accepts
                ' the assignment.
                Me._ID = value
                Select Case value
                    Case IExportManager.ExportFileTypeEnumeration.XLSX
                        Me._Name = "XLSX"
                    Case IExportManager.ExportFileTypeEnumeration.DOCX
                        Me._Name = "DOCX"
                    Case IExportManager.ExportFileTypeEnumeration.CSV
                        Me._Name = "CSV"
                    Case IExportManager.ExportFileTypeEnumeration.HTML
                        Me._Name = "HTML"
                End Select
            End Set
        End Property
        Public ReadOnly Property Name As String
            Get
                Return Me._Name
            End Get
        End Property
        Public Sub New(ByVal NewID As IExportManager.ExportFileTypeEnumeration)
            Me.ID = NewID
        End Sub
    End Class
    ''' <summary>
    ''' Same pattern as ExportFileType, for horizontal or vertical page layout.
    ''' </summary>
    Public Class ExportFileOrientation
        Private _ID As Integer
        Private _Name As String
        Public Property ID As IExportManager.ExportFileOrientationEnumeration
            Get
                Return CType(Me._ID, IExportManager.ExportFileOrientationEnumeration)
            End Get
            Set(ByVal value As IExportManager.ExportFileOrientationEnumeration)
                Me._ID = value
                ' Only Horizontal and Vertical set a name. Any other value keeps the previous
                ' Name.
                Select Case value
                    Case IExportManager.ExportFileOrientationEnumeration.Horizontal
                        Me._Name = "Horizontal"
                    Case IExportManager.ExportFileOrientationEnumeration.Vertical
                        Me._Name = "Vertical"
                End Select
            End Set
        End Property
        Public ReadOnly Property Name As String
            Get
                Return Me._Name
            End Get
        End Property
        Public Sub New(ByVal NewID As IExportManager.ExportFileOrientationEnumeration)
            Me.ID = NewID
        End Sub
    End Class
    ''' <summary>
    ''' Identifies a question by its poll and slide ordinals, both 0 until set. QuestionText starts
    ''' as an empty string rather than Nothing.
    ''' </summary>
    Public Class ExportQuestion
        Private _PollOrdinal As Integer
        Private _SlideOrdinal As Integer
        Private _QuestionText As String = String.Empty
        Public Property PollOrdinal() As Integer
            Get
                Return Me._PollOrdinal
            End Get
            Set(ByVal value As Integer)
                Me._PollOrdinal = value
            End Set
        End Property
        Public Property SlideOrdinal() As Integer
            Get
                Return Me._SlideOrdinal
            End Get
            Set(ByVal value As Integer)
                Me._SlideOrdinal = value
            End Set
        End Property
        Public Property QuestionText As String
            Get
                Return Me._QuestionText
            End Get
            Set(ByVal value As String)
                Me._QuestionText = value
            End Set
        End Property
    End Class
#End Region
