''' <summary>
''' Holds one team's ordinal, name and two scores, and keeps a preformatted display string for each
''' score. Setting TeamSlideScore or TeamTotalScore formats the value with
''' NumberOfDecimalPlacesToDisplay as it stands at that moment, so that property must be assigned
''' before the scores. Changing it later leaves the display strings as they were. Every setter
''' raises PropertyChanged through OnPropertyChanged, and each score setter raises a second
''' notification when it assigns its display string.
''' </summary>
<Serializable()> Public Class TeamScoreSummary
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Property TeamOrdinal() As Integer
        Get
            Return _TeamOrdinal
        End Get
        Set(value As Integer)
            _TeamOrdinal = value
            OnPropertyChanged("TeamOrdinal")

        End Set
    End Property
    Private _TeamOrdinal As Integer

    Public Property TeamName() As String
        Get
            Return _TeamName
        End Get
        Set(value As String)
            _TeamName = value
            OnPropertyChanged("TeamName")
        End Set
    End Property
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until assigned, unlike the display strings, which
    ''' start as "0".
    ''' </summary>
    Private _TeamName As String

    Public Property TeamSlideScore() As Double
        Get
            Return _TeamSlideScore
        End Get
        Set(value As Double)
            _TeamSlideScore = value
            OnPropertyChanged("TeamSlideScore")

            'Format to display either as a whole number, or as a tenth 
            'or as a hundredth

            Select Case Me.NumberOfDecimalPlacesToDisplay
                ' 0, 1 and 2 give whole numbers, tenths or hundredths; any other value, such as 3
                ' or -1, falls back to whole numbers. With 2, a score of 7.456 displays as "7.46",
                ' and with 1 it displays as "7.5". ToString uses the current culture's decimal
                ' separator.
                Case 0
                    Me.TeamSlideScoreToDisplay = Me.TeamSlideScore.ToString("0")
                Case 1
                    Me.TeamSlideScoreToDisplay = Me.TeamSlideScore.ToString("0.0")
                Case 2
                    Me.TeamSlideScoreToDisplay = Me.TeamSlideScore.ToString("0.00")
                Case Else
                    Me.TeamSlideScoreToDisplay = Me.TeamSlideScore.ToString("0")
            End Select
        End Set
    End Property
    Private _TeamSlideScore As Double

    Public Property TeamTotalScore() As Double
        Get
            Return _TeamTotalScore
        End Get
        Set(value As Double)
            _TeamTotalScore = value
            OnPropertyChanged("TeamTotalScore")

            'Format to display either as a whole number, or as a tenth 
            'or as a hundredth

            Select Case Me.NumberOfDecimalPlacesToDisplay
                ' Same rule as TeamSlideScore: a total of 12.3 with 0 decimal places displays as
                ' "12", and with 2 it displays as "12.30".
                Case 0
                    Me.TeamTotalScoreToDisplay = Me.TeamTotalScore.ToString("0")
                Case 1
                    Me.TeamTotalScoreToDisplay = Me.TeamTotalScore.ToString("0.0")
                Case 2
                    Me.TeamTotalScoreToDisplay = Me.TeamTotalScore.ToString("0.00")
                Case Else
                    Me.TeamTotalScoreToDisplay = Me.TeamTotalScore.ToString("0")
            End Select
        End Set
    End Property
    Private _TeamTotalScore As Double

    Public Property NumberOfDecimalPlacesToDisplay() As Integer
        Get
            Return _NumberOfDecimalPlacesToDisplay
        End Get
        Set(value As Integer)
            ' The display strings are not reformatted here, so the scores must be assigned again
            ' for a new setting to show.
            _NumberOfDecimalPlacesToDisplay = value
            OnPropertyChanged("NumberOfDecimalPlacesToDisplay")
        End Set
    End Property
    Private _NumberOfDecimalPlacesToDisplay As Integer = 0

    Public Property TeamSlideScoreToDisplay() As String
        Get
            Return _TeamSlideScoreToDisplay
        End Get
        Set(value As String)
            _TeamSlideScoreToDisplay = value
            OnPropertyChanged("TeamSlideScoreToDisplay")
        End Set
    End Property
    ''' <summary>
    ''' The initial "0" matches what the whole-number format gives for the default score of 0.
    ''' </summary>
    Private _TeamSlideScoreToDisplay As String = "0"

    Public Property TeamTotalScoreToDisplay() As String
        Get
            Return _TeamTotalScoreToDisplay
        End Get
        Set(value As String)
            _TeamTotalScoreToDisplay = value
            OnPropertyChanged("TeamTotalScoreToDisplay")
        End Set
    End Property
    Private _TeamTotalScoreToDisplay As String = "0"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        ' The name passed must match a property name exactly, or bound listeners will not refresh
        ' that property.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

End Class
