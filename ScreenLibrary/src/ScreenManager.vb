Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Tracks at most two monitors, the primary and the second entry of AllScreens; further
''' monitors are ignored. Screens holds the same objects as PrimaryScreen and SecondaryScreen,
''' so changes to their bounds show through the list.
''' </summary>
Public Class ScreenManager
    Implements INotifyPropertyChanged

    ' *********************************************************************************
    ' *** Implement INotifyPropertyChanged (we need to use its ProperyChanged Event ***
    ' *********************************************************************************
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ' INotifyPropertyChanged implentation; INPC 'event proc name',... this is how 
    ' other objects can be notified of property modifications
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' BindingList raises ListChanged on Clear and Add, so views bound to the list follow each
    ''' detection.
    ''' </summary>
    Private _Screens As New BindingList(Of Screen)
    ''' <summary>
    ''' Gets or sets the screens.
    ''' </summary>
    ''' <value>
    ''' The screens which consists of this manager.
    ''' </value>
    Public Property Screens() As BindingList(Of Screen)
        Get
            Return _Screens
        End Get
        Set(ByVal value As BindingList(Of Screen))
            _Screens = value
            Call OnPropertyChanged("Screens")
        End Set
    End Property

    ''' <summary>
    ''' A separate instance from the list entries. Its WindowsScreen stays Nothing and its size
    ''' stays 0 until ResetCurrentScreen runs, so that must happen before CaptureCurrentScreen.
    ''' </summary>
    Private _CurrentScreen As New Screen
    ''' <summary>
    ''' Gets or sets the current screen.  The current screen is the screen where the target application has been set to.
    ''' </summary>
    ''' <value>
    ''' The current screen.
    ''' </value>
    Public Property CurrentScreen() As Screen
        Get
            Return _CurrentScreen
        End Get
        Set(ByVal value As Screen)
            _CurrentScreen = value
            Call OnPropertyChanged("CurrentScreen")
        End Set
    End Property

    Private _PrimaryScreen As New Screen
    ''' <summary>
    ''' Gets or sets the primary screen.
    ''' </summary>
    ''' <value>
    ''' The primary screen.
    ''' </value>
    Public Property PrimaryScreen() As Screen
        Get
            Return _PrimaryScreen
        End Get
        Set(ByVal value As Screen)
            _PrimaryScreen = value
            Call OnPropertyChanged("PrimaryScreen")
        End Set
    End Property

    ''' <summary>
    ''' While no second monitor has been detected its bounds are all zero, and these zeros still
    ''' take part in the combined bounds.
    ''' </summary>
    Private _SecondaryScreen As New Screen
    ''' <summary>
    ''' Gets or sets the windows secondary screen.
    ''' </summary>
    ''' <value>
    ''' The windows secondary screen.
    ''' </value>
    Public Property SecondaryScreen() As Screen
        Get
            Return _SecondaryScreen
        End Get
        Set(ByVal value As Screen)
            _SecondaryScreen = value
            Call OnPropertyChanged("SecondaryScreen")
        End Set
    End Property

    Private _IsSecondaryScreen As Boolean = False
    ''' <summary>
    ''' Gets or sets a value indicating whether this <see cref="ScreenManager"/> is screen with a secondary screen.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance is secondary screen; otherwise, <c>false</c>.
    ''' </value>
    Public Property IsSecondaryScreen() As Boolean
        Get
            Return _IsSecondaryScreen
        End Get
        Set(ByVal value As Boolean)
            _IsSecondaryScreen = value
            Call OnPropertyChanged("IsSecondaryScreen")
        End Set
    End Property

    Private _CombinedScreenWidth As Double
    ''' <summary>
    ''' Gets or sets the width of the combined screen.
    ''' </summary>
    ''' <value>
    ''' The width of the combined screen.
    ''' </value>
    Public Property CombinedScreenWidth() As Double
        Get
            Return _CombinedScreenWidth
        End Get
        Set(ByVal value As Double)
            _CombinedScreenWidth = value
            Call OnPropertyChanged("CombinedScreenWidth")
        End Set
    End Property

    Private _CombinedScreenHeight As Double
    Public Property CombinedScreenHeight() As Double
        Get
            Return _CombinedScreenHeight
        End Get
        Set(ByVal value As Double)
            _CombinedScreenHeight = value
            Call OnPropertyChanged("CombinedScreenHeight")
        End Set
    End Property

    Private _CombinedScreenTop As Double
    ''' <summary>
    ''' Gets or sets the combined screen top.
    ''' </summary>
    ''' <value>
    ''' The combined screen top.
    ''' </value>
    Public Property CombinedScreenTop() As Double
        Get
            Return _CombinedScreenTop
        End Get
        Set(ByVal value As Double)
            _CombinedScreenTop = value
            Call OnPropertyChanged("CombinedScreenTop")
        End Set
    End Property

    Private _CombinedScreenLeft As Double
    ''' <summary>
    ''' Gets or sets the combined screen left.
    ''' </summary>
    ''' <value>
    ''' The combined screen left.
    ''' </value>
    Public Property CombinedScreenLeft() As Double
        Get
            Return _CombinedScreenLeft
        End Get
        Set(ByVal value As Double)
            _CombinedScreenLeft = value
            Call OnPropertyChanged("CombinedScreenLeft")
        End Set
    End Property

    Public Sub New()
        ' *** Detect and set screens. ***
        DetectScreens()
    End Sub


    ''' <summary>
    ''' Detects the number of screens the system is configured to run on.
    ''' Do a screen scan operating systems resulting from laptop duty, docking station changes, or desktop changes.
    ''' The screen manager's real property is Screens.
    ''' </summary>
    Public Sub DetectScreens()
        '' *** Get or initialize our primary screen. ***
        Screens.Clear()
        ' Cleared on each pass so the flag drops back when a second monitor is no longer
        ' present.
        IsSecondaryScreen = False

        '' *** Get primary screen. ***
        PrimaryScreen.WindowsScreen = System.Windows.Forms.Screen.PrimaryScreen
        ' PrimaryScreen and SecondaryScreen are reused rather than replaced, so bindings to
        ' them stay attached across detections.
        Screens.Add(PrimaryScreen)

        '' *** Get secondary screen. ***
        If System.Windows.Forms.Screen.AllScreens.Count > 1 Then
            For Each WinScreen As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
                If Not WinScreen.Primary Then
                    SecondaryScreen.WindowsScreen = WinScreen
                    Exit For
                End If
            Next
            Screens.Add(SecondaryScreen)
            IsSecondaryScreen = True
        End If

        '' *** Update our shared bounds (the entire viewing area combining all screens). ***
        Call UpdateCombinedScreenBounds()
    End Sub

    ''' <summary>
    ''' Picks the monitor holding the largest part of the rectangle, or the nearest one if none
    ''' overlaps, then recalculates the combined bounds. Errors come back as a plain Exception
    ''' carrying the joined messages.
    ''' </summary>
    Public Sub ResetCurrentScreen(TargetWindowBoundingRectangle As System.Drawing.Rectangle)
        Try
            CurrentScreen.WindowsScreen = System.Windows.Forms.Screen.FromRectangle(TargetWindowBoundingRectangle)

            '' *** Get combined total screen view (if there is ever a screen above another screen, or to the left or down to a lower screen,
            '' *** we need to know about the screen boundaries without having offsets....
            Call UpdateCombinedScreenBounds()
        Catch ex As Exception
            HandleException(ex, "ResetCurrentScreen()")
        End Try
    End Sub

    ''' <summary>
    ''' Captures the current screen, filename is in the form of Jan_15_2014_144355.jpg".
    ''' </summary>
    ''' <param name="JPGFileName">Name of the JPG file.</param>
    ''' <param name="FullPathName">Full pathname of the folder for the JPG file.</param>
    ''' <returns>
    ''' String value representing the output screenshot.
    ''' </returns>
    Public Function CaptureCurrentScreen(ByVal JPGFileName As String, ByVal FullPathName As String) As String
        ' Created outside the Try, so a zero size from a current screen that was never set
        ' raises ArgumentException directly rather than through HandleException. The bounds
        ' come from integer rectangles, so CInt loses nothing.
        Dim bmpScreenCapture As New Bitmap(CInt(CurrentScreen.Width), CInt(CurrentScreen.Height))
        Dim gCapture As Graphics = Nothing
        Dim OutputJPGFilename As String = ""

        Try
            ' Missing parent folders are created as well.
            If Not My.Computer.FileSystem.DirectoryExists(FullPathName) Then
                My.Computer.FileSystem.CreateDirectory(FullPathName)
            End If
            gCapture = Graphics.FromImage(bmpScreenCapture)

            ' Source coordinates are on the virtual desktop and may be negative for monitors
            ' left of or above the primary; the copy lands at the bitmap's origin.
            gCapture.CopyFromScreen(CInt(CurrentScreen.Left), CInt(CurrentScreen.Top), 0, 0, bmpScreenCapture.Size)

            ' The file is always written as JPEG, whatever extension the name carries.
            OutputJPGFilename = FullPathName + "/" + JPGFileName

            ' Any earlier file of the same name is removed so the new capture takes its place.
            If My.Computer.FileSystem.FileExists(OutputJPGFilename) Then
                My.Computer.FileSystem.DeleteFile(OutputJPGFilename)
            End If

            bmpScreenCapture.Save(OutputJPGFilename, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
            HandleException(ex, "CaptureCurrentScreen()")
        Finally
            If gCapture IsNot Nothing Then
                gCapture.Dispose()
            End If
            bmpScreenCapture.Dispose()
        End Try
        ' Only reached on success, because HandleException always throws.
        Return OutputJPGFilename

    End Function

    ' ********************************************************************************************************************
    ' *** Handles an exception by reporting the error message and any inner exceptions leading up to the original error. 
    ' ***
    ' *** TargetException: The exception that caused the error.
    ' ***
    ' *** ContextMessage: The message that you want to appear first in the error stack statement. To include the context
    ' *** of where the error happened, consider using Reflection.MethodBase.GetCurrentMethod.Name for the text.
    ' ********************************************************************************************************************
    Private Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String)
        ' Always throws, like the one in Screen: the messages of the exception and up to four
        ' inner ones are joined into a new Exception without the original attached.
        Dim ErrorStack As String = ""

        ErrorStack = "Error: " + ContextMessage + vbCrLf + TargetException.Message
        If TargetException.InnerException IsNot Nothing Then
            ErrorStack = ErrorStack + vbCrLf + TargetException.InnerException.Message
            If TargetException.InnerException.InnerException IsNot Nothing Then
                ErrorStack = ErrorStack + vbCrLf + TargetException.InnerException.InnerException.Message
                If TargetException.InnerException.InnerException.InnerException IsNot Nothing Then
                    ErrorStack = ErrorStack + vbCrLf + TargetException.InnerException.InnerException.InnerException.Message
                    If TargetException.InnerException.InnerException.InnerException.InnerException IsNot Nothing Then
                        ErrorStack = ErrorStack + vbCrLf + TargetException.InnerException.InnerException.InnerException.InnerException.Message
                    End If
                End If
            End If
        End If
        Throw New Exception(ErrorStack)
    End Sub

    ''' <summary>
    ''' Updates the combined screen bounds regarding all screens we manage in this manager object (traditional 1 screen to numerous screens).
    ''' </summary>
    Private Sub UpdateCombinedScreenBounds()
        ' Treats the screens as side by side: left and top are the smaller values, width is
        ' the sum and height the larger one. Example: primary 1920x1080 at (0,0) and secondary
        ' 1280x1024 at (-1280,0) give left -1280, top 0, width 3200, height 1080. With one
        ' monitor the secondary is all zero, so the width is the primary's alone and left and
        ' top never exceed 0.
        Try
            '' *** Get combined total screen view (if there is ever a screen above another screen, or to the left or down to a lower screen,
            '' *** we need to know about the screen boundaries without having offsets....
            Dim Secondary As Screen = SecondaryScreen
            If Not IsSecondaryScreen Then
                Secondary = New Screen
            End If
            If PrimaryScreen.Left < Secondary.Left Then
                CombinedScreenLeft = PrimaryScreen.Left
            Else
                CombinedScreenLeft = Secondary.Left
            End If
            If PrimaryScreen.Top < Secondary.Top Then
                CombinedScreenTop = PrimaryScreen.Top
            Else
                CombinedScreenTop = Secondary.Top
            End If
            CombinedScreenWidth = PrimaryScreen.Width + Secondary.Width

            If PrimaryScreen.Height > Secondary.Height Then
                CombinedScreenHeight = PrimaryScreen.Height
            Else
                CombinedScreenHeight = Secondary.Height
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateCombinedScreenBounds()")
        End Try

    End Sub
End Class
