Namespace My.Resources
    ''' <summary>
    ''' The resources of the library. MelreTorLog4Net is the embedded log4net setup
    ''' (Resources\MelreTorLog4Net.config) that Logging loads for the text log.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property MelreTorLog4Net As Byte()
            Get
                Using stream As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("NorroDex.MelreTorLog4Net.config")
                    Dim data(CInt(stream.Length) - 1) As Byte
                    stream.Read(data, 0, data.Length)
                    Return data
                End Using
            End Get
        End Property
    End Module
End Namespace
