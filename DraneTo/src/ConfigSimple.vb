''' <summary>
''' Shared logging settings with no storage of their own: each getter and setter passes straight
''' through to the same-named shared property of LorriDex.ConfigSimple.
''' </summary>
Public NotInheritable Class ConfigSimple

    Public Shared Property LogTarget As EnumsSimple.Target
        Get
            Return LorriDex.ConfigSimple.LogTarget
        End Get
        Set(value As EnumsSimple.Target)
            LorriDex.ConfigSimple.LogTarget = value
        End Set
    End Property

    Public Shared Property LogDirectoryPath As String
        Get
            Return LorriDex.ConfigSimple.LogDirectoryPath
        End Get
        Set(value As String)
            LorriDex.ConfigSimple.LogDirectoryPath = value
        End Set
    End Property
End Class
