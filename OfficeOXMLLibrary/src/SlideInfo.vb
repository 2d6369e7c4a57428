' Holds one slide's data for display and binding: its title text, its ordinal within its section,
' a selection flag and the SlidePart it was read from. Each setter stores the value and raises
' PropertyChanged with the property's name.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging

Public Class SlideInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, ByVal obj As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Numbering is 1-based and restarts at 1 in each section.
    ''' </summary>
    Private _Ordinal As Integer
    Public Property Ordinal() As Integer
        Get
            Return _Ordinal
        End Get
        Set(ByVal value As Integer)
            _Ordinal = value
            OnPropertyChanged("Ordinal")
        End Set
    End Property

    Private _IsSelected As Boolean = False
    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Holds GetSlideTitle output: the title paragraphs joined by line feeds, or an empty string
    ''' when the slide has no title placeholder.
    ''' </summary>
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

    Private _SlidePart As SlidePart
    ''' <summary>
    ''' GetSectionsInfoFromPowerPointFile and GetSlidesInfoFromPowerPointFile set this.
    ''' </summary>
    Public Property SlidePart() As SlidePart
        Get
            Return _SlidePart
        End Get
        Set(ByVal value As SlidePart)
            _SlidePart = value
            OnPropertyChanged("SlidePart")
        End Set
    End Property
End Class
