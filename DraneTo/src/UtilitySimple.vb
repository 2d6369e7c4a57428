''' <summary>
''' Shared helpers that hand their work to LorriDex.UtilitySimple, converting this library's
''' PollingGroupsSimple to and from the LorriDex type on the way.
''' </summary>
Public NotInheritable Class UtilitySimple

    Public Shared Function GetAllSerialPorts() As String()
        Return LorriDex.UtilitySimple.GetAllSerialPorts()
    End Function

    ''' <summary>
    ''' Marshals the groups first, so passing Nothing throws NullReferenceException before LorriDex
    ''' is called.
    ''' </summary>
    Public Shared Function ChangePollingGroupsToLong(objPollingGroup As PollingGroupsSimple) As Long
        Return LorriDex.UtilitySimple.ChangePollingGroupsToLong(objPollingGroup.MarshallDataType())
    End Function

    ''' <summary>
    ''' Takes an Integer, while ChangePollingGroupsToLong returns a Long. Passing that result back
    ''' needs a narrowing conversion, which throws OverflowException for values outside the Integer
    ''' range.
    ''' </summary>
    Public Shared Function GetPollingGroups(pollingGroups As Integer) As PollingGroupsSimple
        Dim result As New PollingGroupsSimple
        Dim comGroups As LorriDex.PollingGroupsSimple = LorriDex.UtilitySimple.GetPollingGroups(pollingGroups)
        result.FourHundredOneToFiveHundred = comGroups.FourHundredOneToFiveHundred
        result.HundredOneToTwoHundred = comGroups.HundredOneToTwoHundred
        result.OneToHundred = comGroups.OneToHundred
        result.ThreeHundredOneToFourHundred = comGroups.ThreeHundredOneToFourHundred
        result.TwoHundredOneToThreeHundred = comGroups.TwoHundredOneToThreeHundred
        Return result
    End Function

End Class
