Imports System.Runtime.CompilerServices
Imports System.IO
Imports EZVotePPTXParser.Enums

Public Class UtilityFunctions

    Public Shared Function GetContentString(ByRef fileContent As Ionic.Zip.ZipEntry) As String
        Try
            Using ms = New MemoryStream()
                fileContent.Extract(ms)
                ' Extract leaves the stream at its end, so it is rewound before reading.
                ms.Position = 0
                Dim sr = New StreamReader(ms)
                Return sr.ReadToEnd()
            End Using

        Catch ex As Exception
            ' Any extraction or read failure is passed on to the caller, so it is not mistaken
            ' for an empty entry.
            Throw
        End Try
    End Function

End Class
