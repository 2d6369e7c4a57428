' Holds one group's vote summary for binding: vote counts, result labels, a brush, a pass flag and
' status text. Each setter stores its value and raises PropertyChanged. No member is computed from
' another, so the caller must set totals, pass state and status text in step with the counts.
Imports System.ComponentModel
Imports System.Windows.Media
Public Class GroupVoteSummary : Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The setters call this with no argument, so CallerMemberName supplies the name of the
    ''' property being set.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _GroupName As String
    Public Property GroupName As String
        Get
            Return _GroupName
        End Get
        Set(value As String)
            _GroupName = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _GroupColor As SolidColorBrush
    Public Property GroupColor As SolidColorBrush
        Get
            Return _GroupColor
        End Get
        Set(value As SolidColorBrush)
            _GroupColor = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Counts are Decimal, so values that are not whole numbers, such as 2.5, are kept exactly as
    ''' given.
    ''' </summary>
    Private _YesVoteCount As Decimal
    Public Property YesVoteCount As Decimal
        Get
            Return _YesVoteCount
        End Get
        Set(value As Decimal)
            _YesVoteCount = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _NoVoteCount As Decimal
    Public Property NoVoteCount As Decimal
        Get
            Return _NoVoteCount
        End Get
        Set(value As Decimal)
            _NoVoteCount = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The labels start as "Yes" and "No", and StatusText starts as "Pending", until a caller
    ''' replaces them.
    ''' </summary>
    Private _YesResultsText As String = "Yes"
    Public Property YesResultsText As String
        Get
            Return _YesResultsText
        End Get
        Set(value As String)
            _YesResultsText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _NoResultsText As String = "No"
    Public Property NoResultsText As String
        Get
            Return _NoResultsText
        End Get
        Set(value As String)
            _NoResultsText = value
            NotifyPropertyChanged()
        End Set
    End Property


    Private _PresentCount As Decimal
    Public Property PresentCount As Decimal
        Get
            Return _PresentCount
        End Get
        Set(value As Decimal)
            _PresentCount = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _AbsentCount As Decimal
    Public Property AbsentCount As Decimal
        Get
            Return _AbsentCount
        End Get
        Set(value As Decimal)
            _AbsentCount = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _TotalVoteCount As Decimal
    Public Property TotalVoteCount As Decimal
        Get
            Return _TotalVoteCount
        End Get
        Set(value As Decimal)
            ' Stored as given rather than summed from the other counts, so it can differ from them
            ' unless they are set together.
            _TotalVoteCount = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsPassed As Boolean = False
    Public Property IsPassed As Boolean
        Get
            Return _IsPassed
        End Get
        Set(value As Boolean)
            _IsPassed = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _IsPercent As Boolean
    Public Property IsPercent As Boolean
        Get
            Return _IsPercent
        End Get
        Set(value As Boolean)
            ' A flag only; setting it does not change how any count in this class is stored.
            _IsPercent = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _StatusText As String = "Pending"
    Public Property StatusText As String
        Get
            Return _StatusText
        End Get
        Set(value As String)
            _StatusText = value
            NotifyPropertyChanged()
        End Set
    End Property


End Class
