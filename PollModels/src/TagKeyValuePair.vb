' Holds one string tag as a key and a value, raising PropertyChanged whenever either is set so
' bound views can refresh, and renders the pair as key, delimiter and value. Both delimiters are
' fixed for each instance and can only be read.
Imports System.ComponentModel

<Serializable()>
Public Class TagKeyValuePair
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Marking the event non-serialized keeps subscribed handlers out of the serialized data.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _TagKey As String = String.Empty
    Public Property TagKey() As String
        Get
            Return _TagKey
        End Get
        Set
            _TagKey = Value
            OnPropertyChanged("TagKey")
        End Set
    End Property

    Private _TagValue As String
    Public Property TagValue() As String
        Get
            Return _TagValue
        End Get
        Set
            _TagValue = Value
            OnPropertyChanged("TagValue")
        End Set
    End Property


    ''' <summary>
    ''' ToString does not use this; only the key-value delimiter joins its output.
    ''' </summary>
    Private _TagKeyValuePairDelimiter As String = "|"
    Public ReadOnly Property TagKeyValuePairDelimiter() As String
        Get
            Return _TagKeyValuePairDelimiter
        End Get
    End Property

    Private _TagKeyValueDelimiter As String = ":="
    Public ReadOnly Property TagKeyValueDelimiter() As String
        Get
            Return _TagKeyValueDelimiter
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Key "a" and value "b" give "a:=b". A value that was never set is Nothing, which
        ' concatenates as empty and gives "a:=".
        Return Me.TagKey & Me._TagKeyValueDelimiter & Me.TagValue
    End Function

End Class
