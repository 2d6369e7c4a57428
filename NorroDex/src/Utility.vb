Imports System.IO.Ports

''' <summary>
''' Helpers shared by the base classes, BaseController and LorriDex: votes, poll IDs, serial ports,
''' base ID lists and the conversion of polling groups to and from their bit mask.
''' </summary>
Public NotInheritable Class Utility

    ''' <summary>
    ''' One bit per block of 100 keypads: 1-100 is &amp;H1, 101-200 &amp;H2, 201-300 &amp;H4, 301-400 &amp;H8, 401-500 &amp;H10.
    ''' </summary>
    Public Shared Function ChangePollingGroupsToLong(ByVal objPollingGroup As PollingGroup) As Long
        Dim bitmask As Long = 0
        If objPollingGroup Is Nothing Then Return bitmask
        If objPollingGroup.OneToHundred Then bitmask += &H1
        If objPollingGroup.HundredOneToTwoHundred Then bitmask += &H2
        If objPollingGroup.TwoHundredOneToThreeHundred Then bitmask += &H4
        If objPollingGroup.ThreeHundredOneToFourHundred Then bitmask += &H8
        If objPollingGroup.FourHundredOneToFiveHundred Then bitmask += &H10
        Return bitmask
    End Function

    Public Shared Function GetPollingGroups(ByVal pollingGroups As Integer) As PollingGroup
        Dim objPollingGroup As New PollingGroup
        objPollingGroup.OneToHundred = (pollingGroups And &H1) <> 0
        objPollingGroup.HundredOneToTwoHundred = (pollingGroups And &H2) <> 0
        objPollingGroup.TwoHundredOneToThreeHundred = (pollingGroups And &H4) <> 0
        objPollingGroup.ThreeHundredOneToFourHundred = (pollingGroups And &H8) <> 0
        objPollingGroup.FourHundredOneToFiveHundred = (pollingGroups And &H10) <> 0
        Return objPollingGroup
    End Function

    Public Shared Function CreateVote(ByVal value As String, ByVal keypadID As Integer, ByVal keypadSerial As String, ByVal timestamp As Long) As Response
        Dim vote As New Response
        vote.ResponseValue = value
        vote.KeypadID = keypadID
        vote.KeypadSerial = keypadSerial
        vote.Timestamp = timestamp
        Return vote
    End Function

    Public Shared Function GetPollID() As String
        Return Guid.NewGuid().ToString()
    End Function

    Public Shared Function GetAllSerialPorts() As String()
        Return SerialPort.GetPortNames()
    End Function

    ''' <summary>
    ''' Splits a list of base IDs such as "1,3,5-8" into single IDs: "1", "3", "5", "6", "7", "8".
    ''' </summary>
    Public Shared Function SplitString(ByVal value As String) As String()
        Dim ids As New List(Of String)
        For Each part As String In value.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim range() As String = part.Split("-"c)
            Dim first, last As Integer
            If range.Length = 2 AndAlso Integer.TryParse(range(0).Trim, first) AndAlso Integer.TryParse(range(1).Trim, last) Then
                For id As Integer = first To last
                    ids.Add(id.ToString)
                Next
            Else
                ids.Add(part.Trim)
            End If
        Next
        Return ids.ToArray()
    End Function

    Public Shared Function GetDirectoryName(ByVal filePath As String) As String
        Return IO.Path.GetDirectoryName(filePath)
    End Function
End Class
