' Pairs a key with a selected value and derives a display Color from that value, using a table
' that maps value strings to color strings. Setting Value first calls UpdateColor and then raises
' the Value notification, so listeners see Color change first. UpdateColor reads ValueColorDic, so
' the dictionary must be set before Value is assigned; the constructor does this in that order.
' Replacing Values raises no notification.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Media

Public Class ColorDataVM
    Implements INotifyPropertyChanged
    Private _key As String
    Private _value As String
    Private _color As Color = Colors.White
    ''' <summary>
    ''' Changing this table does not recolor the instance until Value is assigned again.
    ''' </summary>
    Public ValueColorDic As Dictionary(Of String, String)

    Private _Values As ObservableCollection(Of String)

    Public Property Key As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
            NotifyPropertyChanged("Key")


        End Set
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(value As String)
            _value = value
            UpdateColor(value)
            NotifyPropertyChanged("Value")

        End Set
    End Property

    ''' <summary>
    ''' A value found in the table is parsed by the WPF ColorConverter from text such as "Red" or
    ''' "#FF0000"; any other value gives white. A string the converter cannot parse throws, and a
    ''' Nothing value or table makes ContainsKey throw.
    ''' </summary>
    Private Sub UpdateColor(value As String)
        If ValueColorDic.ContainsKey(value) Then

            Color = CType(ColorConverter.ConvertFromString(ValueColorDic(value)), Color)
        Else
            Color = Colors.White
        End If


    End Sub

    Public Property Color As Color
        Get
            Return _color
        End Get
        Set(value As Color)

            _color = value
            NotifyPropertyChanged("Color")

        End Set
    End Property


    Public Property Values As ObservableCollection(Of String)
        Get
            Return _Values
        End Get
        Set(value As ObservableCollection(Of String))
            _Values = value
        End Set
    End Property

    Public Sub New(ByVal key As String, ByVal val As String, ByVal values As ObservableCollection(Of String), ByVal valueColorDic As Dictionary(Of String, String))
        ' This must come before the Value assignment below, because the Value setter calls
        ' UpdateColor, which reads this dictionary.
        Me.ValueColorDic = valueColorDic
        Me.Key() = key

        Me.Value() = val
        Me.Values() = values
    End Sub


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(<CallerMemberName()> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

End Class
