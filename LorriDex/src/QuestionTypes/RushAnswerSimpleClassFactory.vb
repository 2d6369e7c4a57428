Imports System.Runtime.InteropServices

Namespace QuestionTypes
Friend Class RushAnswerSimpleClassFactory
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
            ' &H80040110 is CLASS_E_NOAGGREGATION. The throw stops the call before any object
            ' exists.
            Marshal.ThrowExceptionForHR(&H80040110)
        End If

        ' Check if requested interface is supported. 
        If (riid = New Guid(RushAnswerSimple.ClassId)) OrElse _
                riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
            ' The class id, IDispatch or IUnknown get _RushAnswerSimple on a new object. Other ids
            ' raise E_NOINTERFACE.
            ppvObject = Marshal.GetComInterfaceForObject( _
                      New RushAnswerSimple(), _
                      GetType(RushAnswerSimple).GetInterface("_RushAnswerSimple"))
        Else
            'requested interface is not supported. 
            'Throw COM exception.
            Marshal.ThrowExceptionForHR(&H80004002)
        End If

        ' Reached only when the lookup succeeds, because every failure above throws.
        Return 0
    End Function

    ' Place holder to be implemented by factories that 
    ' support deferral of activation. Do not lock. 
    Public Function LockServer(ByVal fLock As Boolean) As Integer Implements IClassFactory.LockServer
        Return 0
    End Function

End Class
End Namespace
