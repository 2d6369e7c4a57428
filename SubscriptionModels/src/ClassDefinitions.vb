''' <summary>
''' Serializable summary of a subscription. Every property setter raises PropertyChanged, even
''' when the new value equals the old one.
''' </summary>
<Serializable()> Public Class SubscriptionHeader
    Implements System.ComponentModel.INotifyPropertyChanged
    ' Subscription Header -  A subscription header contains meta data about a subscription(but not all
    '                        of the actual subscription properties. The Subscription Reader downloads this
    '                        meta data and makes it available as a stream(string data array) to applications
    '                        that access this dll.
#Region "Notify Property Changed Support"
    ''' <summary>
    ''' NonSerialized keeps the handler list out of the serialized data, so a deserialized
    ''' header starts with no subscribers.
    ''' </summary>
    <NonSerialized()> Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Public so callers can raise a notification for any property name themselves; the name is
    ''' passed through unchecked.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Class Property Declarations"
    Private _SubscriptionKey As String = String.Empty
    Public Property SubscriptionKey As String
        Get
            Return _SubscriptionKey
        End Get
        Set(value As String)
            _SubscriptionKey = value
            OnPropertyChanged("SubscriptionKey")
        End Set
    End Property
    Private _AccessKey As String = String.Empty
    Public Property AccessKey As String
        Get
            Return _AccessKey
        End Get
        Set(value As String)
            _AccessKey = value
            OnPropertyChanged("AccessKey")
        End Set
    End Property
    Private _IsVerified As Boolean = False
    Public Property IsVerified As Boolean
        Get
            Return _IsVerified
        End Get
        Set(value As Boolean)
            _IsVerified = value
            OnPropertyChanged("IsVerified")
        End Set
    End Property
    Private _PrimaryEmail As String = String.Empty
    Public Property PrimaryEmail As String
        Get
            Return _PrimaryEmail
        End Get
        Set(value As String)
            _PrimaryEmail = value
            OnPropertyChanged("PrimaryEmail")
        End Set
    End Property
    ''' <summary>
    ''' No initializer, so a header that never receives an expiration keeps DateTime.MinValue.
    ''' </summary>
    Private _ExpirationDate As System.DateTime
    Public Property ExpirationDate As System.DateTime
        Get
            Return _ExpirationDate
        End Get
        Set(value As System.DateTime)
            _ExpirationDate = value
            OnPropertyChanged("ExpirationDate")
        End Set
    End Property
    Private _IsUserEditable As Boolean = True
    Public Property IsUserEditable As Boolean
        Get
            Return _IsUserEditable
        End Get
        Set(value As Boolean)
            _IsUserEditable = value
            OnPropertyChanged("IsUserEditable")
        End Set
    End Property
    ''' <summary>
    ''' Stays 1 when neither constructor supplies a value.
    ''' </summary>
    Private _MaxSessionAdmins As Int32 = 1
    Public Property MaxSessionAdmins As Int32
        Get
            Return _MaxSessionAdmins
        End Get
        Set(value As Int32)
            _MaxSessionAdmins = value
            OnPropertyChanged("MaxSessionAdmins")
        End Set
    End Property
    Private _SessionAdminEmailsCSV As String = String.Empty
    Public Property SessionAdminEmailsCSV As String
        Get
            Return _SessionAdminEmailsCSV
        End Get
        Set(value As String)
            _SessionAdminEmailsCSV = value
            OnPropertyChanged("SessionAdminEmailsCSV")
        End Set
    End Property
    Private _MaxWebParticipants As Int32 = 0
    Public Property MaxWebParticipants As Int32
        Get
            Return _MaxWebParticipants
        End Get
        Set(value As Int32)
            _MaxWebParticipants = value
            OnPropertyChanged("MaxWebParticipants")
        End Set
    End Property
    Private _WebAppIdentifiersCount As Int32 = 0
    Public Property WebAppIdentifiersCount As Int32
        Get
            Return _WebAppIdentifiersCount
        End Get
        Set(value As Int32)
            _WebAppIdentifiersCount = value
            OnPropertyChanged("WebAppIdentifiersCount")
        End Set
    End Property
    Private _WebAppIdentifiersText As String = String.Empty
    Public Property WebAppIdentifiersText As String
        Get
            Return _WebAppIdentifiersText
        End Get
        Set(value As String)
            _WebAppIdentifiersText = value
            OnPropertyChanged("WebAppIdentifiersText")
        End Set
    End Property
    Private _Tag As String = String.Empty
    Public Property Tag As String
        Get
            Return _Tag
        End Get
        Set(value As String)
            _Tag = value
            OnPropertyChanged("Tag")
        End Set
    End Property
    Private _AdHocOptions As String = String.Empty
    Public Property AdHocOptions As String
        Get
            Return _AdHocOptions
        End Get
        Set(value As String)
            _AdHocOptions = value
            OnPropertyChanged("AdHocOptions")
        End Set
    End Property
#End Region

#Region "Public Sub New Method Definitions"
    Public Sub New() 'Empty Constructor

    End Sub

    ''' <summary>
    ''' IsVerified and IsUserEditable are not copied, so they keep False and True. Any failure,
    ''' including a Nothing subscription or a Nothing collection, is rethrown wrapped with the
    ''' original as InnerException.
    ''' </summary>
    Public Sub New(ByVal TargetSubscription As Subscription)
        ' Description: Instantiates the SubscriptionHeader class by copying property values from specified Subscription object.
        ' Inputs: TargetSubscription - A Subscription object containing property values to copy to SubscriptionHeader object.
        ' Returns:	none.
        Try
            SubscriptionKey = TargetSubscription.SubscriptionKey
            AccessKey = TargetSubscription.AccessKey
            PrimaryEmail = TargetSubscription.PrimaryEmail
            ExpirationDate = TargetSubscription.ExpirationDate
            MaxSessionAdmins = TargetSubscription.MaxSessionAdmins
            If TargetSubscription.SessionAdmins.Count > 0 Then
                For Each key As SessionAdmin In TargetSubscription.SessionAdmins
                    ' Each append goes through the setter, so PropertyChanged fires once per
                    ' admin. Example: admins "a" and "b" give "a,b," before the trim.
                    SessionAdminEmailsCSV += key.Email + ","
                Next
                ' Trim strips every leading and trailing comma. That removes the final
                ' separator and any commas left by empty e-mails at either end, but an empty
                ' e-mail in the middle still leaves ",,".
                SessionAdminEmailsCSV = SessionAdminEmailsCSV.Trim(","c)
            End If
            MaxWebParticipants = TargetSubscription.MaxWebParticipants
            ' With no identifiers, the count stays 0 and the text stays empty.
            If TargetSubscription.WebAppIdentifiers.Count > 0 Then
                WebAppIdentifiersCount = TargetSubscription.WebAppIdentifiers.Count
                For Each key As WebAppIdentifier In TargetSubscription.WebAppIdentifiers
                    ' Names are joined with spaces and the trailing space is kept. Example:
                    ' two identifiers named "A.1" and "B.2" give "A.1 B.2 ".
                    WebAppIdentifiersText += key.WebAppIDName + " "
                Next
            End If
            Tag = TargetSubscription.Tag
            AdHocOptions = TargetSubscription.AdHocOptions
        Catch ex As Exception
            Throw New Exception("Problem creating SubscriptionHeader from Subscription. [New()] ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the eleven keys matched below are read. Any other key is ignored, and a missing key
    ''' leaves its property at the default. IsVerified and IsUserEditable are never read from
    ''' metadata.
    ''' </summary>
    Public Sub New(ByVal TargetNameValueCollection As System.Collections.Specialized.NameValueCollection)
        ' Description: Instantiates the SubscriptionHeader class by copying property values from specified name/value meta data.
        ' Inputs: TargetNameValueCollection - A NameValueCollection containing property values to copy to SubscriptionHeader object.
        ' Returns:	none.
        Try
            Dim tempValue As String
            ' AllKeys lists each key once. If a key was added several times, the indexer
            ' returns its values joined by commas.
            For Each Key As String In TargetNameValueCollection.AllKeys
                ' The marker written for a Nothing value is turned back into an empty string
                ' here.
                If TargetNameValueCollection(Key) = Common.MetaDataWhenValueIsNothing Then
                    tempValue = ""
                Else
                    tempValue = TargetNameValueCollection(Key)
                End If
                Select Case Key
                    Case "SubscriptionKey"
                        SubscriptionKey = tempValue
                    Case "AccessKey"
                        AccessKey = tempValue
                    Case "PrimaryEmail"
                        PrimaryEmail = tempValue
                    Case "ExpirationDate"
                        ' Parsed with the current culture. An empty string, including the one
                        ' produced from the marker above, throws FormatException, which ends
                        ' the whole constructor through the wrapper below.
                        ExpirationDate = Convert.ToDateTime(tempValue)
                    Case "MaxSessionAdmins"
                        ' CInt throws on an empty or non-numeric string and rounds a
                        ' fractional one to the nearest even number, e.g. "2.5" becomes 2 and
                        ' "3.5" becomes 4.
                        MaxSessionAdmins = CInt(tempValue)
                    Case "MaxWebParticipants"
                        MaxWebParticipants = CInt(tempValue)
                    Case "WebAppIdentifiersCount"
                        WebAppIdentifiersCount = CInt(tempValue)
                    Case "WebAppIdentifiersText"
                        WebAppIdentifiersText = tempValue
                    Case "Tag"
                        Tag = tempValue
                    Case "SessionAdminEmailsCSV"
                        SessionAdminEmailsCSV = tempValue
                    Case "AdHocOptions"
                        AdHocOptions = tempValue
                End Select
            Next
        Catch ex As Exception
            ' Values already set from earlier keys are lost with the object, because the
            ' constructor throws.
            Throw New Exception("Problem creating Subscription Header from meta data. [New()] ", ex)
        End Try
    End Sub

#End Region

#Region "Utility Function Definitions"
    ''' <summary>
    ''' This is a substring test, not a whole-tag match. With Tag "PROPACK;BETA", both "beta"
    ''' and "eta" return True. An empty TargetTagValue always returns True, and a Nothing Tag or
    ''' argument throws and is wrapped.
    ''' </summary>
    Public Function ContainsTag(ByVal TargetTagValue As String) As Boolean
        Dim result As Boolean = False
        ' Description: Checks Tag property for specified value.
        ' Inputs: 
        '   TargetTagValue - String object containing Tag value to check.
        ' Returns:	Boolean - True if Tag contains the specified value (case insensitive), otherwise False.
        Try
            If Me.Tag.ToUpper.Contains(TargetTagValue.ToUpper) Then
                result = True
            Else
                result = False
            End If
            Return result
        Catch ex As Exception
            Throw New Exception("Unable to determine if Subscription contains specified Tag.", ex)
        End Try
    End Function

    ''' <summary>
    ''' AdHocOptions has the form "name=value|name=value". A Nothing, empty or all-blank value
    ''' returns an empty string.
    ''' </summary>
    Public Function GetAdHocOptionsValue(ByVal TargetAdHocOptionsName As String) As String
        Dim result As String = String.Empty
        ' Description: Returns value from AdHocOptions that corresponds to specified ADHOC option Name.
        ' Inputs: 
        '   TargetAdHocOptionsName - String object containing ADHOC option Name to look up.
        ' Returns:	String - contains value associated with ADHOC option Name or empty string if ADHOC options name not found in Subscription AdHocOptions.	
        Try
            If Me.AdHocOptions IsNot Nothing Then
                If Me.AdHocOptions.Trim() <> "" Then
                    ' The loop does not stop at the first match, so the last matching entry
                    ' wins. Example: "Theme=Dark|Limit=50|Theme=Light" returns "Light" for
                    ' "Theme".
                    For Each optionNameValue As String In Me.AdHocOptions.Split("|"c)
                        ' Requiring an index above 0 skips entries with no "=" and entries
                        ' with an empty name such as "=x".
                        If optionNameValue.IndexOf("=") > 0 Then
                            If TargetAdHocOptionsName = optionNameValue.Substring(0, optionNameValue.IndexOf("=")) Then
                                ' Only the first "=" separates name from value, so "Url=a=b"
                                ' yields "a=b". "Name=" yields an empty string, which cannot
                                ' be told apart from a name that was not found.
                                result = optionNameValue.Substring(optionNameValue.IndexOf("=") + 1)
                            End If
                        End If
                    Next
                End If
            End If
            Return result
        Catch ex As Exception
            Throw New Exception("Unable to determine if Subscription contains specified AdHocOption value.", ex)
        End Try
    End Function

    Public Overrides Function ToString() As String
        ' Only the key and the e-mail are included, so headers that differ in other fields
        ' print the same.
        Return "SubscriptionKey=" + Me.SubscriptionKey + ", " + "PrimaryEmail=" + Me.PrimaryEmail
    End Function

#End Region

End Class

<Serializable()> Public Class WebAppAddOnIdentifier
    Implements System.ComponentModel.INotifyPropertyChanged
    ' Object uniquely identifies the add-ons available to the web apps that make up the CloudVote Web App Family.
#Region "Notify Property Changed Support"
    <NonSerialized()> Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Class Property Declarations"
    ''' <summary>
    ''' Kept by hand to match the number of WebAppAddOnIDEnumeration members (0 and 1). Adding a
    ''' member means updating it.
    ''' </summary>
    Public WebAppAddOnIDEnumerationCount As Int32 = 2
    Private _WebAppAddOnID As WebAppAddOnIDEnumeration = WebAppAddOnIDEnumeration.CloudVote_NoAddOns
    ''' <summary>
    ''' Unlike WebAppIdentifier.WebAppID, this setter leaves WebAppAddOnIDName unchanged, so
    ''' New(CloudVote_ProPack) still carries the name "?".
    ''' </summary>
    Public Property WebAppAddOnID As WebAppAddOnIDEnumeration
        Get
            Return _WebAppAddOnID
        End Get
        Set(value As WebAppAddOnIDEnumeration)
            _WebAppAddOnID = value
            OnPropertyChanged("WebAppAddOnID")
        End Set
    End Property
    ''' <summary>
    ''' An instance method is called from a field initializer. It returns "?" for
    ''' CloudVote_NoAddOns, because only ProPack has a name.
    ''' </summary>
    Private _WebAppAddOnIDName As String = WebAppAddOnIDEnumerationToString(WebAppAddOnIDEnumeration.CloudVote_NoAddOns)
    Public Property WebAppAddOnIDName As String
        Get
            Return _WebAppAddOnIDName
        End Get
        Set(value As String)
            _WebAppAddOnIDName = value
            OnPropertyChanged("WebAppAddOnIDName")
        End Set
    End Property
#End Region

#Region "Public Enumeration Definitions"
    Public Enum WebAppAddOnIDEnumeration
        ' Web App Family Add-On ID's
        CloudVote_NoAddOns = 0
        CloudVote_ProPack = 1
    End Enum
#End Region

#Region "Public Sub New Method Definitions"
    Public Sub New() 'Empty Constructor

    End Sub

    Public Sub New(ByVal TargetWebAppAddOnIDEnumeration As WebAppAddOnIDEnumeration)
        Me.WebAppAddOnID = TargetWebAppAddOnIDEnumeration
    End Sub

#Region "Utility Function Definitions"
    ''' <summary>
    ''' Every value other than ProPack, including NoAddOns and out-of-range casts, yields "?".
    ''' </summary>
    Public Function WebAppAddOnIDEnumerationToString(ByVal TargetWebAppAddOnID As WebAppAddOnIDEnumeration) As String
        Dim result As String = "?"
        ' Description: Converts WebAppAddOnID enumeration value to a string descriptor.
        ' Inputs: TargetWebAppAddOnID - WebAppAddOnID enumeration value.
        ' Returns: String - contains WebAppAddOnID description for the ProPack add-on, otherwise returns "?".
        Select Case TargetWebAppAddOnID
            Case WebAppAddOnIDEnumeration.CloudVote_ProPack
                result = "CloudVote ProPack"
        End Select
        Return result
    End Function
#End Region

#End Region

End Class

<Serializable()> Public Class WebAppIdentifier
    Implements System.ComponentModel.INotifyPropertyChanged
    ' Object uniquely identifies all the web apps that make up the CloudVote Web App Family.
    ' All copies of CloudVote apps must instantiate a unique WebAppID value assigned by the web app administrator,
    ' or WebApp developer.  Once the web app administrator assigns a unique WebAppID to a CloudVote web app project, all
    '   future CloudVote web application projects must use this same WebAppID so that subscription information can be shared,
    '   or sold.
#Region "Notify Property Changed Support"
    <NonSerialized()> Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Class Property Declarations"
    ''' <summary>
    ''' Kept by hand to match the WebAppIDEnumeration members, which run consecutively from 0
    ''' through 20, giving 21 values.
    ''' </summary>
    Public WebAppIDEnumerationCount As Int32 = 21
    Private _WebAppID As WebAppIDEnumeration = WebAppIDEnumeration.Unknown
    Public Property WebAppID As WebAppIDEnumeration
        Get
            Return _WebAppID
        End Get
        Set(value As WebAppIDEnumeration)
            _WebAppID = value
            ' Keeps the name in step with the ID. The WebAppIDName notification fires before
            ' the WebAppID one. Setting WebAppIDName directly afterwards can make the two
            ' disagree.
            WebAppIDName = WebAppIDEnumerationToString(_WebAppID)
            OnPropertyChanged("WebAppID")
        End Set
    End Property
    ''' <summary>
    ''' Unknown has no case in WebAppIDEnumerationToString, so the starting name is "?".
    ''' </summary>
    Private _WebAppIDName As String = WebAppIDEnumerationToString(WebAppIDEnumeration.Unknown)
    Public Property WebAppIDName As String
        Get
            Return _WebAppIDName
        End Get
        Set(value As String)
            _WebAppIDName = value
            OnPropertyChanged("WebAppIDName")
        End Set
    End Property
#End Region

#Region "Public Enumeration Definitions"
    Public Enum WebAppIDEnumeration
        ' Web App Family ID's
        Unknown = 0                 'Unknown environment has no WebAppID
        EZPresenter_v1 = 1          '= "EZ-Presenter.1" WebAppID=1
        EZPollIt_v1 = 2             '= "EZ-Poll-It.1" WebAppID=2
        EZEval_v1 = 3               '= "EZ-Eval.1" WebAppID=3
        GetFeedback_v2 = 4          '= "GetFeedback.2" WebAppID=4
        EZVoteEssential_v1 = 5      '= "EZ-VoteEssential.1" WebAppID=5
        EZVotePro_v1 = 6            '= "EZ-VotePro.1" WebAppID=6
        EZCategories_v1 = 7         '= "EZ-Categories.1" WebAppID=7
        EZTrivia_v1 = 8             '= "EZ-Trivia.1" WebAppID=8
        EZScholar_v1 = 9            '= "EZ-Scholar.1" WebAppID=9
        TownVote_v1 = 10            '= "TownVote.1" WebAppID=10
        EZVoteElection_v1 = 11      '= "EZVoteElection.1" WebAppID=11
        EZVoteEssential_v2 = 12     '= "EZVoteEssential.2" WebAppID=12
        EZVotePro_v2 = 13           '= "EZVotePro.2" WebAppID=13
        CloudVoteGlass_v1 = 14      '= "CloudVoteGlass.1" WebAppID=14
        EZVoteElection_v2 = 15      '= "EZVoteElection.2" WebAppID=15
        TelveNex_v1 = 16         '= "TelveNex.1" 
        Synelix_v1 = 17              '= "Synelix.1" 
        BrivoLor_v1 = 18            '= "BrivoLor.1" 
        CloudVote_v1 = 19           '= "CloudVote.1" 
        CloudVotePro_v1 = 20        '= "CloudVotePro.1" 
        ConnectWinClient = 21       'the desktop connect client
        PresenterForDesktop = 22
        KaMoWa = 23
        QwikCount = 24
        ' Names the callers use for the same apps.
        Undefined = Unknown
        EZPresenter = EZPresenter_v1
        EZPollIt = EZPollIt_v1
        EZEval = EZEval_v1
        EZCategories = EZCategories_v1
        EZTrivia = EZTrivia_v1
        EZScholar = EZScholar_v1
        TownVote = TownVote_v1
        TelveNex = TelveNex_v1
        SynelixPresenter = Synelix_v1
        BrivoLorPresenter = BrivoLor_v1
        DESKTOP_APP = ConnectWinClient
    End Enum
#End Region

#Region "Public Sub New Method Definitions"
    Public Sub New() 'Empty Constructor

    End Sub

    Public Sub New(ByVal TargetWebAppIDEnumeration As WebAppIDEnumeration)
        Me.WebAppID = TargetWebAppIDEnumeration
    End Sub

#Region "Utility Function Definitions"
    ''' <summary>
    ''' Unknown, and any integer outside 1 through 20 cast to the enum, falls through to "?".
    ''' The order of the cases has no effect on the result.
    ''' </summary>
    Public Function WebAppIDEnumerationToString(ByVal TargetWebAppID As WebAppIDEnumeration) As String
        Dim result As String = "?"
        ' Description: Converts WebAppID enumeration value to a string descriptor.
        ' Inputs: TargetWebAppID - WebAppID enumeration value.
        ' Returns: String - contains WebAppID description for any specified WebAppID enumeration value (1 thru 20), otherwise returns "?".
        Select Case TargetWebAppID
            Case WebAppIDEnumeration.EZPresenter_v1
                result = "EZ-Presenter.1"
            Case WebAppIDEnumeration.EZPollIt_v1
                result = "EZ-Poll-It.1"
            Case WebAppIDEnumeration.EZEval_v1
                result = "EZ-Eval.1"
            Case WebAppIDEnumeration.GetFeedback_v2
                result = "GetFeedback.2"
            Case WebAppIDEnumeration.EZVoteEssential_v1
                result = "EZ-VoteEssential.1"
            Case WebAppIDEnumeration.EZVotePro_v1
                result = "EZ-VotePro.1"
            Case WebAppIDEnumeration.EZCategories_v1
                result = "EZ-Categories.1"
            Case WebAppIDEnumeration.EZTrivia_v1
                result = "EZ-Trivia.1"
            Case WebAppIDEnumeration.EZScholar_v1
                result = "EZ-Scholar.1"
            Case WebAppIDEnumeration.TownVote_v1
                result = "TownVote.1"
            Case WebAppIDEnumeration.EZVoteElection_v1
                result = "EZVoteElection.1"
            Case WebAppIDEnumeration.EZVoteEssential_v2
                result = "EZVoteEssential.2"
            Case WebAppIDEnumeration.EZVotePro_v2
                result = "EZVotePro.2"
            Case WebAppIDEnumeration.EZVoteElection_v2
                result = "EZVoteElection.2"
            Case WebAppIDEnumeration.CloudVoteGlass_v1
                result = "CloudVoteGlass.1"
            Case WebAppIDEnumeration.TelveNex_v1
                result = "TelveNex.1"
            Case WebAppIDEnumeration.Synelix_v1
                result = "Synelix.1"
            Case WebAppIDEnumeration.BrivoLor_v1
                result = "BrivoLor.1"
            Case WebAppIDEnumeration.CloudVote_v1
                result = "CloudVote.1"
            Case WebAppIDEnumeration.CloudVotePro_v1
                result = "CloudVotePro.1"
        End Select
        Return result
    End Function
#End Region

#End Region

End Class
