' Accumulates response sessions as XML text in shared memory and flushes them to a file.
' WriteToMemory wraps a response list in a Responses element, and CreateXML wraps that in a
' Session element. WriteXMLToMemory then appends the result to the shared builder, adding the XML
' declaration and opening Sessions tag on the first write. WriteXMLToFileStream writes everything
' plus the closing Sessions tag, then clears the shared state so the next write starts a new
' document.
Imports System.Text

Friend NotInheritable Class XMLManager

    #Region " Variable Declarations "

    Private sessionID As String = String.Empty
    ''' <summary>
    ''' Holds text moved out of the builder when it would exceed capacity; the file gets this first,
    ''' then the builder.
    ''' </summary>
    Private Shared xmlData As String = String.Empty
    Private Shared xmlStringBuilder As New System.Text.StringBuilder()

    #End Region

    #Region " Write To Memory "

    ''' <summary>
    ''' Three responses give &lt;Responses Count="3"&gt; with three Response elements; an empty list
    ''' gives Count="0" and no children.
    ''' </summary>
    Public Shared Sub WriteToMemory(sessionID As String, responseList As List(Of Response))
        Dim strXMLBuilder As New System.Text.StringBuilder()

        strXMLBuilder.Append("<Responses Count=" & Chr(34) & CStr(responseList.Count) & Chr(34) & ">" & Environment.NewLine)
        strXMLBuilder.Append(CreateXMLForResponse(responseList))
        strXMLBuilder.Append("</Responses>" & Environment.NewLine)
        CreateXML(sessionID, strXMLBuilder)
    End Sub

    #End Region

    #Region " XML Methods "

    Friend Shared Sub WriteXMLToFileStream(ByVal filePath As String)
        Try
            ' With nothing buffered, the file is left untouched.
            If xmlData.Equals(String.Empty) AndAlso xmlStringBuilder.Length = 0 Then Exit Sub

            ' An empty path or missing directory is only logged, yet Finally still discards the
            ' buffered sessions.
            If Not filePath.Equals(String.Empty) AndAlso My.Computer.FileSystem.DirectoryExists(Utility.GetDirectoryName(filePath)) Then
                Logging.Log(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, " - Writing Votes to XML File", String.Empty, LogType.Information)
                ' Overwrites the file; the closing Sessions tag is added only here, which keeps
                ' the in-memory text open for more sessions.
                My.Computer.FileSystem.WriteAllText(filePath, xmlData & xmlStringBuilder.ToString() & Environment.NewLine & "</Sessions>", False)
                Logging.Log(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, " - Done Writing Votes to XML File", String.Empty, LogType.Information)
            Else
                Logging.Log(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, " - XML File Path Does Not Exist", String.Empty, LogType.Information)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            xmlData = String.Empty
            xmlStringBuilder = New System.Text.StringBuilder()
        End Try
    End Sub

    Private Shared Sub CreateXML(ByVal sessionID As String, ByVal strXMLPort As StringBuilder)
        Dim strXML As New System.Text.StringBuilder()

        strXML.Append("<Session ID=" & Chr(34) & sessionID & Chr(34) & ">" & Environment.NewLine)
        strXML.Append(strXMLPort)
        strXML.Append("</Session>" & Environment.NewLine)
        WriteXMLToMemory(strXML)
    End Sub

    Private Shared Sub WriteXMLToMemory(ByVal strXML As System.Text.StringBuilder)
        ' Both stores being empty marks the first session since the last flush, so the declaration
        ' and opening Sessions tag go in first.
        If xmlStringBuilder.Length = 0 AndAlso xmlData.Equals(String.Empty) Then
            xmlStringBuilder.Append("<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>" & Environment.NewLine & "<Sessions>")
        End If

        ' Past MaxCapacity, the builder's text is moved to xmlData and a fresh builder starts.
        If strXML.Length + xmlStringBuilder.Length > xmlStringBuilder.MaxCapacity Then
            xmlData &= xmlStringBuilder.ToString()
            xmlStringBuilder = New System.Text.StringBuilder()
        End If

        ' Each session starts on its own line, after the opening tag or the previous session.
        xmlStringBuilder.Append(Environment.NewLine)
        xmlStringBuilder.Append(strXML)
    End Sub

    #End Region

    #Region " Response "


    ''' <summary>
    ''' Emits one Response element per item in list order, with KeypadID and Timestamp converted by
    ''' CStr.
    ''' </summary>
    Private Shared Function CreateXMLForResponse(ByVal voteList As List(Of Response)) As System.Text.StringBuilder
        Dim xmlStrb As New System.Text.StringBuilder()

        For Each vote As Response In voteList
            xmlStrb.Append("<Response>" & Environment.NewLine)
            xmlStrb.Append("<KeypadID>" & CStr(vote.KeypadID) & "</KeypadID>" & Environment.NewLine)
            xmlStrb.Append("<KeypadSerial>" & vote.KeypadSerial & "</KeypadSerial>" & Environment.NewLine)
            xmlStrb.Append("<ReponseValue>" & vote.ResponseValue & "</ReponseValue>" & Environment.NewLine)
            xmlStrb.Append("<Timestamp>" & CStr(vote.Timestamp) & "</Timestamp>" & Environment.NewLine)
            xmlStrb.Append("</Response>" & Environment.NewLine)
        Next

        Return xmlStrb
    End Function


    #End Region
End Class
