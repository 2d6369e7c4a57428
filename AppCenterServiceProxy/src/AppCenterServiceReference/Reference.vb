' Defines the data contracts exchanged with the remote service: a License that carries product
' identifiers, serial numbers, credits, an expiry and a state; an AppIdentifier that pairs a
' product enum with a display name; and a Login that carries contact details and a request state.
' Each class keeps its values in private fields. It exposes them through DataMember properties
' whose setters raise PropertyChanged only when the value actually differs. Each class also keeps
' an ExtensionDataObject so that members it does not know survive a read-then-write round trip.
' The nested enums are serialized by member name under their own contract names.
Namespace AppCenterServiceReference
    
    ''' <summary>
    ''' License is the wire shape of a license record. The Namespace in the contract must match the
    ''' service side exactly, or the serializer will treat every member as unknown and leave the
    ''' fields at their defaults.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="License", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole"),  _
     System.SerializableAttribute()>  _
    Public Class License
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds wire members that this contract does not declare, so they are written back out
        ''' unchanged. It is excluded from binary serialization, so a copy made that way loses them.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization of older payloads that lack this field succeed
        ''' and leave it at its default. Here that default is Nothing, so callers must be ready for
        ''' a null list.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppIdentifiersField As System.ComponentModel.BindingList(Of AppIdentifier)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppSerialNumbersField As System.ComponentModel.BindingList(Of String)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BaseSerialNumbersField As System.ComponentModel.BindingList(Of String)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CreditsField As Integer
        
        ''' <summary>
        ''' When the member is absent from the message, this stays at Date's default, 1 January of
        ''' year 1 at midnight, rather than being Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ExpirationDateField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LicenseKeyField As String
        
        ''' <summary>
        ''' Absent on the wire, this keeps the enum's zero value, which is Deactivated. A missing
        ''' state therefore reads as a deactivated license.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LicenseStateField As LicenseStateEnumeration
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TagField As String
        
        ''' <summary>
        ''' The serializer fills this on read and consumes it on write. Setting it does not raise
        ''' PropertyChanged, unlike the data members.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppIdentifiers() As System.ComponentModel.BindingList(Of AppIdentifier)
            Get
                Return Me.AppIdentifiersField
            End Get
            Set
                ' Reference types are compared by identity, not content. Assigning the same list
                ' instance is a no-op, but a different list with identical items still counts as a
                ' change and raises the event.
                If (Object.ReferenceEquals(Me.AppIdentifiersField, value) <> true) Then
                    Me.AppIdentifiersField = value
                    Me.RaisePropertyChanged("AppIdentifiers")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppSerialNumbers() As System.ComponentModel.BindingList(Of String)
            Get
                Return Me.AppSerialNumbersField
            End Get
            Set
                If (Object.ReferenceEquals(Me.AppSerialNumbersField, value) <> true) Then
                    Me.AppSerialNumbersField = value
                    Me.RaisePropertyChanged("AppSerialNumbers")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property BaseSerialNumbers() As System.ComponentModel.BindingList(Of String)
            Get
                Return Me.BaseSerialNumbersField
            End Get
            Set
                If (Object.ReferenceEquals(Me.BaseSerialNumbersField, value) <> true) Then
                    Me.BaseSerialNumbersField = value
                    Me.RaisePropertyChanged("BaseSerialNumbers")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Credits() As Integer
            Get
                Return Me.CreditsField
            End Get
            Set
                ' Value types compare with Equals. Setting Credits from 5 to 5 raises nothing,
                ' while setting it from 5 to 6 stores 6 and raises PropertyChanged("Credits").
                If (Me.CreditsField.Equals(value) <> true) Then
                    Me.CreditsField = value
                    Me.RaisePropertyChanged("Credits")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ExpirationDate() As Date
            Get
                Return Me.ExpirationDateField
            End Get
            Set
                ' Date.Equals compares ticks only, so two dates with the same instant but
                ' different Kind are treated as equal and the second assignment is skipped.
                If (Me.ExpirationDateField.Equals(value) <> true) Then
                    Me.ExpirationDateField = value
                    Me.RaisePropertyChanged("ExpirationDate")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LicenseKey() As String
            Get
                Return Me.LicenseKeyField
            End Get
            Set
                ' Strings use the same identity test as the lists. Two separately built strings
                ' with equal text, such as one read from the wire and one typed by a user, still
                ' raise a change.
                If (Object.ReferenceEquals(Me.LicenseKeyField, value) <> true) Then
                    Me.LicenseKeyField = value
                    Me.RaisePropertyChanged("LicenseKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LicenseState() As LicenseStateEnumeration
            Get
                Return Me.LicenseStateField
            End Get
            Set
                If (Me.LicenseStateField.Equals(value) <> true) Then
                    Me.LicenseStateField = value
                    Me.RaisePropertyChanged("LicenseState")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Tag() As String
            Get
                Return Me.TagField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                    Me.TagField = value
                    Me.RaisePropertyChanged("Tag")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Subscribers such as data bindings receive one notification per actual change, named by
        ''' the property's string name.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when there are no handlers, so setters are safe to call before
        ''' anything subscribes. The passed name must match the property name exactly for bindings
        ''' to refresh.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
        
        ''' <summary>
        ''' The dotted contract name ties this enum to the License contract. Its member names, not
        ''' its numbers, are what travel on the wire.
        ''' </summary>
        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
         System.Runtime.Serialization.DataContractAttribute(Name:="License.LicenseStateEnumeration", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole")>  _
        Public Enum LicenseStateEnumeration
            
            ''' <summary>
            ''' Zero is the default for a missing or uninitialized state. A wire value whose name is
            ''' not one of these three members fails deserialization.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Deactivated = 0
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Trial = 1
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Full = 2
        End Enum
    End Class
    
    ''' <summary>
    ''' AppIdentifier is carried inside License.AppIdentifiers and pairs an enum code with a
    ''' free-text name. The two are set independently, so nothing keeps them consistent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AppIdentifier", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole"),  _
     System.SerializableAttribute()>  _
    Public Class AppIdentifier
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppIDField As AppIDEnumeration
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppIDNameField As String
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' AppID falls back to Unknown, the enum's zero, when the member is absent from the
        ''' message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppID() As AppIDEnumeration
            Get
                Return Me.AppIDField
            End Get
            Set
                If (Me.AppIDField.Equals(value) <> true) Then
                    Me.AppIDField = value
                    Me.RaisePropertyChanged("AppID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppIDName() As String
            Get
                Return Me.AppIDNameField
            End Get
            Set
                ' A name that is Nothing on both sides is reference-equal, so clearing an
                ' already-cleared name raises nothing.
                If (Object.ReferenceEquals(Me.AppIDNameField, value) <> true) Then
                    Me.AppIDNameField = value
                    Me.RaisePropertyChanged("AppIDName")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
        
        ''' <summary>
        ''' Values travel by member name. Adding a member here without the service knowing it, or
        ''' the reverse, breaks deserialization of that value.
        ''' </summary>
        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
         System.Runtime.Serialization.DataContractAttribute(Name:="AppIdentifier.AppIDEnumeration", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole")>  _
        Public Enum AppIDEnumeration
            
            ''' <summary>
            ''' Unknown is zero, so it is what an unset or missing identifier reads as.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Unknown = 0
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZPresenter_v1 = 1
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZPollIt_v1 = 2
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZEval_v1 = 3
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            GetFeedback_v2 = 4
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZVoteEssential_v1 = 5
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZVotePro_v1 = 6
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZCategories_v1 = 7
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZTrivia_v1 = 8
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZScholar_v1 = 9
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            TownVote_v1 = 10
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZVoteElection_v1 = 11
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZVoteEssential_v2 = 12
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZVotePro_v2 = 13
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            CloudVoteGlass_v1 = 14
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            EZVoteElection_v2 = 15
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            TelveNex_v1 = 16
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Synelix_v1 = 17
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            BrivoLor_v1 = 18
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            CloudVote_v1 = 19
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            CloudVotePro_v1 = 20
        End Enum
    End Class
    
    ''' <summary>
    ''' This Login is the wire form. The unqualified class of the same name outside this namespace
    ''' is a separate client-side type, and the two are converted by copying each member by hand.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Login", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole"),  _
     System.SerializableAttribute()>  _
    Public Class Login
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps undeclared wire members for the round trip, as in License.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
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
        ''' If the message omits the state, this stays Unknown (zero), not Requested.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LoginStateField As LoginStateEnumeration
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PhoneField As String
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Company() As String
            Get
                Return Me.CompanyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CompanyField, value) <> true) Then
                    Me.CompanyField = value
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
                ' LoginKey is a string and follows the identity test, so re-setting it to equal
                ' text in a new instance raises a change.
                If (Object.ReferenceEquals(Me.LoginKeyField, value) <> true) Then
                    Me.LoginKeyField = value
                    Me.RaisePropertyChanged("LoginKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LoginState() As LoginStateEnumeration
            Get
                Return Me.LoginStateField
            End Get
            Set
                ' Enum values compare by value, so re-assigning the current state raises nothing.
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
                If (Object.ReferenceEquals(Me.PhoneField, value) <> true) Then
                    Me.PhoneField = value
                    Me.RaisePropertyChanged("Phone")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
        
        ''' <summary>
        ''' The contract name nests this enum under Login on the wire. The numeric values are local
        ''' only.
        ''' </summary>
        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
         System.Runtime.Serialization.DataContractAttribute(Name:="Login.LoginStateEnumeration", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole")>  _
        Public Enum LoginStateEnumeration
            
            ''' <summary>
            ''' Unknown is the zero value that a missing or unset state falls back to.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Unknown = 0
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Requested = 1
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Confirmed = 2
            
            ''' <summary>
            ''' Denied is the last member. Any state the service adds beyond it cannot be read until
            ''' a matching member exists here.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Denied = 3
        End Enum
    End Class
End Namespace
