''' <summary>
''' Which actions the topic list offers on each topic. The operator switches them in the topic
''' actions popup of MainLayout; the choice is saved with the main sidebar settings.
''' </summary>
Public Class TopicActionsViewModel
    Inherits BaseViewModel

    ''' <summary>
    ''' Every action starts shown, so until a setter changes one, the topic list offers all five
    ''' actions.
    ''' </summary>
    Private _ShowEdit As Boolean = True
    Private _ShowDuplicate As Boolean = True
    Private _ShowDelete As Boolean = True
    Private _ShowMove As Boolean = True
    Private _ShowPreview As Boolean = True

    ''' <summary>
    ''' Does nothing; the True defaults come from the field initializers above, which run before
    ''' this body.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Property ShowEdit As Boolean
        Get
            Return _ShowEdit
        End Get
        Set(value As Boolean)
            _ShowEdit = value
            ' Raised on every assignment, even when the value is unchanged; the string must stay
            ' equal to the property name when renaming, or bound views stop refreshing.
            NotifyPropertyChanged("ShowEdit")
        End Set
    End Property

    Public Property ShowDuplicate As Boolean
        Get
            Return _ShowDuplicate
        End Get
        Set(value As Boolean)
            _ShowDuplicate = value
            NotifyPropertyChanged("ShowDuplicate")
        End Set
    End Property

    Public Property ShowDelete As Boolean
        Get
            Return _ShowDelete
        End Get
        Set(value As Boolean)
            _ShowDelete = value
            NotifyPropertyChanged("ShowDelete")
        End Set
    End Property

    Public Property ShowMove As Boolean
        Get
            Return _ShowMove
        End Get
        Set(value As Boolean)
            _ShowMove = value
            NotifyPropertyChanged("ShowMove")
        End Set
    End Property

    Public Property ShowPreview As Boolean
        Get
            Return _ShowPreview
        End Get
        Set(value As Boolean)
            _ShowPreview = value
            ' Same pattern as the four above; a new action flag needs its own field, property and
            ' matching name string.
            NotifyPropertyChanged("ShowPreview")
        End Set
    End Property
End Class
