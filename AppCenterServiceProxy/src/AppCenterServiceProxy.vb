Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.IO
Imports System.ServiceModel
Imports CSVLibrary
Imports System.ComponentModel
Imports System.Collections.ObjectModel

''' <summary>
''' Wraps a remote license and login service in a bindable client object, and keeps copies of the
''' licenses and the signed-in login in files on this computer. Each service-facing method opens its
''' own service client and makes one or a few calls. It converts results through
''' License.LoadFromServiceLicense or Login.LoadFromServiceLogin, closes the client in a Finally
''' block, and rethrows failures as new exceptions. When built to persist, the proxy creates the
''' data-store paths first and then reloads both stores from disk; ActivateLicensesByKeys and
''' AuthenticateLogin refill the stores from the service and write them back. IsBaseLicensed and
''' LicensedBaseSerialNumbers read only the local license store, so they answer from whatever the
''' last activation saved, while IsBaseCSVLicensed reads a checksum-named CSV file in the same
''' folder. Replacing any of the three stores through its property raises PropertyChanged, including
''' when a file load swaps in a new store object.
''' </summary>
Public Class AppCenterServiceProxy
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Raised by OnPropertyChanged from the three store setters with the property name as a string,
    ''' so bound views must use those exact names.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public, so callers can also raise change notifications; nothing checks that PropertyName
    ''' names a real property.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Backing field for the license store. The constructor writes this field directly, so the
    ''' first store is set without raising PropertyChanged; later replacements through the property
    ''' do raise it.
    ''' </summary>
    Private _LocalLicenseDatastore As LicenseDataStore
    ''' <summary>
    ''' Read by every local licensing check and replaced wholesale by DeserializeLicenseDataStore.
    ''' ActivateLicensesByKeys changes its Licenses list in place instead, which raises no event
    ''' from this property.
    ''' </summary>
    Public Property LocalLicenseDatastore() As LicenseDataStore
        Get
            Return _LocalLicenseDatastore
        End Get
        Set(ByVal value As LicenseDataStore)
            _LocalLicenseDatastore = value

            OnPropertyChanged("LocalLicenseDatastore")

        End Set

    End Property

    ''' <summary>
    ''' Backing field for the login store; like the license field, the constructor assigns it
    ''' directly without notification.
    ''' </summary>
    Private _LocalLoginDatastore As LoginDataStore
    ''' <summary>
    ''' AuthenticateLogin replaces its contents with one confirmed login, and the
    ''' IsAuthenticatedLoginOnThisComputer overloads read its Logins collection.
    ''' </summary>
    Public Property LocalLoginDatastore() As LoginDataStore
        Get
            Return _LocalLoginDatastore
        End Get
        Set(ByVal value As LoginDataStore)
            _LocalLoginDatastore = value

            OnPropertyChanged("LocalLoginDatastore")

        End Set

    End Property

    ''' <summary>
    ''' Backing field behind the underscore-prefixed property. The constructor assigns through that
    ''' property, so creating the event log store does raise PropertyChanged.
    ''' </summary>
    Private __LocalEventLogEntryDatastore As EventLogEntryDatastore
    Public Property _LocalEventLogEntryDatastore() As EventLogEntryDatastore
        Get
            Return __LocalEventLogEntryDatastore
        End Get
        Set(ByVal value As EventLogEntryDatastore)
            __LocalEventLogEntryDatastore = value

            ' The raised name keeps the leading underscore so that it matches the property name
            ' exactly.
            OnPropertyChanged("_LocalEventLogEntryDatastore")

        End Set

    End Property

    ''' <summary>
    ''' Folder for the license file, the login file and the CSV license files. Only
    ''' CreateDataStorePath sets it, and only when persisting; otherwise it stays Nothing.
    ''' </summary>
    Private LicenseDataStorePath As String
    ''' <summary>
    ''' Full path of the binary license file in the documents folder; DeserializeLicenseDataStore
    ''' tries this before the legacy copy.
    ''' </summary>
    Private LicenseDataStoreFileFullPathName As String
    ''' <summary>
    ''' File name shared by the current and legacy locations; the content written there is
    ''' BinaryFormatter output whatever the extension says.
    ''' </summary>
    Private LicenseDataStoreFileName As String = "Licenses_v1.1.xml"
    ''' <summary>
    ''' Common application-data folder that receives a second copy of the license store and export
    ''' on each save.
    ''' </summary>
    Private LicenseLegacyDataStorePath As String
    Private LicenseLegacyDataStoreFileFullPathName As String
    Private LoginDataStorePath As String
    ''' <summary>
    ''' Built from LicenseDataStorePath rather than a login folder of its own, so the login and
    ''' license files sit side by side.
    ''' </summary>
    Private LoginDataStoreFileFullPathName As String
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Joined to LicenseDataStorePath by CreateDataStorePath; unlike the license file, the login
    ''' file has no legacy copy.
    ''' </summary>
    Private LoginDataStoreFileName As String = "Logins_v1.1.xml"

    ''' <summary>
    ''' PersistOnThisComputerParameter chooses between a disk-backed proxy and a memory-only one; in
    ''' memory-only mode no paths are built and no files are read or written.
    ''' </summary>
    Sub New(ByVal PersistOnThisComputerParameter As Boolean)

        Try
            ' The stores must exist before CreateDataStorePath because it reads
            ' LocalLicenseDatastore.PersistOnThisComputer, and the paths must exist before either
            ' Deserialize call opens a file.
            If (PersistOnThisComputerParameter = True) Then
                _LocalLicenseDatastore = New LicenseDataStore(True)
                _LocalLoginDatastore = New LoginDataStore(True)
                _LocalEventLogEntryDatastore = New EventLogEntryDatastore(True)
                CreateDataStorePath()
                ' A saved store replaces the empty one created above; if no file exists the empty
                ' store stays in place.
                DeserializeLicenseDataStore()
                DeserializeLoginDataStore()
            Else
                ' The False flag is what later makes the Serialize and Deserialize methods skip
                ' all file work.
                _LocalLicenseDatastore = New LicenseDataStore(False)
                _LocalLoginDatastore = New LoginDataStore(False)
                _LocalEventLogEntryDatastore = New EventLogEntryDatastore(False)
            End If
        Catch ex As Exception
            ' Any failure, including an unreadable store file, leaves the constructor as one
            ' flattened exception, so no half-built proxy is returned.
            HandleException(ex)
        End Try

    End Sub

#Region "General Methods"
    ''' <summary>
    ''' Collects the message of the exception and of each nested InnerException, outermost first,
    ''' each followed by a line break, and throws one new Exception carrying that text. For an outer
    ''' message "A" wrapping "B", the thrown message is "A", CRLF, "B", CRLF. The original exception
    ''' is not attached as inner. Because this always throws, Catch blocks that call it never fall
    ''' through to code after the Try.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As Exception)
        Dim CurrentException As Exception = TargetException
        Dim ExceptionList As String = ""

        While CurrentException IsNot Nothing
            ExceptionList = ExceptionList + CurrentException.Message + vbCrLf
            CurrentException = CurrentException.InnerException
        End While

        Throw New Exception(ExceptionList)
    End Sub

    ''' <summary>
    ''' Sends TargetValue to the service and returns the service's reply, as a connectivity check. A
    ''' failed call throws through HandleException instead of returning the placeholder.
    ''' </summary>
    Public Function LoopbackTest(ByVal TargetValue As String) As String
        Dim ReturnValue As String = "<no value returned from service>"
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient
        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnValue = ServiceClient.LoopbackTest(TargetValue)
        Catch ex As Exception
            HandleException(ex)
        Finally
            ' The client variable is still Nothing if its constructor threw, so Close is called
            ' only on a client that was created; every service method here repeats this guard.
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

#End Region

#Region "Methods associated with License Collection"
    ''' <summary>
    ''' Asks the service to create a license for a base serial number and returns it converted to
    ''' the local License type. Nothing is added to the local store or saved.
    ''' </summary>
    Public Function CreateLicense(ByVal TargetBaseSerialNumber As String) As License
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Dim ReturnLicense As New License
            ' The Finally block closes the client after this return value has been computed.
            ReturnLicense.LoadFromServiceLicense(ServiceClient.CreateLicense(TargetBaseSerialNumber))
            Return ReturnLicense

        Catch ex As Exception
            HandleException(ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns a list with exactly one entry, the converted result of a single GetLicense call; a
    ''' lookup failure is wrapped with a message naming this method.
    ''' </summary>
    Public Function GetLicensesForGivenKey(ByVal TargetLicenseKey As String) As BindingList(Of License)
        Dim ReturnLicensesForGivenKey As New BindingList(Of License)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Dim ReturnLicense As New License
            ReturnLicense.LoadFromServiceLicense(ServiceClient.GetLicense(TargetLicenseKey))
            ReturnLicensesForGivenKey.Add(ReturnLicense)
        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up licenses. [GetLicensesForGivenKey()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnLicensesForGivenKey
    End Function

    ''' <summary>
    ''' Uses two clients: GetLicenseKeysFromService opens its own to find the keys, then this
    ''' method's client fetches each license by key. A serial number with no keys gives an empty
    ''' list.
    ''' </summary>
    Public Function GetLicensesForGivenBaseSerialNumber(ByVal TargetBaseSerialNumber As String) As BindingList(Of License)
        Dim ReturnLicensesForGivenBaseSerialNumber As New BindingList(Of License)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try

            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient

            ' The helper takes a list, so the single serial number is wrapped in a one-item list.
            Dim TargetBaseSerialNumberList As New BindingList(Of String)
            TargetBaseSerialNumberList.Add(TargetBaseSerialNumber)

            ' Keys come back in service order, and a license is fetched for each key in turn.
            For Each SingleLicenseKey As String In GetLicenseKeysFromService(TargetBaseSerialNumberList)

                Dim ReturnLicense As New License
                ReturnLicense.LoadFromServiceLicense(ServiceClient.GetLicense(SingleLicenseKey))
                ReturnLicensesForGivenBaseSerialNumber.Add(ReturnLicense)

            Next

        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up licenses. [GetLicensesForGivenBaseSerialNumber()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnLicensesForGivenBaseSerialNumber
    End Function

    ''' <summary>
    ''' Fetches the active key list from the service, then makes one GetLicense call per key. Three
    ''' keys returned means one key lookup plus three license lookups, spread over two clients.
    ''' </summary>
    Public Function GetLicensesActiveAsOfDate(ByVal TargetDate As Date) As BindingList(Of License)
        Dim ReturnLicensesActiveAsOfDate As New BindingList(Of License)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient

            For Each SingleLicenseKey As String In GetLicenseKeysActiveAsOfDateFromService(TargetDate)

                Dim ReturnLicense As New License
                ReturnLicense.LoadFromServiceLicense(ServiceClient.GetLicense(SingleLicenseKey))
                ReturnLicensesActiveAsOfDate.Add(ReturnLicense)

            Next

        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up licenses. [GetLicenseKeysActiveAsOfDate()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnLicensesActiveAsOfDate
    End Function

    ''' <summary>
    ''' Same key-then-license pattern as GetLicensesActiveAsOfDate, with the keys selected by tag on
    ''' the service.
    ''' </summary>
    Public Function GetLicensesForGivenTag(ByVal TargetTag As String) As BindingList(Of License)
        Dim ReturnLicensesForGivenTag As New BindingList(Of License)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient

            For Each SingleLicenseKey As String In GetLicenseKeysForGivenTagFromService(TargetTag)

                Dim ReturnLicense As New License
                ReturnLicense.LoadFromServiceLicense(ServiceClient.GetLicense(SingleLicenseKey))
                ReturnLicensesForGivenTag.Add(ReturnLicense)

            Next

        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up licenses. [GetLicensesForGivenTag()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnLicensesForGivenTag
    End Function

    ''' <summary>
    ''' Sends the new expiration date for one license key to the service. Only the remote license
    ''' changes; the local store keeps its old date until the next activation reloads it.
    ''' </summary>
    Public Function SetExpirationDate(ByVal TargetLicenseKey As String, ByVal TargetDate As Date) As DateTime
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Dim ReturnDate As DateTime = ServiceClient.SetExpirationDate(TargetLicenseKey, TargetDate)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [TargetDate()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return TargetDate
    End Function

    ''' <summary>
    ''' Returns whatever the service sends back for the tag update; the local store is not touched.
    ''' </summary>
    Public Function SetTag(ByVal TargetLicenseKey As String, ByVal TagValue As String) As String
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Return ServiceClient.SetTag(TargetLicenseKey, TagValue)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [SetTag()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the service's Boolean result. Failures throw rather than return False.
    ''' </summary>
    Public Function MakeFullLicense(ByVal TargetLicenseKey As String) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnValue = ServiceClient.MakeFullLicense(TargetLicenseKey)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [MakeFullLicense()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Local checks see the deactivation only after ActivateLicensesByKeys reloads the license,
    ''' because IsBaseLicensed reads LicenseState from the local copy.
    ''' </summary>
    Public Function DeactivateLicense(ByVal TargetLicenseKey As String) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnValue = ServiceClient.DeactivateLicense(TargetLicenseKey)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [MakeFullLicense()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Only positive counts reach the service. For zero or a negative number no call is made and
    ''' the function ends without a Return, so it yields the Integer default of 0.
    ''' </summary>
    Public Function AddCredits(ByVal TargetLicenseKey As String, ByVal NumberOfCreditsToAdd As Integer) As Integer
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient

            If NumberOfCreditsToAdd > 0 Then
                Return ServiceClient.AddCredits(TargetLicenseKey, NumberOfCreditsToAdd)
            End If

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [AddCredits()] ", ex)
        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' ReturnValue starts as the Boolean default False and holds the service result after a
    ''' successful call.
    ''' </summary>
    Public Function AddBase(ByVal TargetLicenseKey As String, ByVal TargetBaseSerialNumber As String) As Boolean
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient
        Dim ReturnValue As Boolean

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnValue = ServiceClient.AddBase(TargetLicenseKey, TargetBaseSerialNumber)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [AddBase()] ", ex)


        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' The service result is returned directly from inside the Try; the Finally block still closes
    ''' the client afterwards.
    ''' </summary>
    Public Function RemoveBase(ByVal TargetLicenseKey As String, ByVal TargetBaseSerialNumber As String) As Boolean
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Return ServiceClient.RemoveBase(TargetLicenseKey, TargetBaseSerialNumber)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [RemoveBase()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The app identifier enumeration value is passed straight to the service call without
    ''' conversion.
    ''' </summary>
    Public Function AddApp(ByVal TargetLicenseKey As String, ByVal TargetAppID As AppIdentifier.AppIDEnumeration) As Boolean
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient
        Dim ReturnValue As Boolean

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnValue = ServiceClient.AddApp(TargetLicenseKey, TargetAppID)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [AddApp()] ", ex)


        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Counterpart of AddApp; as with AddApp, the local store is not updated.
    ''' </summary>
    Public Function RemoveApp(ByVal TargetLicenseKey As String, ByVal TargetAppID As AppIdentifier.AppIDEnumeration) As Boolean
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Return ServiceClient.RemoveApp(TargetLicenseKey, TargetAppID)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered updating license. [RemoveApp()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Function

#End Region

#Region "Methods associated with Local Collection"

    ''' <summary>
    ''' Refreshes the local store from two sources: the keys the service holds for the given base
    ''' serial numbers, plus the keys already in the local store. Previously activated licenses are
    ''' therefore fetched again rather than dropped. The combined list may hold duplicates, which
    ''' ActivateLicensesByKeys removes.
    ''' </summary>
    Public Sub ActivateLicenses(ByVal TargetBaseSerialNumbers As BindingList(Of String))
        Try
            Dim LicenseKeysList As New BindingList(Of String)
            For Each SingleLicenseKey As String In GetLicenseKeysFromService(TargetBaseSerialNumbers)
                LicenseKeysList.Add(SingleLicenseKey)
            Next

            ' Local keys must be read here, before ActivateLicensesByKeys clears the store.
            For Each SingleLicenseKey As String In GetLicenseKeysFromLocalDataStore()
                LicenseKeysList.Add(SingleLicenseKey)
            Next

            ActivateLicensesByKeys(LicenseKeysList)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered activating licenses. [ActivateLicenses()] ", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the local license store from the service for the given keys and saves it. The store
    ''' is cleared first, and each distinct key is fetched once. Keys for which the service returns
    ''' Nothing are left out, and SerializeLicenseDataStore runs after the loop. Keys K1, K2, K1
    ''' give two GetLicense calls and at most two stored licenses.
    ''' </summary>
    Public Sub ActivateLicensesByKeys(ByVal TargetLicenseKeys As BindingList(Of String))
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient

            Dim LocalLicense As License
            Dim ServiceLicense As AppCenterServiceReference.License
            Dim ServiceLicensekeyList As New BindingList(Of String)

            ' Cleared before any lookup. If a service call fails partway, the in-memory list holds
            ' only the licenses fetched so far, while the files keep the last saved set, because
            ' saving happens only after the loop.
            LocalLicenseDatastore.Licenses.Clear()

            ' A Nothing list leaves the store cleared in memory and skips the save.
            If TargetLicenseKeys IsNot Nothing Then
                For Each SingleLicenseKey As String In TargetLicenseKeys

                    ' ServiceLicensekeyList records the keys already fetched, so each key gets one
                    ' lookup even when it appears several times.
                    If Not ServiceLicensekeyList.Contains(SingleLicenseKey) Then
                        ServiceLicensekeyList.Add(SingleLicenseKey)

                        ServiceLicense = ServiceClient.GetLicense(SingleLicenseKey)
                        ' A key the service does not resolve is skipped silently rather than
                        ' failing the activation.
                        If ServiceLicense IsNot Nothing Then
                            LocalLicense = New License
                            LocalLicense.LoadFromServiceLicense(ServiceLicense)
                            LocalLicenseDatastore.Licenses.Add(LocalLicense)
                        End If
                    End If
                Next
                ' Runs even when the key list was empty, which writes an empty store to disk.
                SerializeLicenseDataStore()
            End If

        Catch ex As Exception

            Throw New System.Exception("Problem encountered activating licenses. [ActivateLicensesByKeys()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the local store. A base is licensed when any license meets all four tests: it is
    ''' not Deactivated, it has not expired as of TargetDate, it covers the app and it lists the
    ''' base serial number. The loop does not stop at the first match. The expiration test is
    ''' inclusive, so a license expiring exactly at TargetDate still counts, and the serial number
    ''' must match exactly through Contains.
    ''' </summary>
    Public Function IsBaseLicensed(ByVal TargetBaseIdentifier As String, ByVal TargetAppIdentifier As AppIdentifier, ByVal TargetDate As Date) As Boolean
        Dim IsBaseLicensedValue As Boolean
        IsBaseLicensedValue = False

        Try
            For Each SingleLicense In LocalLicenseDatastore.Licenses
                If SingleLicense.LicenseState <> AppCenterServiceReference.License.LicenseStateEnumeration.Deactivated Then
                    If TargetDate <= SingleLicense.ExpirationDate Then
                        If SingleLicense.ContainsApp(TargetAppIdentifier.AppID) = True Then
                            If SingleLicense.BaseSerialNumbers.Contains(TargetBaseIdentifier) = True Then
                                IsBaseLicensedValue = True
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception

            Throw New System.Exception("Unable to determine license status. [IsBaseLicensed()] ", ex)

        End Try
        Return IsBaseLicensedValue
    End Function

    ''' <summary>
    ''' Collects, without duplicates and in first-seen order, every base serial number on local
    ''' licenses that cover TargetAppID and have not expired by TargetDate. LicenseState is not
    ''' checked here. Licenses listing A, B and B, C for the app give A, B, C.
    ''' </summary>
    Public Function LicensedBaseSerialNumbers(ByVal TargetAppID As AppIdentifier.AppIDEnumeration, ByVal TargetDate As Date) As List(Of String)
        Dim LicensedBaseSerialNumberList As List(Of String)

        Try
            LicensedBaseSerialNumberList = New List(Of String)

            For Each SingleLicense In LocalLicenseDatastore.Licenses
                If TargetDate <= SingleLicense.ExpirationDate Then
                    If SingleLicense.ContainsApp(TargetAppID) Then
                        For Each SingleBaseSerialNumber In SingleLicense.BaseSerialNumbers
                            If LicensedBaseSerialNumberList.Contains(SingleBaseSerialNumber) = False Then
                                LicensedBaseSerialNumberList.Add(SingleBaseSerialNumber)
                            End If
                        Next
                    End If
                End If
            Next

        Catch ex As Exception

            Throw New System.Exception("Unable to get list of licensed base serial numbers. [LicensedBaseSerialNumbers()] ", ex)

        End Try
        Return LicensedBaseSerialNumberList
    End Function

    ''' <summary>
    ''' Answers the same question as IsBaseLicensed, but from a CSV file in LicenseDataStorePath
    ''' instead of the binary store. The first file matching the name pattern is used, and its full
    ''' path must contain the checksum that LicenseDataStore.GetChecksum returns for it, otherwise
    ''' the call throws.
    ''' </summary>
    Public Function IsBaseCSVLicensed(ByVal TargetBaseIdentifier As String, ByVal TargetAppIdentifier As AppIdentifier, ByVal TargetDate As Date) As Boolean
        Dim IsBaseLicensedValue As Boolean = False

        Try

            Dim ComputedCheckSum As String
            Dim CSVLicenseFiles As ReadOnlyCollection(Of String)
            Dim TargetFile As New CSVFile
            Dim TargetFileFullPathName As String = ""

            ' Only the top level of the license folder is searched.
            CSVLicenseFiles = My.Computer.FileSystem.GetFiles(LicenseDataStorePath, FileIO.SearchOption.SearchTopLevelOnly, "3PL*.csv")
            If CSVLicenseFiles.Count > 0 Then
                If CSVLicenseFiles.Count > 1 Then
                    TargetFileFullPathName = CSVLicenseFiles(0)
                Else
                    TargetFileFullPathName = CSVLicenseFiles(0)
                End If
            End If
            ' The checksum is looked for inside the path string itself, so the check fails if the
            ' file is renamed or if its checksum changes.
            ComputedCheckSum = LicenseDataStore.GetChecksum(TargetFileFullPathName)

            ' A mismatch throws, and the outer Catch wraps it with this method's message.
            If TargetFileFullPathName.Contains(ComputedCheckSum) = False Then
                Throw New Exception("CheckSum inconsistency.  License fie has been altered.")
            End If

            TargetFile.Path = LicenseDataStorePath
            ' CSVFile takes the folder and the file name separately; the name is everything after
            ' the last backslash.
            TargetFile.FileName = TargetFileFullPathName.Substring(TargetFileFullPathName.LastIndexOf("\") + 1)

            TargetFile.LoadRecordsFromFile(False)

            For Each Line As String In TargetFile.Records
                ' Split on plain commas, so a field containing a comma gives more than three parts
                ' and the record is skipped. A valid record holds a base identifier, a numeric app
                ' ID and an expiration date, such as B1 and 4 and a date. It matches when AppID
                ' equals 4, TargetDate is on or before the date, and the identifier equals B1. A
                ' date that CDate cannot parse makes the whole call throw.
                Dim CSVFields() As String = Split(Line, ",")
                'Confirm that the record has the correct number of fields
                If CSVFields.Count = 3 Then
                    'Determine whether the expiration date is greater than 
                    If TargetDate <= CDate(CSVFields(2)) Then
                        'Determine whether the baseserialnumber/serialnumber is correct
                        If CSVFields(1) = CInt(TargetAppIdentifier.AppID) Then
                            ' Base identifiers match case-insensitively here, unlike the exact
                            ' Contains test in IsBaseLicensed.
                            If CSVFields(0).ToUpper = TargetBaseIdentifier.ToUpper Then
                                ' One matching record is enough; later records cannot set the flag
                                ' back to False.
                                IsBaseLicensedValue = True
                            End If
                        End If
                    End If
                Else
                    'Silently ignore improper record
                End If
            Next

        Catch ex As Exception

            Throw New Exception("Unable to determine license status. [IsBaseCSVLicensed()] ", ex)

        End Try

        Return IsBaseLicensedValue
    End Function

    ''' <summary>
    ''' Builds the current and legacy folder paths plus the license and login file paths, and
    ''' creates both folders if they are missing. Runs only when the license store persists, so in
    ''' memory-only mode every path stays Nothing.
    ''' </summary>
    Private Sub CreateDataStorePath()
        Try

            If LocalLicenseDatastore.PersistOnThisComputer Then
                ' Current location under the user's documents folder; both the license and login
                ' files go here.
                LicenseDataStorePath = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Dorravo\Common"
                LicenseDataStoreFileFullPathName = LicenseDataStorePath + "\" + LicenseDataStoreFileName
                LoginDataStoreFileFullPathName = LicenseDataStorePath + "\" + LoginDataStoreFileName

                ' Creating the folder here means File.Create in the Serialize methods never meets
                ' a missing directory.
                If My.Computer.FileSystem.DirectoryExists(LicenseDataStorePath) = False Then
                    My.Computer.FileSystem.CreateDirectory(LicenseDataStorePath)
                End If

                ' Legacy location under the machine-wide common application data folder; only the
                ' license file is copied here.
                LicenseLegacyDataStorePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\Dorravo\Common"
                LicenseLegacyDataStoreFileFullPathName = LicenseLegacyDataStorePath + "\" + LicenseDataStoreFileName

                If My.Computer.FileSystem.DirectoryExists(LicenseLegacyDataStorePath) = False Then
                    My.Computer.FileSystem.CreateDirectory(LicenseLegacyDataStorePath)
                End If

            End If

        Catch ex As Exception

            Throw New System.Exception("Unable to create local data store for License. [CreateDataStorePath()] ", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Writes the license store with BinaryFormatter to both the current and legacy paths, deleting
    ''' each existing file first. It then sends matching CSV files in both folders to the recycle
    ''' bin and calls Export for each folder. A failing step throws; True comes back only when every
    ''' step ran, and False when persistence is off.
    ''' </summary>
    Private Function SerializeLicenseDataStore() As Boolean
        Dim ReturnValue As Boolean = False

        Try

            If LocalLicenseDatastore.PersistOnThisComputer Then
                ' Deleted first so File.Create starts from an empty file.
                If My.Computer.FileSystem.FileExists(LicenseDataStoreFileFullPathName) Then My.Computer.FileSystem.DeleteFile(LicenseDataStoreFileFullPathName)
                If My.Computer.FileSystem.FileExists(LicenseLegacyDataStoreFileFullPathName) Then My.Computer.FileSystem.DeleteFile(LicenseLegacyDataStoreFileFullPathName)

                Dim LicensesFilestream As Stream = File.Create(LicenseDataStoreFileFullPathName)
                ' A fresh formatter is used for each file; both files hold the same serialized
                ' store.
                Dim LicensesSerializerFormatter As New BinaryFormatter
                LicensesSerializerFormatter.Serialize(LicensesFilestream, LocalLicenseDatastore)
                LicensesFilestream.Close()

                LicensesFilestream = File.Create(LicenseLegacyDataStoreFileFullPathName)
                LicensesSerializerFormatter = New BinaryFormatter
                LicensesSerializerFormatter.Serialize(LicensesFilestream, LocalLicenseDatastore)
                LicensesFilestream.Close()

                ReturnValue = True

                Dim OldCSVLicenseFiles As ReadOnlyCollection(Of String)
                ' Old files matching the CSV pattern are cleared from both folders before Export
                ' runs on them.
                OldCSVLicenseFiles = My.Computer.FileSystem.GetFiles(LicenseDataStorePath, FileIO.SearchOption.SearchTopLevelOnly, "3PL*.csv")

                For Each File As String In OldCSVLicenseFiles
                    ' SendToRecycleBin routes the deletion through the shell, and OnlyErrorDialogs
                    ' shows a dialog only when a deletion fails.
                    If My.Computer.FileSystem.FileExists(File) Then My.Computer.FileSystem.DeleteFile(File, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Next

                OldCSVLicenseFiles = My.Computer.FileSystem.GetFiles(LicenseLegacyDataStorePath, FileIO.SearchOption.SearchTopLevelOnly, "3PL*.csv")

                For Each File As String In OldCSVLicenseFiles
                    If My.Computer.FileSystem.FileExists(File) Then My.Computer.FileSystem.DeleteFile(File, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Next

                ' Export receives each folder path in turn, current first, after both binary
                ' copies are written.
                LocalLicenseDatastore.Export(LicenseDataStorePath)
                LocalLicenseDatastore.Export(LicenseLegacyDataStorePath)

            End If

        Catch ex As Exception

            Throw New System.Exception("Unable to (local) store License information. [SerializeLicenseDataStore()] ", ex)

        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Replaces the license store from the current file if it exists, otherwise from the legacy
    ''' copy; if neither exists the present store is kept. Assigning through the property raises
    ''' PropertyChanged. Returns True whenever no exception occurs, including in memory-only mode.
    ''' </summary>
    Private Function DeserializeLicenseDataStore() As Boolean
        Dim ReturnValue As Boolean = False
        Dim LicensesFilestream As Stream
        Dim LicensesSerializerFormatter As BinaryFormatter

        Try

            If LocalLicenseDatastore.PersistOnThisComputer Then

                If File.Exists(LicenseDataStoreFileFullPathName) Then
                    LicensesFilestream = File.OpenRead(LicenseDataStoreFileFullPathName)
                    LicensesSerializerFormatter = New BinaryFormatter
                    ' The deserialized object, with its own PersistOnThisComputer value, becomes
                    ' the store that later checks and saves read.
                    LocalLicenseDatastore = CType(LicensesSerializerFormatter.Deserialize(LicensesFilestream), LicenseDataStore)
                    LicensesFilestream.Close()
                ElseIf File.Exists(LicenseLegacyDataStoreFileFullPathName) Then
                    LicensesFilestream = File.OpenRead(LicenseLegacyDataStoreFileFullPathName)
                    LicensesSerializerFormatter = New BinaryFormatter
                    LocalLicenseDatastore = CType(LicensesSerializerFormatter.Deserialize(LicensesFilestream), LicenseDataStore)
                    LicensesFilestream.Close()
                End If


            Else
                'Take no action
            End If

            ReturnValue = True

        Catch ex As Exception

            Throw New System.Exception("Unable to retrieve (local) License information. [DeserializeLicenseDataStore()] ", ex)

        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Writes the login store with BinaryFormatter to the single login path, deleting any old file
    ''' first; in this class only AuthenticateLogin calls it.
    ''' </summary>
    Private Function SerializeLoginDataStore() As Boolean
        Dim ReturnValue As Boolean = False

        Try

            If LocalLoginDatastore.PersistOnThisComputer Then

                If My.Computer.FileSystem.FileExists(LoginDataStoreFileFullPathName) Then My.Computer.FileSystem.DeleteFile(LoginDataStoreFileFullPathName)

                Dim LoginsFilestream As Stream = File.Create(LoginDataStoreFileFullPathName)
                Dim LoginsSerializerFormatter As New BinaryFormatter
                LoginsSerializerFormatter.Serialize(LoginsFilestream, LocalLoginDatastore)
                LoginsFilestream.Close()

                ReturnValue = True
            End If

        Catch ex As Exception

            Throw New System.Exception("Unable to store Login information. [SerializeLoginDataStore()] ", ex)

        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Loads the login store if its file exists. The inner Finally closes the stream even when
    ''' deserialization fails, and the outer Catch then wraps the error.
    ''' </summary>
    Private Function DeserializeLoginDataStore() As Boolean
        Dim ReturnValue As Boolean = False
        Dim LoginFilestream As Stream
        Dim LoginSerializerFormatter As BinaryFormatter

        Try

            If LocalLoginDatastore.PersistOnThisComputer Then

                If File.Exists(LoginDataStoreFileFullPathName) Then
                    LoginFilestream = File.OpenRead(LoginDataStoreFileFullPathName)
                    Try
                        LoginSerializerFormatter = New BinaryFormatter
                        ' Assigned through the property, so PropertyChanged is raised for
                        ' LocalLoginDatastore.
                        LocalLoginDatastore = CType(LoginSerializerFormatter.Deserialize(LoginFilestream), LoginDataStore)
                    Finally
                        LoginFilestream.Close()
                    End Try
                End If


            Else
                'Take no action
            End If

            ReturnValue = True

        Catch ex As Exception

            Throw New System.Exception("Unable to retrieve Login information. [DeserializeLoginDataStore()] ", ex)

        End Try
        Return ReturnValue


    End Function

#End Region

#Region "Methods that synchronize LocalCollection with Service Collection"

    ''' <summary>
    ''' Joins, per base serial number and in input order, the keys the service returns, so a key
    ''' shared by two serial numbers appears twice. An empty input list makes no lookups; the client
    ''' is only opened and closed.
    ''' </summary>
    Private Function GetLicenseKeysFromService(ByVal TargetBaseSerialNumbers As BindingList(Of String)) As BindingList(Of String)
        Dim ReturnValue As New BindingList(Of String)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient

            For Each SingleBaseSerialNumber As String In TargetBaseSerialNumbers
                Dim ServiceBindingList As BindingList(Of String) = ServiceClient.GetLicenseKeysForGivenBaseSerialNumber(SingleBaseSerialNumber)
                For Each Item As String In ServiceBindingList
                    ReturnValue.Add(Item)
                Next
            Next

        Catch ex As Exception

            Throw New System.Exception("Problem encountered retrieving license keys. [GetLicenseKeysFromService()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Copies the service's key list into a new BindingList that the caller owns.
    ''' </summary>
    Private Function GetLicenseKeysActiveAsOfDateFromService(ByVal TargetDate As Date) As BindingList(Of String)
        Dim ReturnValue As New BindingList(Of String)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Dim ServiceBindingList As BindingList(Of String) = ServiceClient.GetLicenseKeysActiveAsOfDate(TargetDate)
            For Each Item As String In ServiceBindingList
                ReturnValue.Add(Item)
            Next

        Catch ex As Exception

            Throw New System.Exception("Problem encountered retrieving license keys. [GetLicenseKeysActiveAsOfDateFromService()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same copy pattern as the date lookup, with the keys selected by tag.
    ''' </summary>
    Private Function GetLicenseKeysForGivenTagFromService(ByVal TargetTag As String) As BindingList(Of String)
        Dim ReturnValue As New BindingList(Of String)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Dim ServiceBindingList As BindingList(Of String) = ServiceClient.GetLicenseKeysForGivenTag(TargetTag)
            For Each Item As String In ServiceBindingList
                ReturnValue.Add(Item)
            Next

        Catch ex As Exception

            Throw New System.Exception("Problem encountered retrieving license keys. [GetLicenseKeysForGivenTagFromService()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Snapshot of the local store's keys in store order; ActivateLicenses reads it before the
    ''' store is cleared.
    ''' </summary>
    Private Function GetLicenseKeysFromLocalDataStore() As BindingList(Of String)
        Dim ReturnValue As New BindingList(Of String)

        Try

            For Each SingleLicense As License In LocalLicenseDatastore.Licenses
                ReturnValue.Add(SingleLicense.LicenseKey)
            Next

        Catch ex As Exception

            Throw New System.Exception("Problem encountered retrieing license keys. [GetLicenseKeysFromLocalDataStore()] ", ex)

        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Forwards the archive request and returns the service's result text; no local data changes.
    ''' </summary>
    Public Function ArchiveLicenses() As String
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient
        Dim NumberArchived As String = ""

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            NumberArchived = ServiceClient.ArchiveLicenses()

        Catch ex As Exception

            Throw New System.Exception("Problem encountered retrieving license keys. [GetLicenseKeysForGivenTagFromService()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return NumberArchived
    End Function

#End Region

#Region "Methods asscociated with Login Collection"

    ''' <summary>
    ''' Returns a one-item list holding the login the service finds for the key; failures throw
    ''' instead of returning an empty list.
    ''' </summary>
    Public Function GetLoginsForGivenKey(ByVal TargetLoginKey As String) As BindingList(Of Login)
        Dim ReturnLoginsForGivenKey As New BindingList(Of Login)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            Dim ReturnLogin As New Login
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnLogin.LoadFromServiceLogin(ServiceClient.GetLoginForGivenKey(TargetLoginKey))
            ReturnLoginsForGivenKey.Add(ReturnLogin)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up Logins. [GetLoginsForGivenKey()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnLoginsForGivenKey
    End Function

    ''' <summary>
    ''' Same one-item pattern as GetLoginsForGivenKey, looked up by email address.
    ''' </summary>
    Public Function GetLoginsForGivenEmailAddress(ByVal TargetEmailAddress As String) As BindingList(Of Login)
        Dim ReturnLoginsForGivenEmailAddress As New BindingList(Of Login)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            Dim ReturnLogin As New Login
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnLogin.LoadFromServiceLogin(ServiceClient.GetLoginForGivenEmailAddress(TargetEmailAddress))
            ReturnLoginsForGivenEmailAddress.Add(ReturnLogin)

        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up Logins. [GetLoginsForGivenEmailAddress()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnLoginsForGivenEmailAddress
    End Function

    ''' <summary>
    ''' Fetches all login keys, then one login per key through GetLoginsForGivenKey, each call with
    ''' its own client, so n keys cost n+1 service calls. The first item of each one-item list is
    ''' added.
    ''' </summary>
    Public Function GetLogins() As BindingList(Of Login)
        Dim ReturnValue As BindingList(Of Login)
        Dim LoginKeys As BindingList(Of String)
        Dim LoginsForGivenKey As BindingList(Of Login)

        Try
            ReturnValue = New BindingList(Of Login)
            LoginKeys = GetLoginKeys()

            ' GetLoginKeys hands back the service's list object itself, which this check guards
            ' against being Nothing.
            If LoginKeys IsNot Nothing Then
                For Each LoginKey As String In LoginKeys
                    LoginsForGivenKey = GetLoginsForGivenKey(LoginKey)
                    If LoginsForGivenKey IsNot Nothing Then
                        ReturnValue.Add(LoginsForGivenKey.Item(0))
                    End If
                Next
            End If

        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up Logins. [GetLogins()] ", ex)

        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' The empty list created here is replaced by the list the service returns.
    ''' </summary>
    Public Function GetLoginKeys() As BindingList(Of String)
        Dim ReturnValue As New BindingList(Of String)
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnValue = ServiceClient.GetLoginKeys

        Catch ex As Exception

            Throw New System.Exception("Problem encountered looking-up Logins. [GetLoginsForGivenKey()] ", ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Sends the new login state and returns the state the service reports. On failure
    ''' HandleException throws, so no path reaches the end of the function without a value.
    ''' </summary>
    Public Function SetState(ByVal TargetLoginKey As String, ByVal TargetState As AppCenterServiceReference.Login.LoginStateEnumeration) As AppCenterServiceReference.Login.LoginStateEnumeration
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Return ServiceClient.SetState(TargetLoginKey, TargetState)

        Catch ex As Exception

            HandleException(ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Asks the service for the login state of an email address. Only a Confirmed result, followed
    ''' by a successful login lookup, replaces the local login store with that one login and saves
    ''' it. Any other state leaves the local store unchanged, and the service state is returned
    ''' either way.
    ''' </summary>
    Public Function AuthenticateLogin(ByVal TargetEmailAddress As String) As AppCenterServiceReference.Login.LoginStateEnumeration
        Dim ReturnState As AppCenterServiceReference.Login.LoginStateEnumeration
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient
        Dim TargetLogin As New Login

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            ReturnState = ServiceClient.AuthenticateLogin(TargetEmailAddress)

            If ReturnState = AppCenterServiceReference.Login.LoginStateEnumeration.Confirmed Then
                Dim ServiceLogin As AppCenterServiceReference.Login = ServiceClient.GetLoginForGivenEmailAddress(TargetEmailAddress)
                If ServiceLogin IsNot Nothing Then
                    TargetLogin.LoadFromServiceLogin(ServiceLogin)
                    ' Cleared so the store holds only the one confirmed login, which
                    ' IsAuthenticatedLoginOnThisComputer then treats as the signed-in user.
                    LocalLoginDatastore.Logins.Clear()
                    LocalLoginDatastore.Logins.Add(TargetLogin)
                    SerializeLoginDataStore()
                End If
            End If

        Catch ex As Exception

            HandleException(ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
        Return ReturnState
    End Function

    ''' <summary>
    ''' Converts the local login with ToServiceLogin, sends it for creation and converts the
    ''' service's result back; nothing is stored locally.
    ''' </summary>
    Public Function CreateLogin(ByVal TargetLogin As Login) As Login
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Dim ReturnLogin As New Login
            ReturnLogin.LoadFromServiceLogin(ServiceClient.CreateLogin(TargetLogin.ToServiceLogin))
            Return ReturnLogin

        Catch ex As Exception

            HandleException(ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the service's Boolean for sending the confirmation; errors throw through
    ''' HandleException.
    ''' </summary>
    Public Function SendConfirmationEmail(ByVal TargetLoginKey As String) As Boolean
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Return ServiceClient.SendConfirmationEmail(TargetLoginKey)

        Catch ex As Exception

            HandleException(ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends the confirmation token and converts the returned service login. The local store is not
    ''' updated, since only AuthenticateLogin writes it.
    ''' </summary>
    Public Function ConfirmLogin(ByVal ConfirmationToken As String) As Login
        Dim ServiceClient As AppCenterServiceReference.AppCenterServiceClient

        Try
            Dim ServiceLogin As AppCenterServiceReference.Login = New AppCenterServiceReference.Login
            ServiceClient = New AppCenterServiceReference.AppCenterServiceClient
            Dim ReturnLogin As New Login
            ReturnLogin.LoadFromServiceLogin(ServiceClient.ConfirmLogin(ConfirmationToken))
            Return ReturnLogin

        Catch ex As Exception

            HandleException(ex)

        Finally
            If ServiceClient IsNot Nothing Then
                ServiceClient.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' True when the local login store holds at least one login. With persistence, that login may
    ''' have been loaded from a file saved by an earlier AuthenticateLogin.
    ''' </summary>
    Public Function IsAuthenticatedLoginOnThisComputer() As Boolean
        Dim ReturnValue As Boolean = False
        Try
            If LocalLoginDatastore.Logins.Count > 0 Then
                ReturnValue = True
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Compares every locally stored login's EmailAddress with TargetEmailAddress using the =
    ''' operator; an empty store returns False without looping.
    ''' </summary>
    Public Function IsAuthenticatedLoginOnThisComputer(ByVal TargetEmailAddress As String) As Boolean
        Dim ReturnValue As Boolean = False
        Try
            If LocalLoginDatastore.Logins.Count > 0 Then
                For Each SingleLogin As Login In LocalLoginDatastore.Logins
                    If SingleLogin.EmailAddress = TargetEmailAddress Then
                        ReturnValue = True
                    End If
                Next
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
        Return ReturnValue
    End Function

#End Region

End Class
