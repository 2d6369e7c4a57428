' Holds the bindable list of licenses and writes the active ones to a CSV file named after its own
' SHA-256 checksum. Export builds the records, saves them as 3PL.csv through CSVFile, then calls
' GetChecksum on the saved file. It then renames the file to 3PL followed by the checksum, so the
' file must be fully written and closed before hashing and renaming.
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.IO
Imports CSVLibrary

<Serializable()> _
Public Class LicenseDataStore
    Implements INotifyPropertyChanged
    Private _PersistOnThisComputer As Boolean = False
    Private _Licenses As New BindingList(Of License)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Property PersistOnThisComputer As Boolean
        Set(ByVal value As Boolean)
            _PersistOnThisComputer = value
            OnPropertyChanged("PersistOnThisComputer")
        End Set
        Get
            Return _PersistOnThisComputer
        End Get
    End Property
    Public Property Licenses As BindingList(Of License)
        Set(ByVal value As BindingList(Of License))
            _Licenses = value
            OnPropertyChanged("Licenses")
        End Set
        Get
            Return _Licenses
        End Get
    End Property
    ''' <summary>
    ''' This is the only constructor, so callers must supply the persistence flag.
    ''' </summary>
    Public Sub New(ByVal PersistOnThisComputerParameter As Boolean)
        PersistOnThisComputer = PersistOnThisComputerParameter
    End Sub
    Public Function Export(ByVal ExportPath As String) As String
        Dim CSVFileObject As New CSVFile
        Dim TargetFileChecksum As String
        Dim FullPathFileName As String
        FullPathFileName = ""
        TargetFileChecksum = ""
        Try
            For Each TargetLicense In Licenses
                If TargetLicense.LicenseState <> AppCenterServiceReference.License.LicenseStateEnumeration.Deactivated Then 'only export licenses that one would actually USE (i.e., are active)
                    ' Each active license yields one row per pair of serial and app, skipping
                    ' Unknown apps; two serials and three apps, one of them Unknown, give four
                    ' rows. A row holds the serial, the app's enum number (the & operator converts
                    ' the enum to its numeric string) and the expiration as MM/dd/yyyy.
                    For Each BaseSerialNumber In TargetLicense.BaseSerialNumbers
                        For Each TargetAppIdentifier In TargetLicense.AppIdentifiers
                            Select Case TargetAppIdentifier.AppID
                                Case Is <> AppIdentifier.AppIDEnumeration.Unknown
                                    CSVFileObject.Records.Add(BaseSerialNumber & "," & TargetAppIdentifier.AppID & "," & TargetLicense.ExpirationDate.ToString("MM/dd/yyyy"))
                            End Select
                        Next
                    Next
                End If
            Next
            CSVFileObject.Path = ExportPath
            CSVFileObject.FileName = "3PL" & ".csv"
            CSVFileObject.SaveRecordsAsFile(False)
            ' This path is built before the rename, so the returned path ends in 3PL.csv rather
            ' than the checksum name.
            FullPathFileName = CSVFileObject.Path & "\" & CSVFileObject.FileName
            TargetFileChecksum = GetChecksum(FullPathFileName)
            ' RenameFile takes only a new file name, so the file stays in ExportPath.
            My.Computer.FileSystem.RenameFile(FullPathFileName, "3PL" & TargetFileChecksum & ".csv")
        Catch InnerException As Exception
            Throw New Exception("Problem encountered exporting license info. [Export()] ", InnerException)
        End Try
        Return FullPathFileName
    End Function
    Public Shared Function GetChecksum(ByVal TargetFileFullPathName As String) As String
        Try
            ' Using closes the stream before returning, and Export relies on this to rename the
            ' file right after hashing. BitConverter returns the hash bytes as dash-separated
            ' uppercase hex pairs; removing the dashes leaves 64 hex characters.
            Using FileStreamObject As FileStream = File.OpenRead(TargetFileFullPathName)
                Dim sha As New SHA256Managed()
                Dim checksum() As Byte = sha.ComputeHash(FileStreamObject)
                Return BitConverter.ToString(checksum).Replace("-", String.Empty)
            End Using
        Catch InnerException As Exception
            Throw New Exception("GetChecksum() ", InnerException)
        End Try
    End Function
End Class
