Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' This computer's thumbprint, which an offline licence may be bound to (its RequestId): the SHA-256 of the
''' machine name, the domain and the processor count, as upper-case hex.
''' </summary>
Public NotInheritable Class ThumbPrint

    Public Shared ReadOnly Property Value As String
        Get
            Using sha As SHA256 = SHA256.Create()
                Dim machine As String = Environment.MachineName & "|" & Environment.UserDomainName & "|" & Environment.ProcessorCount
                Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(machine))).Replace("-", "")
            End Using
        End Get
    End Property

    Private Sub New()
    End Sub

End Class
