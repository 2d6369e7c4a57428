Imports System.ComponentModel

Namespace ValueConverters
    ''' <summary>
    ''' Switches that hold for the whole application and that the topic list binds to.
    ''' IsAutoShuffle: the topics of a questionnaire are put in random order.
    ''' </summary>
    Public NotInheritable Class GlobalSetting
        Private Sub New()
        End Sub

        Public Shared ReadOnly IsAutoShuffle As New SettingValue(Of Boolean)
    End Class

    ''' <summary>
    ''' One setting that bindings can follow: Value raises PropertyChanged when it changes.
    ''' </summary>
    Public Class SettingValue(Of T)
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _Value As T

        Public Property Value As T
            Get
                Return _Value
            End Get
            Set(value As T)
                _Value = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
            End Set
        End Property
    End Class
End Namespace
