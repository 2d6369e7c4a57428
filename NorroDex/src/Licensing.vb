Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography

Friend Class Licensing
    ''' <summary>
    ''' LoadSerialNumbers replaces this list outright, so it stays empty until that method runs.
    ''' </summary>
    Private validBaseSerialList As New ArrayList
    Private EZVOTE_ESSENTIAL_APPID As Integer = 5
    Private EZVOTE_PRO_APPID As Integer = 6
    Private folderPathObj As String
    ''' <summary>
    ''' Ordered list of accepted application IDs, where position is rank and index 0 ranks highest.
    ''' Fill it before calling LoadSerialNumbers, because an empty list matches no rows and leaves
    ''' higherAppID at -1.
    ''' </summary>
    Public versionAppID As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Stays 0 until a load runs; after that it holds the matched ID with the lowest index in
    ''' versionAppID, or -1 when nothing matched.
    ''' </summary>
    Public higherAppID As Integer = 0

    Public Sub New()

    End Sub

    Public Sub New(folderPath As String)
        folderPathObj = folderPath
    End Sub

Public ReadOnly Property BaseSerialList() As ArrayList
    Get
        Return validBaseSerialList
    End Get
End Property

Public Property FolderPath() As String
    Get
        Return folderPathObj
    End Get
    Set(ByVal Value As String)
        folderPathObj = Value
    End Set
End Property

Public Sub LoadSerialNumbers()
    validBaseSerialList = getValidSerialNumbers()
End Sub

''' <summary>
''' Gathers upper-cased serials from qualifying license files; if the folder is missing or has no
''' qualifying file, the result is an empty list.
''' </summary>
Private Function getValidSerialNumbers() As ArrayList
    Dim ResultList As New ArrayList
    ' Count serves as the "no match" sentinel. With versionAppID {6, 5} and valid rows for both 5
    ' and 6, this ends at 0, so higherAppID becomes 6.
    Dim lowerIndex As Integer = versionAppID.Count

    Try
        Dim licensePaths As New ArrayList
        If Directory.Exists(folderPathObj) Then
            For Each filePath As String In Directory.GetFiles(folderPathObj, "*.csv")
                ' A file qualifies only when its name is "3PL" plus the upper-case hex SHA-256 of
                ' its own contents; the name comparison is case-sensitive.
                Dim key As String = "3PL" + GetChecksum(filePath)
                If Path.GetFileNameWithoutExtension(filePath).Equals(key) Then
                    licensePaths.Add(filePath)
                End If
            Next

            If licensePaths.Count > 0 Then
                For Each licpath As String In licensePaths
                    Dim sr As StreamReader = Nothing
                    Try
                        sr = New StreamReader(licpath)
                        ' read
                        Do While Not sr.EndOfStream
                            Dim readStr() As String = sr.ReadLine.Split(","c)
                            ' A row needs exactly three fields (serial, app ID, expiry date); any
                            ' other row is skipped without notice.
                            If readStr.Length = 3 Then
                                Dim serialNumber As String = readStr(0)
                                Dim appid As String = readStr(1)

                                'added for upgrade
                                If IsNumeric(appid) Then
                                    Dim versionID As Integer = Convert.ToInt32(appid)
                                    Dim expiredTime As Date = ConvertToDate(readStr(2))
                                    ' Keeps rows whose expiry is today or later, so a license is
                                    ' still valid on its expiry day itself.
                                    If Date.Compare(Date.Today, expiredTime) <= 0 Then
                                        If versionAppID.Contains(versionID) Then
                                            If Not ResultList.Contains(serialNumber) Then
                                                ResultList.Add(serialNumber.ToUpper())
                                            End If

                                            If lowerIndex > versionAppID.IndexOf(versionID) Then
                                                lowerIndex = versionAppID.IndexOf(versionID)
                                            End If
                                        End If
                                    End If
                                End If
                                'end

                            End If
                        Loop
                    Catch ex As Exception
                        ' A read failure is logged and the loop moves on to the next file, and
                        ' serials already collected are kept.
                        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
                    Finally
                        If sr IsNot Nothing Then
                            sr.Close()
                        End If
                    End Try
                Next
            End If
        End If
    Catch ex As Exception
        Throw ex
    Finally
        ' This runs even while an exception propagates, so higherAppID is reset on every load.
        higherAppID = -1
        If lowerIndex < versionAppID.Count Then
            higherAppID = versionAppID.Item(lowerIndex)
        End If
    End Try

    Return ResultList
End Function

Private Function ConvertToDate(dateString As String) As Date
    Try
        ' Expects three numbers separated by slashes; a non-numeric part keeps its default of day
        ' 1, month 1 or year 2001.
        Dim dateArr() As String = dateString.Split("/"c)
        Dim month As Integer = 1
        Dim day As Integer = 1
        Dim year As Integer = 2001
        If IsNumeric(dateArr(0)) Then
            day = Convert.ToInt32(dateArr(0))
        End If
        If IsNumeric(dateArr(1)) Then
            month = Convert.ToInt32(dateArr(1))
        End If
        If IsNumeric(dateArr(2)) Then
            year = Convert.ToInt32(dateArr(2))
        End If
        ' The value in day goes into the constructor's month argument, so "05/12/2030" gives New
        ' Date(2030, 5, 12), which is 12 May 2030.
        Return New Date(year, day, month)
    Catch ex As Exception
        ' Fewer than three parts, or an impossible date, ends up here; 2001-01-01 has passed, so
        ' the row fails the expiry check.
        Return New Date(2001, 1, 1)
    End Try
End Function

Private Function GetChecksum(ByVal TargetFileFullPathName As String) As String
    Try
        Using FS As FileStream = File.OpenRead(TargetFileFullPathName)
            Dim SHA256 As New SHA256Cng()
            ' BitConverter produces upper-case hex pairs separated by dashes; removing the dashes
            ' leaves 64 characters.
            GetChecksum = BitConverter.ToString(SHA256.ComputeHash(FS)).Replace("-", String.Empty)
        End Using
    Catch ex As Exception
        ' Any open or hash failure is wrapped and rethrown, which ends the whole load through the
        ' caller's outer handler.
        Throw New Exception("GetChecksum() ", ex)
    End Try
End Function
End Class
