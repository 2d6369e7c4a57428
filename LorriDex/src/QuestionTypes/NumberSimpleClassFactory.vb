Imports System.Runtime.InteropServices

Namespace QuestionTypes
Friend Class NumberSimpleClassFactory
    Implements IClassFactory

    ' This function creates an instance of the specified object. 
    Public Function CreateInstance( _
               ByVal pUnkOuter As IntPtr, _
               ByRef riid As Guid, _
               <Out()> ByRef ppvObject As IntPtr) As Integer _
           Implements IClassFactory.CreateInstance

        ' Initialize output parameter.
        ppvObject = System.IntPtr.Zero

        ' We don't support aggregation, so return an error if outer 
        ' unknown is passed-in. 
        If (pUnkOuter <> System.IntPtr.Zero) Then
            ' &H80040110 is CLASS_E_NOAGGREGATION. Throwing here means no NumberSimple is created.
            Marshal.ThrowExceptionForHR(&H80040110)
        End If

        ' Check if requested interface is supported. 
        If (riid = New Guid("1caa250f-0067-4e8d-8a04-bcc4c744abbe")) OrElse _
                riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
            ppvObject = Marshal.GetComInterfaceForObject( _
                      New NumberSimple(), _
                      GetType(NumberSimple).GetInterface("_NumberSimple"))
        Else
            'requested interface is not supported. 
            'Throw COM exception.
            Marshal.ThrowExceptionForHR(&H80004002)
        End If

        ' Reached only on success, since both failure branches throw.
        Return 0
    End Function

    ' Place holder to be implemented by factories that 
    ' support deferral of activation. Do not lock. 
    Public Function LockServer(ByVal fLock As Boolean) As Integer Implements IClassFactory.LockServer
        Return 0
    End Function

End Class
End Namespace
