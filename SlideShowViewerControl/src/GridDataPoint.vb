' Represents one grid cell as display text plus a background Color. Each setter raises
' PropertyChanged with the property name so that bound cells repaint.
Imports System.ComponentModel
Imports System.Windows.Media
Public Class GridDataPoint
    Implements INotifyPropertyChanged

#Region "Events"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Sub NotifyPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
#End Region

#Region "Data Members"
    Dim _text As String
    Dim _background As Color
#End Region

#Region "Properties"
    Public Property Text As String
        Get
            Return _text
        End Get
        Set
            _text = Value
            NotifyPropertyChanged("Text")
        End Set
    End Property

    Public Property Background As Color
        Get
            Return _background
        End Get
        Set
            _background = Value
            NotifyPropertyChanged("Background")
        End Set
    End Property

#End Region

#Region "CTOR"
    ''' <summary>
    ''' A new cell starts with empty text rather than Nothing and a transparent background, so
    ''' bindings have defined values before either property is set.
    ''' </summary>
    Public Sub New()
        _text = String.Empty
        _background = Colors.Transparent
    End Sub
#End Region

End Class
