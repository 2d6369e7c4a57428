Imports System.ComponentModel

#Region "Structures and Classes"
''' <summary>
''' This class will house and describe answers to polls
''' </summary>
Public Class PolledAnswer
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        ' RaiseEvent does nothing when no handler is attached. The name passed in must match
        ' the property name exactly, or bound controls will not refresh.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _AnswerOrdinal As Integer
    ''' <summary>
    ''' The ordinal of the device answer. Example: 1 = Answer A, 2 = Answer B...
    ''' </summary>
    Public Property AnswerOrdinal As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(value As Integer)
            ' The event is raised on every set, even when the new value equals the old one.
            _AnswerOrdinal = value
            OnPropertyChanged("AnswerOrdinal")
        End Set
    End Property

    ''' <summary>
    ''' The list is created up front, so Responses is never Nothing unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Private _Responses As New BindingList(Of Response)
    ''' <summary>
    ''' The list of responses for this answer ordinal submitted during the poll
    ''' </summary>
    Public Property Responses As BindingList(Of Response)
        Get
            Return _Responses
        End Get
        Set(value As BindingList(Of Response))
            ' PropertyChanged fires only when the whole list is replaced. Items added to or
            ' removed from the list are reported through the BindingList's own ListChanged
            ' event instead.
            _Responses = value
            OnPropertyChanged("Responses")
        End Set
    End Property

    ''' <summary>
    ''' Returns the ordinal of the answer
    ''' </summary>
    Public Overrides Function ToString() As String
        ' This shows the raw number, not a letter. For example, ordinal 1 gives "Answer 1".
        Return "Answer " & _AnswerOrdinal
    End Function
End Class

''' <summary>
''' Unlike the other classes here, this one does not implement INotifyPropertyChanged, so a
''' bound screen will not see a value that changes after binding.
''' </summary>
Public Class BasePropertiesModel
    Public Property BaseType As DraneTo.EnumsSimple.BaseType
    ''' <summary>
    ''' The port address of the base (this is usually a value like COM 1 or RS-422 1 or something like that)
    ''' </summary>
    Public Property PortAddress As String
    Public Property TargetBaseID As Int64
    Public Property TargetBaseAddress As Int64
    Public Property TargetBaseSerialNumber As String
    Public Property PollingMode As Int64
    Public Property PollingGroups As String
    Public Property IsEnabled As Boolean
End Class

''' <summary>
''' Describes the header and result of a poll
''' </summary>
Public Class PollHeader
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _PollID As String
    ''' <summary>
    ''' String defining the PollID
    ''' </summary>
    Public Property PollID As String
        Get
            Return _PollID
        End Get
        Set(value As String)
            _PollID = value
            OnPropertyChanged("PollID")
        End Set
    End Property

    Private _IsPolling As Boolean = False
    ''' <summary>
    ''' Describes whether this poll is still actively polling or not
    ''' </summary>
    Public Property IsPolling As Boolean
        Get
            Return _IsPolling
        End Get
        Set(value As Boolean)
            _IsPolling = value
            OnPropertyChanged("IsPolling")
        End Set
    End Property

    ''' <summary>
    ''' A new DateTime is DateTime.MinValue, so a poll that has never been closed reports that
    ''' value here and in ToString.
    ''' </summary>
    Private _PollingClosedDateTime As New DateTime
    ''' <summary>
    ''' Provides the date/time that the poll was finished and closed or reset
    ''' </summary>
    Public Property PollingClosedDateTime As Date
        Get
            Return _PollingClosedDateTime
        End Get
        Set(value As Date)
            _PollingClosedDateTime = value
            OnPropertyChanged("PollingClosedDateTime")
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' The text is formatted with the current culture, so its layout depends on the
        ' machine's regional settings.
        Return _PollingClosedDateTime.ToString
    End Function
End Class

''' <summary>
''' Describes a poll response
''' </summary>
Public Class Response
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _KeypadSerialNumber As String
    ''' <summary>
    ''' The serial number of the keypad
    ''' </summary>
    Public Property KeypadSerialNumber As String
        Get
            Return _KeypadSerialNumber
        End Get
        Set(value As String)
            _KeypadSerialNumber = value
            OnPropertyChanged("KeypadSerialNumber")
        End Set
    End Property

    Private _SelectedAnswerOrdinal As Integer
    ''' <summary>
    ''' This is the number representing the ordinal of the answer so that we don't need to deal with lists of answers
    ''' </summary>
    Public Property SelectedAnswerOrdinal As Integer
        Get
            Return _SelectedAnswerOrdinal
        End Get
        Set(value As Integer)
            _SelectedAnswerOrdinal = value
            OnPropertyChanged("SelectedAnswerOrdinal")
        End Set
    End Property

    Private _KeypadID As Integer
    ''' <summary>
    ''' Provides the logical ID of the keypad
    ''' </summary>
    Public Property KeypadID As Integer
        Get
            Return _KeypadID
        End Get
        Set(value As Integer)
            _KeypadID = value
            OnPropertyChanged("KeypadID")
        End Set
    End Property

    Private _Timestamp As Integer
    ''' <summary>
    ''' Timestamp value of a response
    ''' </summary>
    Public Property Timestamp As Integer
        Get
            Return _Timestamp
        End Get
        Set(value As Integer)
            _Timestamp = value
            OnPropertyChanged("Timestamp")
        End Set
    End Property

    Private _BaseID As Integer
    ''' <summary>
    ''' The ID of the base that received this response
    ''' </summary>
    Public Property BaseID As Integer
        Get
            Return _BaseID
        End Get
        Set(value As Integer)
            _BaseID = value
            OnPropertyChanged("BaseID")
        End Set
    End Property

    ''' <summary>
    ''' ToString override
    ''' </summary>
    Public Overrides Function ToString() As String
        ' For example, ordinal 2, KeypadID 15 and serial "A1" give "2 (15: A1)". A serial of
        ' Nothing is joined as empty text, giving "2 (15: )".
        Return _SelectedAnswerOrdinal & " (" & _KeypadID & ": " & _KeypadSerialNumber & ")"
    End Function
End Class
#End Region
