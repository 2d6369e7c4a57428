Imports System.ComponentModel

''' <summary>
''' Holds the raw text from one shape on a slide, with a tag for the kind of shape it came from.
''' </summary>
Public Class PowerPointSlideText
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructor"
#End Region

#Region "Data class to capture the raw text contained in a shape on a PowerPoint slide"
    Public Enum TextTypeEnumeration
        Unknown
        Title
        ContentPlaceholder
    End Enum
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Starts as Unknown, so a shape that never gets a type set reads as Unknown rather than Title.
    ''' </summary>
    Private _TextType As TextTypeEnumeration = TextTypeEnumeration.Unknown
    Public Property TextType() As TextTypeEnumeration
        Get
            Return _TextType
        End Get
        Set(ByVal value As TextTypeEnumeration)
            _TextType = value
            OnPropertyChanged("TextType")
        End Set
    End Property

    Private _DisplayText As String
    Public Property DisplayText() As String
        Get
            Return _DisplayText
        End Get
        Set(ByVal value As String)
            _DisplayText = value
            OnPropertyChanged("DisplayText")
        End Set
    End Property

    Private _Adorners As String
    Public Property Adorners() As String
        Get
            Return _Adorners
        End Get
        Set(ByVal value As String)
            _Adorners = value
            OnPropertyChanged("Adorners")
        End Set
    End Property

#End Region

End Class

''' <summary>
''' This object contains the properties necessary for the import process to move the question information contained
''' in the PowerPoint slide to the database.  This includes properties that contain values on inital load and also
''' properties that will be calculated after the session slides are loaded and the question slides mapped by category.
''' </summary>
Public Class ImportedQuestionGroup
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Enum for ImportedQuestionGroupTypeEnumeration"
    Public Enum ImportedQuestionGroupTypeEnumeration
        GenericQuestionGroup
        TriviaQuestionGroup
        DefaultBackgroundGroup
        TeamFilterQuestionGroup
        TitleSlideGroup
    End Enum
#End Region

#Region "Public Properties"
    Private _Ordinal As Integer = 0
    Public Property Ordinal() As Integer
        Get
            Return _Ordinal
        End Get
        Set(ByVal value As Integer)
            _Ordinal = value
            OnPropertyChanged("Ordinal")
        End Set
    End Property

    Private _Descriptor As String
    Public Property Descriptor() As String
        Get
            Return _Descriptor
        End Get
        Set(ByVal value As String)
            _Descriptor = value
            OnPropertyChanged("Descriptor")
        End Set
    End Property

    ''' <summary>
    ''' With no initializer this starts as GenericQuestionGroup, the first enum member, until the
    ''' slide load sets it.
    ''' </summary>
    Private _ImportedQuestionGroupType As ImportedQuestionGroupTypeEnumeration
    ''' <summary>
    ''' Defines the type of question included on this slide.  Loaded during initial load of the slides in the session
    ''' presentation file.
    ''' </summary>
    Public Property ImportedQuestionGroupType As ImportedQuestionGroupTypeEnumeration
        Get
            Return _ImportedQuestionGroupType
        End Get
        Set(value As ImportedQuestionGroupTypeEnumeration)
            _ImportedQuestionGroupType = value
            Call OnPropertyChanged("ImportedQuestionGroupType")
        End Set
    End Property

    ''' <summary>
    ''' Created with the group so a new group has an empty, non-null list. Adding or removing items
    ''' raises the list's own change events. Assigning a whole new list raises ImportedQuestions so
    ''' bound views pick up the new instance.
    ''' </summary>
    Private _ImportedQuestions As New BindingList(Of ImportedQuestion)
    Public Property ImportedQuestions() As BindingList(Of ImportedQuestion)
        Get
            Return _ImportedQuestions
        End Get
        Set(ByVal value As BindingList(Of ImportedQuestion))
            _ImportedQuestions = value
            OnPropertyChanged("ImportedQuestions")
        End Set
    End Property

#End Region

End Class

