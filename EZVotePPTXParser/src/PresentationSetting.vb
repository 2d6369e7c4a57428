''' <summary>
''' One named setting read from the presentation; SlideSetting adds the slide it belongs to.
''' </summary>
Public Class PresentationSetting
    Public Sub New()
        _settingName = String.Empty
        _settingValue = String.Empty
    End Sub

    Private _settingName As String
    Public Property SettingName() As String
        Get
            Return _settingName
        End Get
        Set(ByVal value As String)
            _settingName = value
        End Set
    End Property

    Private _settingValue As String
    Public Property SettingValue() As String
        Get
            Return _settingValue
        End Get
        Set(ByVal value As String)
            _settingValue = value
        End Set
    End Property
End Class
