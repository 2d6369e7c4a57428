' Holds one slide's audience-response settings (ordinals, question, background image name, path
' and aspect ratio) as a serializable object. Each setter stores the value and then calls
' OnPropertyChanged with its property name, so listeners such as data bindings see every change.
' ToString joins ordinal and question text for display.
Imports System.ComponentModel

''' <summary>
''' This class represents a Slide in PowerPoint presentation, 
''' for which we'd like to enable audience response feature.
''' </summary>
<Serializable>
Public Class Slide
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Keeps handler subscribers out of the serialized data, so only the slide's own values are
    ''' written.
    ''' </summary>
    <NonSerialized>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        ' Fires even when the new value equals the old one, because the setters do not compare
        ' values.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Dim _SlideOrdinal As Integer = 0
	Public Property SlideOrdinal() As Integer
		Get
			Return _SlideOrdinal
		End Get
		Set(ByVal value As Integer)
			_SlideOrdinal = Value
			OnPropertyChanged("SlideOrdinal")
		End Set
	End Property

    Dim _PollOrdinal As Integer = 0
	Public Property PollOrdinal() As Integer
		Get
			Return _PollOrdinal
		End Get
		Set(ByVal value As Integer)
			_PollOrdinal = Value
			OnPropertyChanged("PollOrdinal")
		End Set
	End Property

    ''' <summary>
    ''' Starts with a new Question because ToString reads QuestionText and expects Question to be
    ''' non-null.
    ''' </summary>
    Dim _Question As Question = New Question
	Public Property Question() As Question
		Get
			Return _Question
		End Get
		Set(ByVal value As Question)
			_Question = Value
			OnPropertyChanged("Question")
		End Set
	End Property

    Dim _BackgroundImageFileName As String
	Public Property BackgroundImageFileName() As String
		Get
			Return _BackgroundImageFileName
		End Get
		Set(ByVal value As String)
			_BackgroundImageFileName = Value
			OnPropertyChanged("BackgroundImageFileName")
		End Set
	End Property

    Dim _BackgroundImageFileFullPath As String = String.Empty
	Public Property BackgroundImageFileFullPath() As String
		Get
			Return _BackgroundImageFileFullPath
		End Get
		Set(ByVal value As String)
			_BackgroundImageFileFullPath = Value
			OnPropertyChanged("BackgroundImageFileFullPath")
		End Set
	End Property

    ''' <summary>
    ''' VB's / is floating-point division, so the default is about 1.778 width per unit of height.
    ''' </summary>
    Dim _BackgroundImageWidthToHeightFactor As Double = 16 / 9
	Public Property BackgroundImageWidthToHeightFactor() As Double
		Get
			Return _BackgroundImageWidthToHeightFactor
		End Get
		Set(ByVal value As Double)
			_BackgroundImageWidthToHeightFactor = Value
			OnPropertyChanged("BackgroundImageWidthToHeightFactor")
		End Set
	End Property

    Public Overrides Function ToString() As String
        ' For example, ordinal 3 with question text "Favorite color?" gives "3. Favorite color?".
        Return Me.SlideOrdinal & ". " & Me.Question.QuestionText
    End Function
End Class