''' <summary>
''' This object contains the properties necessary for the import process to move the question information contained
''' in the PowerPoint slide to the database.  This includes properties that contain values on inital load and also
''' properties that will be calculated after the session slides are loaded and the question slides mapped by category.
''' </summary>
Public Class ImportedQuestion
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Created with the question so a new question has an empty, non-null list. Replacing the list
    ''' raises ImportedAnswers; edits inside the list are reported by the BindingList itself.
    ''' </summary>
    Private _ImportedAnswers As New BindingList(Of ImportedAnswer)
    Public Property ImportedAnswers() As BindingList(Of ImportedAnswer)
        Get
            Return _ImportedAnswers
        End Get
        Set(ByVal value As BindingList(Of ImportedAnswer))
            _ImportedAnswers = value
            OnPropertyChanged("ImportedAnswers")
        End Set
    End Property

    Private _QuestionText As String
    Public Property QuestionText() As String
        Get
            Return _QuestionText
        End Get
        Set(ByVal value As String)
            _QuestionText = value
            OnPropertyChanged("QuestionText")
        End Set
    End Property

    Private _BackgroundImageFileFullPathName As String
    Public Property BackgroundImageFileFullPathName() As String
        Get
            Return _BackgroundImageFileFullPathName
        End Get
        Set(ByVal value As String)
            _BackgroundImageFileFullPathName = value
            OnPropertyChanged("BackgroundImageFileFullPathName")
        End Set
    End Property

    Private _Title As String
    ''' <summary>
    ''' Slide title loaded into the object when the object is initially created from the PowerPoint presentation file
    ''' </summary>
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
            OnPropertyChanged("Title")
        End Set
    End Property

    Private _ID As Integer = 0
    ''' <summary>
    ''' Question ID provided to the question by the calling program so that it can be matched to items in a database or other source.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
            OnPropertyChanged("ID")
        End Set
    End Property

    ''' <summary>
    ''' The defaults of 1024 by 768 give factors of 1.333 and 0.75 until real slide sizes are set.
    ''' </summary>
    Private _SlideWidth As Long = 1024
    ''' <summary>
    ''' Width of the PowerPoint slide.
    ''' </summary>
    Public Property SlideWidth() As Long
        Get
            Return _SlideWidth
        End Get
        Set(ByVal value As Long)
            _SlideWidth = value
            OnPropertyChanged("SlideWidth")
            ' Long / Long in Visual Basic gives a Double, so the ratio keeps its fraction, as in
            ' 1024 / 768 = 1.333. A zero height gives Infinity rather than an exception. A handler
            ' for "SlideWidth" still sees the old factors, because they are updated only after
            ' that notification.
            _SlideWidthToHeightFactor = _SlideWidth / _SlideHeight
            OnPropertyChanged("SlideWidthToHeightFactor")
            _SlideHeightToWidthFactor = _SlideHeight / _SlideWidth
            OnPropertyChanged("SlideHeightToWidthFactor")
        End Set
    End Property

    Private _SlideHeight As Long = 768
    ''' <summary>
    ''' Height of the PowerPoint slide.
    ''' </summary>
    Public Property SlideHeight() As Long
        Get
            Return _SlideHeight
        End Get
        Set(ByVal value As Long)
            ' Keeps both factors in step with the new height; the same order and zero rules as
            ' SlideWidth apply.
            _SlideHeight = value
            OnPropertyChanged("SlideHeight")
            _SlideWidthToHeightFactor = _SlideWidth / _SlideHeight
            OnPropertyChanged("SlideWidthToHeightFactor")
            _SlideHeightToWidthFactor = _SlideHeight / _SlideWidth
            OnPropertyChanged("SlideHeightToWidthFactor")
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run in declaration order, so this line relies on _SlideWidth and
    ''' _SlideHeight being declared and set above it. Moving it higher would divide 0 by 0 and store
    ''' NaN.
    ''' </summary>
    Private _SlideWidthToHeightFactor As Double = _SlideWidth / _SlideHeight
    ''' <summary>
    ''' Factor used to convert slide width to height.  Useful for containing image in a box for display.
    ''' </summary>
    Public ReadOnly Property SlideWidthToHeightFactor() As Double
        Get
            Return _SlideWidthToHeightFactor
        End Get
    End Property

    ''' <summary>
    ''' Starts as 768 / 1024 = 0.75; the same declaration-order rule as the width factor applies.
    ''' </summary>
    Private _SlideHeightToWidthFactor As Double = _SlideHeight / _SlideWidth
    ''' <summary>
    ''' Factor used to convert slide height to width.  
    ''' </summary>
    Public ReadOnly Property SlideHeightToWidthFactor() As Double
        Get
            Return _SlideHeightToWidthFactor
        End Get
    End Property

#End Region

End Class

''' <summary>
''' One answer choice on an imported question, with its correctness flag and point value.
''' </summary>
Public Class ImportedAnswer
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Public Properties"
    Private _AnswerText As String
    Public Property AnswerText() As String
        Get
            Return _AnswerText
        End Get
        Set(ByVal value As String)
            _AnswerText = value
            OnPropertyChanged("AnswerText")
        End Set
    End Property

    Private _IsCorrect As Boolean
    Public Property IsCorrect() As Boolean
        Get
            Return _IsCorrect
        End Get
        Set(ByVal value As Boolean)
            _IsCorrect = value
            OnPropertyChanged("IsCorrect")
        End Set
    End Property

    Private _AnswerPoints As Integer
    Public Property AnswerPoints() As Integer
        Get
            Return _AnswerPoints
        End Get
        Set(ByVal value As Integer)
            _AnswerPoints = value
            OnPropertyChanged("AnswerPoints")
        End Set
    End Property

#End Region

End Class
