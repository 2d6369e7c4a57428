' Holds one chart data point: a category label, a count and a percentage kept as text. Each setter
' raises PropertyChanged with the property's name so that bound views refresh.
Imports System.ComponentModel

Public Class DataPoint
    Implements INotifyPropertyChanged

#Region "CTOR"
    Public Sub New()
        _category = String.Empty
        _number = 0
        ' The Integer 0 is implicitly converted to the text "0", so Percentage starts as "0"
        ' rather than Nothing.
        _percentage = 0
    End Sub
#End Region

#Region "Data Members"
    Dim _category As String
#End Region

#Region "Properties"
    Public Property Category As String
        Get
            Return _category
        End Get
        Set
            _category = Value
            NotifyPropertyChanged("Category")
        End Set
    End Property

    Public Property Number As Integer
        Get
            Return _number
        End Get
        Set
            _number = Value
            NotifyPropertyChanged("Number")
        End Set
    End Property
    Dim _number As Integer
    Public Property Percentage As String
        Get
            Return _percentage
        End Get
        Set
            _percentage = String.Format("{0:0.0}", Value)
            NotifyPropertyChanged("Percentage")
        End Set
    End Property
    Dim _percentage As String

#End Region

#Region "Events"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Sub NotifyPropertyChanged(name As String)
        ' This runs on every assignment, even when the new value equals the old one, so bindings
        ' re-read the property each time.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
#End Region


End Class
