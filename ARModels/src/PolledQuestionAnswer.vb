' Groups the responses recorded for one answer ordinal, exposing both as bindable properties that
' raise PropertyChanged on every assignment, even when the value is unchanged.
Imports System.ComponentModel

Public Class PolledQuestionAnswer
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Call this function any time you finish changing the value
    ''' of a property.
    ''' </summary>
    ''' <param name="PropertyName">Model property to flag as changed.</param>
    ''' <remarks></remarks>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _AnswerOrdinal As Integer
    Public Property AnswerOrdinal() As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(ByVal value As Integer)
            _AnswerOrdinal = value
            OnPropertyChanged("AnswerOrdinal")
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty list, not Nothing; adding or removing items is reported by the
    ''' BindingList's own ListChanged event, while PropertyChanged fires only when the whole list is
    ''' replaced.
    ''' </summary>
    Private _Responses As New BindingList(Of Response)
    Public Property Responses() As BindingList(Of Response)
        Get
            Return _Responses
        End Get
        Set(ByVal value As BindingList(Of Response))
            _Responses = value
            OnPropertyChanged("Responses")
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Gives "Answer 3" for ordinal 3; VB's & operator converts the integer to text.
        Return "Answer " & _AnswerOrdinal
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
