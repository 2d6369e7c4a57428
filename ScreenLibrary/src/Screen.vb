Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' Wraps one Windows Forms screen and copies its bounds into Double properties that raise
''' PropertyChanged, so views can bind to them. The name matches the Windows Forms type, which
''' is why that type is always written out in full here.
''' </summary>
Public Class Screen
    Implements INotifyPropertyChanged

    ' *********************************************************************************
    ' *** Implement INotifyPropertyChanged (we need to use its ProperyChanged Event ***
    ' *********************************************************************************
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ' INotifyPropertyChanged implentation; INPC 'event proc name',... this is how 
    ' other objects can be notified of property modifications
    Sub OnPropertyChanged(ByVal PropertyName As String)
        ' The name passed in must match the property name exactly, or bound views will not
        ' pick up the change.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _WindowsScreen As System.Windows.Forms.Screen
    ''' <summary>
    ''' Gets or sets the windows screen.
    ''' </summary>
    ''' <value>
    ''' The windows screen.
    ''' </value>
    Public Property WindowsScreen() As System.Windows.Forms.Screen
        Get
            Return _WindowsScreen
        End Get
        Set(ByVal value As System.Windows.Forms.Screen)
            _WindowsScreen = value
            ' WindowsScreen is announced before the bounds are recalculated, so a listener on
            ' WindowsScreen still sees the old Top, Left, Width and Height.
            Call OnPropertyChanged("WindowsScreen")
            ' Setting Nothing still stores it and raises the event; the recalculation then
            ' fails and the setter throws.
            Call CalculateScreenPosition()
        End Set
    End Property

    Private _Width As Double
    ''' <summary>
    ''' Gets or sets the width.
    ''' </summary>
    ''' <value>
    ''' The width.
    ''' </value>
    Public Property Width() As Double
        Get
            Return _Width
        End Get
        Set(ByVal value As Double)
            _Width = value
            Call OnPropertyChanged("Width")
        End Set
    End Property

    Private _Height As Double
    ''' <summary>
    ''' Gets or sets the height.
    ''' </summary>
    ''' <value>
    ''' The height.
    ''' </value>
    Public Property Height() As Double
        Get
            Return _Height
        End Get
        Set(ByVal value As Double)
            _Height = value
            Call OnPropertyChanged("Height")
        End Set
    End Property

    Private _Top As Double
    ''' <summary>
    ''' Gets or sets the top.
    ''' </summary>
    ''' <value>
    ''' The top.
    ''' </value>
    Public Property Top() As Double
        Get
            Return _Top
        End Get
        Set(ByVal value As Double)
            _Top = value
            Call OnPropertyChanged("Top")
        End Set
    End Property

    Private _Left As Double
    ''' <summary>
    ''' Gets or sets the left.
    ''' </summary>
    ''' <value>
    ''' The left.
    ''' </value>
    Public Property Left() As Double
        Get
            Return _Left
        End Get
        Set(ByVal value As Double)
            _Left = value
            Call OnPropertyChanged("Left")
        End Set
    End Property

    ''' <summary>
    ''' Calculates the current Windows Screen's top left, width and height.
    ''' </summary>
    Public Sub CalculateScreenPosition()
        Try
            ' Each assignment raises its own event, so between those events the bounds are
            ' partly old and partly new.
            Top = WindowsScreen.Bounds.Top
            Left = WindowsScreen.Bounds.Left
            Width = WindowsScreen.Bounds.Width
            Height = WindowsScreen.Bounds.Height
        Catch ex As Exception
            HandleException(ex, "CalculateWidthAndHeight()")
        End Try
    End Sub

    ' ********************************************************************************************************************
    ' *** Handles an exception by reporting the error message and any inner exceptions leading up to the original error. 
    ' ***
    ' *** TargetException: The exception that caused the error.
    ' ***
    ' *** ContextMessage: The message that you want to appear first in the error stack statement. To include the context
    ' *** of where the error happened, consider using Reflection.MethodBase.GetCurrentMethod.Name for the text.
    ' ********************************************************************************************************************
    Private Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String)
        ' Always throws. It joins the messages of the exception and up to four inner
        ' exceptions into one new Exception; deeper messages and the original stack trace are
        ' not kept.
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

End Class
