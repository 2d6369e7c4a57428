Imports System.ComponentModel

''' <summary>
''' Private fields, including the derived label, travel with binary serialization; fields marked
''' NonSerialized come back as zero.
''' </summary>
<Serializable> Public Class Answer
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Kept out of serialization so bound views subscribed to the event are not serialized with the
    ''' answer.
    ''' </summary>
    <NonSerialized()> Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        ' With no subscribers RaiseEvent does nothing, so this is harmless before any view binds.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Public Enum OrdinalLabelTypeEnumeration
        Alpha
        Numeric
        Digits = Numeric
    End Enum
    ''' <summary>
    ''' Order that answer appears relative to other answers
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _AnswerOrdinal As Integer
    ''' <summary>
    ''' The label is derived only here, from the OrdinalLabelType in effect at assignment; changing
    ''' OrdinalLabelType later does not recompute AnswerLabel.
    ''' </summary>
    Public Property AnswerOrdinal As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(value As Integer)
            _AnswerOrdinal = value
            OnPropertyChanged("AnswerOrdinal")
            ' set answer label based on ordinal value
            If OrdinalLabelType = OrdinalLabelTypeEnumeration.Numeric Then
                ' For example, ordinal 3 gives "3.".
                Me._AnswerLabel = Me._AnswerOrdinal & "."
            Else
                ' Only ordinals 1 to 10 map to letters; any other value leaves the previous label,
                ' or Nothing, in place, yet AnswerLabel change is still raised.
                Select Case Me._AnswerOrdinal
                    Case 1
                        Me._AnswerLabel = "A."
                    Case 2
                        Me._AnswerLabel = "B."
                    Case 3
                        Me._AnswerLabel = "C."
                    Case 4
                        Me._AnswerLabel = "D."
                    Case 5
                        Me._AnswerLabel = "E."
                    Case 6
                        Me._AnswerLabel = "F."
                    Case 7
                        Me._AnswerLabel = "G."
                    Case 8
                        Me._AnswerLabel = "H."
                    Case 9
                        Me._AnswerLabel = "I."
                    Case 10
                        Me._AnswerLabel = "J."
                End Select
            End If
            ' AnswerLabel has no setter, so views learn of label changes only through this
            ' notification.
            OnPropertyChanged("AnswerLabel")
        End Set
    End Property
    ''' <summary>
    ''' Kind of label (alpha or numeric) derived from the answer ordinal
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _OrdinalLabelType As OrdinalLabelTypeEnumeration = OrdinalLabelTypeEnumeration.Alpha
    Public Property OrdinalLabelType() As OrdinalLabelTypeEnumeration
        Get
            Return Me._OrdinalLabelType
        End Get
        Set(ByVal value As OrdinalLabelTypeEnumeration)
            Me._OrdinalLabelType = value
            OnPropertyChanged("OrdinalLabelType")
        End Set
    End Property
    ''' <summary>
    ''' Label AnswerOrdinal used to select answers during response collection (alpha, numeric, letter, etc.)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _AnswerLabel As String
    Public ReadOnly Property AnswerLabel() As String
        Get
            Return Me._AnswerLabel
        End Get
    End Property
    ''' <summary>
    ''' Text of question's answers
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _AnswerText As String = String.Empty
    Public Property AnswerText() As String
        Get
            Return Me._AnswerText
        End Get
        Set(ByVal value As String)
            Me._AnswerText = value
            OnPropertyChanged("AnswerText")
        End Set
    End Property

    ''' <summary>
    ''' numeric weight of answer used to correlate to other weights (e.g., 3 might be considered 3x more important than an answer
    '''  given a weight of 1)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _AnswerWeight As Integer = 1
    Public Property AnswerWeight() As Integer
        Get
            Return Me._AnswerWeight
        End Get
        Set(ByVal value As Integer)
            Me._AnswerWeight = value
            OnPropertyChanged("AnswerWeight")
        End Set
    End Property

    ''' <summary>
    ''' Add points when the select answer is given to the question the answer is associated with
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _AnswerPoints As Integer = 0
    Public Property AnswerPoints() As Integer
        Get
            Return Me._AnswerPoints
        End Get
        Set(ByVal value As Integer)
            Me._AnswerPoints = value
            OnPropertyChanged("AnswerPoints")
        End Set
    End Property

    ''' <summary>
    ''' Flag is set if AnswerOrdinal is the correct answer to the question
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _AnswerIsCorrect As Boolean = False
    Public Property AnswerIsCorrect() As Boolean
        Get
            Return Me._AnswerIsCorrect
        End Get
        Set(ByVal value As Boolean)
            Me._AnswerIsCorrect = value
            OnPropertyChanged("AnswerIsCorrect")
        End Set
    End Property
    Private _AnswerGroupID As Integer
    Public Property AnswerGroupID As Integer
        Get
            Return _AnswerGroupID
        End Get
        Set(value As Integer)
            _AnswerGroupID = value
            OnPropertyChanged("AnswerGroupID")
        End Set
    End Property
    ''' <summary>
    ''' Response statistics are recalculated values and are not persisted.
    ''' </summary>
    <NonSerialized()> Private _LastCalculatedResponseCount As Integer
    Public Property LastCalculatedResponseCount As Integer
        Get
            Return _LastCalculatedResponseCount
        End Get
        Set(value As Integer)
            _LastCalculatedResponseCount = value
            OnPropertyChanged("LastCalculatedResponseCount")
        End Set
    End Property
    <NonSerialized()> Private _LastCalculatedPercentResponseCount As Double
    Public Property LastCalculatedPercentResponseCount As Double
        Get
            Return _LastCalculatedPercentResponseCount
        End Get
        Set(value As Double)
            _LastCalculatedPercentResponseCount = value
            OnPropertyChanged("LastCalculatedPercentResponseCount")
        End Set
    End Property


    ''' <summary>
    ''' Order of the source list is kept; an empty list gives an empty list and Nothing throws.
    ''' </summary>
    Public Shared Function ConvertARAnswers(arAnswers As BindingList(Of ARModels.Answer)) As BindingList(Of Answer)
        Dim answers As New BindingList(Of Answer)
        For Each a As ARModels.Answer In arAnswers
            answers.Add(ConvertARAnswer(a))
        Next
        Return answers
    End Function

    ''' <summary>
    ''' AnswerWeight and AnswerGroupID are not copied and keep their defaults of 1 and 0.
    ''' </summary>
    Public Shared Function ConvertARAnswer(arAnswer As ARModels.Answer) As Answer
        ' The label type goes first: AnswerOrdinal derives the label from it.
        Dim answer As New Answer With {.OrdinalLabelType = arAnswer.OrdinalLabelType,
            .AnswerIsCorrect = arAnswer.AnswerIsCorrect,
            .AnswerOrdinal = arAnswer.AnswerOrdinal,
            .AnswerPoints = arAnswer.AnswerPoints,
            .AnswerText = arAnswer.AnswerText,
            .LastCalculatedPercentResponseCount = arAnswer.LastCalculatedPercentResponseCount,
            .LastCalculatedResponseCount = arAnswer.LastCalculatedResponseCount}
        Return answer

    End Function

    Public Overrides Function ToString() As String
        ' For example, label "B." and text "Paris" give "B. Paris"; a missing label yields a
        ' leading space.
        Return Me.AnswerLabel & " " & Me.AnswerText

    End Function

End Class
