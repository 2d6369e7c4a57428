Imports NorroDex

''' <summary>
''' The first ComClass argument and ClassId repeat one value, and both have to stay equal. ComClass
''' gives the class its Guid and keeps .NET from adding its own class interface, so clients see only
''' the one ComClass generates.
''' </summary>
<ComClass("25fab5dd-0ab8-4d12-b02e-1db01c829039",
    "bd8d0f01-93ad-4be4-a14c-909ccb2c4ced",
    "916210e2-3c2c-457e-a6b2-dcd81de8da4f")>
<Runtime.InteropServices.ComVisible(True)>
Public NotInheritable Class UtilitySimple : Inherits ReferenceCountedObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "25fab5dd-0ab8-4d12-b02e-1db01c829039"
    Public Const InterfaceId As String = "bd8d0f01-93ad-4be4-a14c-909ccb2c4ced"
    Public Const EventsId As String = "916210e2-3c2c-457e-a6b2-dcd81de8da4f"
#End Region

#Region "COM Registration Function"
    <Runtime.InteropServices.ComRegisterFunction()>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            ' Regasm calls this during registration. The message is printed first so it appears in
            ' the regasm console, and the rethrow makes the registration itself fail.
            COMHelper.RegasmRegisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    <Runtime.InteropServices.ComUnregisterFunction()>
    Public Shared Sub Unregister(ByVal t As Type)
        Try
            ' Same pattern for unregistration: print the message, then rethrow so regasm reports
            ' the failure.
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub
#End Region

#Region "COM Visible Methods"
    ' dll helper functions exposed for COM use

    'purpose: retrieve a list of all serial ports on the system
    Public Shared Function GetAllSerialPorts() As String()
        ' The list is passed back exactly as Utility returns it, with no filtering or sorting
        ' here.
        Return Utility.GetAllSerialPorts()
    End Function

    'purpose: used to convert the polling group to long
    Public Shared Function ChangePollingGroupsToLong(ByVal objPollingGroup As PollingGroupsSimple) As Long
        ''---changes the fact that com cannot handle pollinggroups directly
        Return Utility.ChangePollingGroupsToLong(New PollingGroup With {
            .FourHundredOneToFiveHundred = objPollingGroup.FourHundredOneToFiveHundred,
            .HundredOneToTwoHundred = objPollingGroup.HundredOneToTwoHundred,
            .OneToHundred = objPollingGroup.OneToHundred,
            .ThreeHundredOneToFourHundred = objPollingGroup.ThreeHundredOneToFourHundred,
            .TwoHundredOneToThreeHundred = objPollingGroup.TwoHundredOneToThreeHundred})
    End Function

    'purpose: used to convert the polling group to simple pollinggroup
    Public Shared Function GetPollingGroups(ByVal pollingGroups As Integer) As PollingGroupsSimple

        ''---changes the fact that com cannot handle polling groups directly
        Dim poll As PollingGroup = Utility.GetPollingGroups(pollingGroups)

        ' All five ranges are copied one by one. A range added to PollingGroup needs a line here
        ' and in ChangePollingGroupsToLong, or it is silently dropped for COM clients.
        Dim retPoll As New PollingGroupsSimple
        retPoll.FourHundredOneToFiveHundred = poll.FourHundredOneToFiveHundred
        retPoll.HundredOneToTwoHundred = poll.HundredOneToTwoHundred
        retPoll.OneToHundred = poll.OneToHundred
        retPoll.ThreeHundredOneToFourHundred = poll.ThreeHundredOneToFourHundred
        retPoll.TwoHundredOneToThreeHundred = poll.TwoHundredOneToThreeHundred

        ' This is a fresh object on every call, so changes a client makes to it never reach poll.
        Return retPoll
    End Function
#End Region

End Class
