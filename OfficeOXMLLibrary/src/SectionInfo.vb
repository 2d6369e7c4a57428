' Holds one section's data for display and binding: its name, its 1-based ordinal across the
' presentation, a selection flag, the section's slide-id list and the SlideInfo entries built for
' it. Each setter stores the value and raises PropertyChanged with the property's name, so bound
' views refresh. The sections reader fills all of these except IsSelected, while the slides reader
' sets only Name and adds to SlidesInfo.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports p14 = DocumentFormat.OpenXml.Office2010.PowerPoint

Public Class SectionInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, ByVal obj As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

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

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new empty list so the property is never Nothing; the sections reader replaces it
    ''' with the element taken from the document.
    ''' </summary>
    Private _SectionSlideIDList As p14.SectionSlideIdList = New p14.SectionSlideIdList
    Public Property SectionSlideIDList() As p14.SectionSlideIdList
        Get
            Return _SectionSlideIDList
        End Get
        Set(ByVal value As p14.SectionSlideIdList)
            _SectionSlideIDList = value
            OnPropertyChanged("SectionSlideIDList")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list. Setting the property raises PropertyChanged, but adding items
    ''' through Add raises only the BindingList's own ListChanged event.
    ''' </summary>
    Private _SlidesInfo As BindingList(Of SlideInfo) = New BindingList(Of SlideInfo)
    Public Property SlidesInfo() As BindingList(Of SlideInfo)
        Get
            Return _SlidesInfo
        End Get
        Set(ByVal value As BindingList(Of SlideInfo))
            _SlidesInfo = value
            OnPropertyChanged("SlidesInfo")
        End Set
    End Property


End Class
