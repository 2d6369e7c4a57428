''' <summary>
''' Gathers one question's merged results: master slide key and external ID, question text, slide
''' image location and image file path, plus a bindable list with one MergedAnswerResponseSummary
''' per answer option. Setters store their value and raise PropertyChanged under the property's
''' name. TotalResponseCount walks the answer list and adds each entry's ResponseCount.
''' </summary>
<Serializable()> _
Public Class MergedResponseSummary
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Both master slide identifiers start as String.Empty, while QuestionText, SlideImageURL and
    ''' QuestionImageFilePath start as Nothing until assigned.
    ''' </summary>
    Private _MasterSlideKey As String = String.Empty
    Property MasterSlideKey() As String
        Get
            Return _MasterSlideKey
        End Get
        Set(ByVal Value As String)
            _MasterSlideKey = Value
            OnPropertyChanged("MasterSlideKey")
        End Set
    End Property

    Private _MasterSlideExternalID As String = String.Empty
    Property MasterSlideExternalID() As String
        Get
            Return _MasterSlideExternalID
        End Get
        Set(ByVal Value As String)
            _MasterSlideExternalID = Value
            OnPropertyChanged("MasterSlideExternalID")
        End Set
    End Property

    Private _QuestionText As String
    Property QuestionText() As String
        Get
            Return _QuestionText
        End Get
        Set(ByVal Value As String)
            _QuestionText = Value
            OnPropertyChanged("QuestionText")
        End Set
    End Property

    Private _SlideImageURL As String
    Property SlideImageURL() As String
        Get
            Return _SlideImageURL
        End Get
        Set(ByVal Value As String)
            _SlideImageURL = Value
            OnPropertyChanged("SlideImageURL")
        End Set
    End Property
    Private _QuestionImageFilePath As String
    Property QuestionImageFilePath() As String
        Get
            Return _QuestionImageFilePath
        End Get
        Set(ByVal Value As String)
            _QuestionImageFilePath = Value
            OnPropertyChanged("QuestionImageFilePath")
        End Set
    End Property


    ''' <summary>
    ''' Created with the object so callers can add answers at once. Replacing the list notifies
    ''' through PropertyChanged; item changes surface only through the BindingList's ListChanged.
    ''' </summary>
    Private _MergedAnswerResponseSummaries As New System.ComponentModel.BindingList(Of MergedAnswerResponseSummary)
    Public Property MergedAnswerResponseSummaries() As System.ComponentModel.BindingList(Of MergedAnswerResponseSummary)
        Get
            Return _MergedAnswerResponseSummaries
        End Get
        Set(ByVal value As System.ComponentModel.BindingList(Of MergedAnswerResponseSummary))
            _MergedAnswerResponseSummaries = value
            OnPropertyChanged("MergedAnswerResponseSummaries")
        End Set
    End Property

    Sub New()
    End Sub

    ''' <summary>
    ''' Adds ResponseCount over every answer entry. For example, counts 4, 0 and 7 give 11, and an
    ''' empty list gives 0.
    ''' </summary>
    Function TotalResponseCount() As Integer
        Dim total As Integer = 0

        Try
            For Each ARS As MergedAnswerResponseSummary In _MergedAnswerResponseSummaries
                total += ARS.ResponseCount
            Next
        Catch ex As Exception
            ' If the list was set to Nothing, or the Integer sum overflows, the exception is
            ' handed to Common.HandleException and the total accumulated so far is returned.
            Common.HandleException("TotalResponseCount()", ex)
        End Try
        Return total
    End Function

End Class
