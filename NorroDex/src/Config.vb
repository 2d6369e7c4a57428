''' <summary>
''' Keeps logging settings in shared fields, so all callers in the process read and write the same
''' values. Nothing here validates or synchronizes them, and SessionID can only be reached from
''' inside this assembly.
''' </summary>
Public NotInheritable Class Config

    Private Shared _sessionID As String = String.Empty
    Private Shared _logTarget As Enums.Target = Enums.Target.Text
    ''' <summary>
    ''' Defaults to the folder holding the executing assembly, turned from its CodeBase URI into a
    ''' local path when the class is first used.
    ''' </summary>
    Private Shared _logDirectoryPath As String = IO.Path.GetDirectoryName(New System.Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath)

    Friend Shared Property SessionID() As String
        Get
            Return _sessionID
        End Get
        Set(ByVal Value As String)
            _sessionID = Value
        End Set
    End Property

    Public Shared Property LogTarget() As Enums.Target
        Get
            Return _logTarget
        End Get
        Set(ByVal Value As Enums.Target)
            _logTarget = Value
        End Set
    End Property

    Public Shared Property LogDirectoryPath() As String
        Get
            Return _logDirectoryPath
        End Get
        Set(ByVal Value As String)
            _logDirectoryPath = Value
        End Set
    End Property

End Class
