' Four data-contract classes carry login, subscription and session-admin data to and from a
' service through data-contract serialization: Login, SubscriptionHeader, Subscription and
' SessionAdmin. Each class stores values in private backing fields and exposes them through
' DataMember properties. Each setter stores a value and calls that class's own
' RaisePropertyChanged only when it sees a change, so bound views can follow edits. Subscription
' nests SessionAdmin items, WebAppIdentifier items and child keys in BindingList collections,
' while SubscriptionHeader holds a count and plain strings instead. Each class also keeps an
' ExtensionDataObject, so members the receiving side does not recognise survive a read-then-write
' round trip.
Option Strict On
Option Explicit On



''' <summary>
''' Login carries a user's identity, contact fields, a key and a state. The DataContract Name and
''' Namespace must match what the other side of the service expects; if either changes, incoming
''' elements no longer bind to these members and the fields keep their defaults. Serializable adds a
''' second, formatter-based path. DebuggerStepThrough makes the debugger step over these accessors.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Login", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Login
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Marked NonSerialized, so the formatter-based path skips it. Only the data-contract
    ''' serializer fills and reads it, through the ExtensionData property below.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets formatter deserialization accept a payload that lacks this field without
    ''' an error. The string then stays Nothing, which is also its value before any assignment.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CompanyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private EmailAddressField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private FirstNameField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LastNameField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LoginKeyField As String
    
    ''' <summary>
    ''' Until a value is assigned or read from a payload, this holds the enumeration's zero value.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LoginStateField As LoginLoginStateEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PhoneField As String
    
    ''' <summary>
    ''' Browsable(false) hides this from property grids. Unlike the data properties, its setter
    ''' stores the value without any change check and raises no PropertyChanged.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' DataMember with no Name uses the property name as the element name, and with no Order the
    ''' serializer writes members in alphabetical order. Renaming the property therefore changes the
    ''' wire contract.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Company() As String
        Get
            Return Me.CompanyField
        End Get
        Set
            ' ReferenceEquals compares String instances, not text. Assigning Nothing over Nothing,
            ' or the same instance again, does nothing. Assigning a different instance that holds
            ' the same characters still stores it and raises PropertyChanged.
            If (Object.ReferenceEquals(Me.CompanyField, value) <> true) Then
                Me.CompanyField = value
                ' The event is raised after the field is stored, so a handler that reads Company
                ' sees the new value.
                Me.RaisePropertyChanged("Company")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property EmailAddress() As String
        Get
            Return Me.EmailAddressField
        End Get
        Set
            ' Works like the Company setter: an identical instance is ignored, but equal text in a
            ' new String instance still counts as a change.
            If (Object.ReferenceEquals(Me.EmailAddressField, value) <> true) Then
                Me.EmailAddressField = value
                Me.RaisePropertyChanged("EmailAddress")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property FirstName() As String
        Get
            Return Me.FirstNameField
        End Get
        Set
            ' Reference check as in the other string setters. Clearing the name by assigning
            ' Nothing to a non-Nothing value raises the event.
            If (Object.ReferenceEquals(Me.FirstNameField, value) <> true) Then
                Me.FirstNameField = value
                Me.RaisePropertyChanged("FirstName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property LastName() As String
        Get
            Return Me.LastNameField
        End Get
        Set
            ' Follows the same identity-based check; no trimming or validation is applied to the
            ' stored text.
            If (Object.ReferenceEquals(Me.LastNameField, value) <> true) Then
                Me.LastNameField = value
                Me.RaisePropertyChanged("LastName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property LoginKey() As String
        Get
            Return Me.LoginKeyField
        End Get
        Set
            ' The key is stored as given, with only an identity check, so an empty string and
            ' Nothing count as different values.
            If (Object.ReferenceEquals(Me.LoginKeyField, value) <> true) Then
                Me.LoginKeyField = value
                Me.RaisePropertyChanged("LoginKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property LoginState() As LoginLoginStateEnumeration
        Get
            Return Me.LoginStateField
        End Get
        Set
            ' LoginState is a value type, so Equals compares the enum values themselves.
            ' Reassigning the current state raises nothing; changing to any other value raises
            ' "LoginState" once.
            If (Me.LoginStateField.Equals(value) <> true) Then
                Me.LoginStateField = value
                Me.RaisePropertyChanged("LoginState")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Phone() As String
        Get
            Return Me.PhoneField
        End Get
        Set
            ' Uses the same identity check as the other string members; any text format for the
            ' number is left to callers.
            If (Object.ReferenceEquals(Me.PhoneField, value) <> true) Then
                Me.PhoneField = value
                Me.RaisePropertyChanged("Phone")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Handlers attached here receive the name of the single property that changed, one event per
    ''' changed setter call.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so setters are safe to call with no
    ''' subscribers. Handlers run synchronously on the setter's thread before the setter returns.
    ''' Protected access lets derived classes raise the event for their own members.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' SubscriptionHeader is a flatter subscription record. Its identifier data is a count plus a text
''' field, and its admin emails are one string, instead of the collections Subscription uses. It
''' uses the same contract namespace and the same field, property and notification pattern as Login.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SubscriptionHeader", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class SubscriptionHeader
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Excluded from formatter serialization; only the data-contract path round-trips unknown
    ''' members through this object.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AccessKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AdHocOptionsField As String
    
    ''' <summary>
    ''' A Date left unassigned or missing from the payload keeps the type's default, midnight on 1
    ''' January of year 1, rather than Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ExpirationDateField As Date
    
    ''' <summary>
    ''' Both Boolean flags default to False when absent from the incoming data.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsUserEditableField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsVerifiedField As Boolean
    
    ''' <summary>
    ''' The Integer limits default to 0 when missing. No code here enforces a range or ties them to
    ''' other members.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MaxSessionAdminsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MaxWebParticipantsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PrimaryEmailField As String
    
    ''' <summary>
    ''' One string field; this class does not split or validate it, so any list structure inside it
    ''' is the caller's to interpret.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionAdminEmailsCSVField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SubscriptionKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TagField As String
    
    ''' <summary>
    ''' Defaults to 0. Nothing here keeps it in step with WebAppIdentifiersText; each is set on its
    ''' own.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebAppIdentifiersCountField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebAppIdentifiersTextField As String
    
    ''' <summary>
    ''' Hidden from designers, and its setter always stores without raising PropertyChanged.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AccessKey() As String
        Get
            Return Me.AccessKeyField
        End Get
        Set
            ' String setter with an identity check: the same instance is ignored, and a distinct
            ' instance with equal text still raises "AccessKey".
            If (Object.ReferenceEquals(Me.AccessKeyField, value) <> true) Then
                Me.AccessKeyField = value
                Me.RaisePropertyChanged("AccessKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AdHocOptions() As String
        Get
            Return Me.AdHocOptionsField
        End Get
        Set
            ' Same identity-based change check as the other string members of this class.
            If (Object.ReferenceEquals(Me.AdHocOptionsField, value) <> true) Then
                Me.AdHocOptionsField = value
                Me.RaisePropertyChanged("AdHocOptions")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ExpirationDate() As Date
        Get
            Return Me.ExpirationDateField
        End Get
        Set
            ' Date.Equals compares the tick counts only and ignores Kind. A UTC and a local Date
            ' with equal ticks therefore count as unchanged, and no event is raised.
            If (Me.ExpirationDateField.Equals(value) <> true) Then
                Me.ExpirationDateField = value
                Me.RaisePropertyChanged("ExpirationDate")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsUserEditable() As Boolean
        Get
            Return Me.IsUserEditableField
        End Get
        Set
            ' Boolean compare by value: only a real toggle, False to True or True to False, stores
            ' and notifies.
            If (Me.IsUserEditableField.Equals(value) <> true) Then
                Me.IsUserEditableField = value
                Me.RaisePropertyChanged("IsUserEditable")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsVerified() As Boolean
        Get
            Return Me.IsVerifiedField
        End Get
        Set
            ' Same value-based toggle check as IsUserEditable.
            If (Me.IsVerifiedField.Equals(value) <> true) Then
                Me.IsVerifiedField = value
                Me.RaisePropertyChanged("IsVerified")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MaxSessionAdmins() As Integer
        Get
            Return Me.MaxSessionAdminsField
        End Get
        Set
            ' Integer compare by value. Setting 5 over 5 does nothing; setting 6 over 5 raises
            ' "MaxSessionAdmins". Negative numbers are accepted unchanged.
            If (Me.MaxSessionAdminsField.Equals(value) <> true) Then
                Me.MaxSessionAdminsField = value
                Me.RaisePropertyChanged("MaxSessionAdmins")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MaxWebParticipants() As Integer
        Get
            Return Me.MaxWebParticipantsField
        End Get
        Set
            ' Same value check as MaxSessionAdmins; no upper or lower bound is applied.
            If (Me.MaxWebParticipantsField.Equals(value) <> true) Then
                Me.MaxWebParticipantsField = value
                Me.RaisePropertyChanged("MaxWebParticipants")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PrimaryEmail() As String
        Get
            Return Me.PrimaryEmailField
        End Get
        Set
            ' Identity-based string check; the address text is stored as given.
            If (Object.ReferenceEquals(Me.PrimaryEmailField, value) <> true) Then
                Me.PrimaryEmailField = value
                Me.RaisePropertyChanged("PrimaryEmail")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionAdminEmailsCSV() As String
        Get
            Return Me.SessionAdminEmailsCSVField
        End Get
        Set
            ' The whole string is replaced as one value. Editing one entry means assigning a new
            ' string, and that raises the event.
            If (Object.ReferenceEquals(Me.SessionAdminEmailsCSVField, value) <> true) Then
                Me.SessionAdminEmailsCSVField = value
                Me.RaisePropertyChanged("SessionAdminEmailsCSV")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SubscriptionKey() As String
        Get
            Return Me.SubscriptionKeyField
        End Get
        Set
            ' Same string identity check as AccessKey.
            If (Object.ReferenceEquals(Me.SubscriptionKeyField, value) <> true) Then
                Me.SubscriptionKeyField = value
                Me.RaisePropertyChanged("SubscriptionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Tag() As String
        Get
            Return Me.TagField
        End Get
        Set
            ' Free-form string with the same identity-based change check.
            If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                Me.TagField = value
                Me.RaisePropertyChanged("Tag")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebAppIdentifiersCount() As Integer
        Get
            Return Me.WebAppIdentifiersCountField
        End Get
        Set
            ' Value compare on Integer; reassigning the current count does nothing.
            If (Me.WebAppIdentifiersCountField.Equals(value) <> true) Then
                Me.WebAppIdentifiersCountField = value
                Me.RaisePropertyChanged("WebAppIdentifiersCount")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebAppIdentifiersText() As String
        Get
            Return Me.WebAppIdentifiersTextField
        End Get
        Set
            ' Identity check as for the other strings; the text is not parsed into identifiers
            ' here.
            If (Object.ReferenceEquals(Me.WebAppIdentifiersTextField, value) <> true) Then
                Me.WebAppIdentifiersTextField = value
                Me.RaisePropertyChanged("WebAppIdentifiersText")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Same notification helper as in Login: synchronous, and a no-op without subscribers.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Subscription is the detailed subscription record. Besides the header-style fields, it holds
''' child keys, session admins and web app identifiers as BindingList collections, pending
''' additions, and a password. It uses the same contract namespace and notification pattern as the
''' other classes.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Subscription", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Subscription
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AccessKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AdHocOptionsField As String
    
    ''' <summary>
    ''' Stays Nothing when the payload omits it, so callers must check for Nothing before adding
    ''' keys.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ChildSubscriptionKeysField As System.ComponentModel.BindingList(Of String)
    
    ''' <summary>
    ''' Defaults to the minimum Date value when absent, as in SubscriptionHeader.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ExpirationDateField As Date
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsUserEditableField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsVerifiedField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MaxSessionAdminsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MaxWebParticipantsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PasswordField As String
    
    ''' <summary>
    ''' The three pending counters default to 0 and are stored without range checks.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PendingAdditionalMaxSessionsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PendingAdditionalMaxWebParticipantsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PendingAdditionalYearsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PrimaryEmailField As String
    
    ''' <summary>
    ''' Like the other collections, this is Nothing unless assigned or deserialized.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionAdminsField As System.ComponentModel.BindingList(Of SessionAdmin)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SubscriptionKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TagField As String
    
    ''' <summary>
    ''' Holds WebAppIdentifier items and follows the same Nothing-until-assigned rule as the other
    ''' lists.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebAppIdentifiersField As System.ComponentModel.BindingList(Of WebAppIdentifier)
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            ' Setter stores without notification, as in the other classes.
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AccessKey() As String
        Get
            Return Me.AccessKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.AccessKeyField, value) <> true) Then
                Me.AccessKeyField = value
                Me.RaisePropertyChanged("AccessKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AdHocOptions() As String
        Get
            Return Me.AdHocOptionsField
        End Get
        Set
            If (Object.ReferenceEquals(Me.AdHocOptionsField, value) <> true) Then
                Me.AdHocOptionsField = value
                Me.RaisePropertyChanged("AdHocOptions")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ChildSubscriptionKeys() As System.ComponentModel.BindingList(Of String)
        Get
            Return Me.ChildSubscriptionKeysField
        End Get
        Set
            ' The check compares list references. Adding or removing items inside the current list
            ' does not raise this class's PropertyChanged; only those BindingList's own
            ' ListChanged events report such edits. Replacing the list with a new instance raises
            ' "ChildSubscriptionKeys" even when the contents match.
            If (Object.ReferenceEquals(Me.ChildSubscriptionKeysField, value) <> true) Then
                Me.ChildSubscriptionKeysField = value
                Me.RaisePropertyChanged("ChildSubscriptionKeys")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ExpirationDate() As Date
        Get
            Return Me.ExpirationDateField
        End Get
        Set
            ' Date equality by ticks; a change only in Kind is not treated as a change.
            If (Me.ExpirationDateField.Equals(value) <> true) Then
                Me.ExpirationDateField = value
                Me.RaisePropertyChanged("ExpirationDate")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsUserEditable() As Boolean
        Get
            Return Me.IsUserEditableField
        End Get
        Set
            ' Value compare on Boolean; notifies only on a real toggle.
            If (Me.IsUserEditableField.Equals(value) <> true) Then
                Me.IsUserEditableField = value
                Me.RaisePropertyChanged("IsUserEditable")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsVerified() As Boolean
        Get
            Return Me.IsVerifiedField
        End Get
        Set
            ' Same toggle check as IsUserEditable.
            If (Me.IsVerifiedField.Equals(value) <> true) Then
                Me.IsVerifiedField = value
                Me.RaisePropertyChanged("IsVerified")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MaxSessionAdmins() As Integer
        Get
            Return Me.MaxSessionAdminsField
        End Get
        Set
            ' Value compare; 3 over 3 is ignored, and 4 over 3 raises "MaxSessionAdmins". Nothing
            ' here compares it with the SessionAdmins count.
            If (Me.MaxSessionAdminsField.Equals(value) <> true) Then
                Me.MaxSessionAdminsField = value
                Me.RaisePropertyChanged("MaxSessionAdmins")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MaxWebParticipants() As Integer
        Get
            Return Me.MaxWebParticipantsField
        End Get
        Set
            ' Value compare with no bounds applied.
            If (Me.MaxWebParticipantsField.Equals(value) <> true) Then
                Me.MaxWebParticipantsField = value
                Me.RaisePropertyChanged("MaxWebParticipants")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Password() As String
        Get
            Return Me.PasswordField
        End Get
        Set
            ' Identity check on the string; the value is stored and carried as given.
            If (Object.ReferenceEquals(Me.PasswordField, value) <> true) Then
                Me.PasswordField = value
                Me.RaisePropertyChanged("Password")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PendingAdditionalMaxSessions() As Integer
        Get
            Return Me.PendingAdditionalMaxSessionsField
        End Get
        Set
            ' Value compare; any Integer, including negative, is accepted.
            If (Me.PendingAdditionalMaxSessionsField.Equals(value) <> true) Then
                Me.PendingAdditionalMaxSessionsField = value
                Me.RaisePropertyChanged("PendingAdditionalMaxSessions")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PendingAdditionalMaxWebParticipants() As Integer
        Get
            Return Me.PendingAdditionalMaxWebParticipantsField
        End Get
        Set
            ' Same value-based check as the other pending counters.
            If (Me.PendingAdditionalMaxWebParticipantsField.Equals(value) <> true) Then
                Me.PendingAdditionalMaxWebParticipantsField = value
                Me.RaisePropertyChanged("PendingAdditionalMaxWebParticipants")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PendingAdditionalYears() As Integer
        Get
            Return Me.PendingAdditionalYearsField
        End Get
        Set
            ' Same value-based check; the value is stored without bounds and is not applied to
            ' ExpirationDate here.
            If (Me.PendingAdditionalYearsField.Equals(value) <> true) Then
                Me.PendingAdditionalYearsField = value
                Me.RaisePropertyChanged("PendingAdditionalYears")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PrimaryEmail() As String
        Get
            Return Me.PrimaryEmailField
        End Get
        Set
            ' Identity-based string check, as in the header class.
            If (Object.ReferenceEquals(Me.PrimaryEmailField, value) <> true) Then
                Me.PrimaryEmailField = value
                Me.RaisePropertyChanged("PrimaryEmail")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionAdmins() As System.ComponentModel.BindingList(Of SessionAdmin)
        Get
            Return Me.SessionAdminsField
        End Get
        Set
            ' Reference check on the list: item edits inside the current list, or changes to a
            ' SessionAdmin's own properties, do not raise "SessionAdmins". Subscribe to the list's
            ' ListChanged event, or to each item's PropertyChanged event, to see those edits.
            If (Object.ReferenceEquals(Me.SessionAdminsField, value) <> true) Then
                Me.SessionAdminsField = value
                Me.RaisePropertyChanged("SessionAdmins")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SubscriptionKey() As String
        Get
            Return Me.SubscriptionKeyField
        End Get
        Set
            ' Identity-based check on the key string.
            If (Object.ReferenceEquals(Me.SubscriptionKeyField, value) <> true) Then
                Me.SubscriptionKeyField = value
                Me.RaisePropertyChanged("SubscriptionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Tag() As String
        Get
            Return Me.TagField
        End Get
        Set
            ' Free-form string with the usual identity check.
            If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                Me.TagField = value
                Me.RaisePropertyChanged("Tag")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebAppIdentifiers() As System.ComponentModel.BindingList(Of WebAppIdentifier)
        Get
            Return Me.WebAppIdentifiersField
        End Get
        Set
            ' Same reference-only check as the other collection properties; swapping in a new list
            ' is the only change this setter reports.
            If (Object.ReferenceEquals(Me.WebAppIdentifiersField, value) <> true) Then
                Me.WebAppIdentifiersField = value
                Me.RaisePropertyChanged("WebAppIdentifiers")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Raises synchronously and does nothing when no handler is attached.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' SessionAdmin is one entry in Subscription.SessionAdmins, holding an email, a verified flag, a
''' password and a key. It uses the same contract namespace and the same change-checked setters as
''' the other classes.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SessionAdmin", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class SessionAdmin
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Keeps unknown incoming members for the data-contract round trip, and is skipped by formatter
    ''' serialization.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' The string fields default to Nothing when absent; IsVerified defaults to False.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private EmailField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsVerifiedField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PasswordField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionAdminKeyField As String
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Email() As String
        Get
            Return Me.EmailField
        End Get
        Set
            ' Identity check: a new String instance with the same address still raises "Email".
            If (Object.ReferenceEquals(Me.EmailField, value) <> true) Then
                Me.EmailField = value
                Me.RaisePropertyChanged("Email")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsVerified() As Boolean
        Get
            Return Me.IsVerifiedField
        End Get
        Set
            ' Value compare on Boolean; notifies only when the flag actually flips.
            If (Me.IsVerifiedField.Equals(value) <> true) Then
                Me.IsVerifiedField = value
                Me.RaisePropertyChanged("IsVerified")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Password() As String
        Get
            Return Me.PasswordField
        End Get
        Set
            ' Stored as given with only the identity check.
            If (Object.ReferenceEquals(Me.PasswordField, value) <> true) Then
                Me.PasswordField = value
                Me.RaisePropertyChanged("Password")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionAdminKey() As String
        Get
            Return Me.SessionAdminKeyField
        End Get
        Set
            ' Same identity-based check; an empty string and Nothing count as different values.
            If (Object.ReferenceEquals(Me.SessionAdminKeyField, value) <> true) Then
                Me.SessionAdminKeyField = value
                Me.RaisePropertyChanged("SessionAdminKey")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' An item's change events surface only to handlers attached to that item, not through the
    ''' containing Subscription.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Same helper as in the other classes; handlers see the new field value because the setters
    ''' store it before calling.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
