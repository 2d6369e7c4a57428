' Stores an image type, four integer placement values and a title for an image, and raises
' PropertyChanged whenever any of them is set. Each setter writes its field and then notifies with
' the matching property name, without comparing against the previous value. A new instance starts
' as JPG at column 0, row 0, spanning one column and one row, with an empty title.
Imports System.ComponentModel

Public Class ImageSettings

        Implements INotifyPropertyChanged 'implement lets this class raise a property changed event

#Region "PropertyChanged" 'Override PropertyChanged Event Method
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Listeners match on the name string, so each setter must pass its property's exact name. A
    ''' misspelt name would leave bound views stale without any error.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Enumerations"
    ''' <summary>
    ''' JPG is the enumeration's only member, so the default at the backing field is also the only
    ''' named choice.
    ''' </summary>
    Public Enum ImageTypeEnumeration
        JPG
    End Enum
#End Region

#Region "Properties"
    Private _ImageType As ImageTypeEnumeration = ImageTypeEnumeration.JPG
    Public Property ImageType As ImageTypeEnumeration
        Get
            Return _ImageType
        End Get
        Set
            _ImageType = Value
            OnPropertyChanged("ImageType")
        End Set
    End Property

    Private _Column As Integer = 0
    Public Property Column As Integer
        Get
            Return _Column
        End Get
        Set
            _Column = Value
            OnPropertyChanged("Column")
        End Set
    End Property

    Private _Row As Integer = 0
    Public Property Row As Integer
        Get
            Return _Row
        End Get
        Set
            _Row = Value
            OnPropertyChanged("Row")
        End Set
    End Property

    ''' <summary>
    ''' A span of 1 is the default. The setters accept any integer without range checks.
    ''' </summary>
    Private _ColumnSpan As Integer = 1
    Public Property ColumnSpan As Integer
        Get
            Return _ColumnSpan
        End Get
        Set
            _ColumnSpan = Value
            OnPropertyChanged("ColumnSpan")
        End Set
    End Property

    Private _RowSpan As Integer = 1
    Public Property RowSpan As Integer
        Get
            Return _RowSpan
        End Get
        Set
            _RowSpan = Value
            OnPropertyChanged("RowSpan")
        End Set
    End Property

    Private _Title As String = String.Empty
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            OnPropertyChanged("Title")
        End Set
    End Property
#End Region

End Class
