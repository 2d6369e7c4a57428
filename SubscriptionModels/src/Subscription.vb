''' <summary>
''' A subscription: the account that owns the sessions, with its admins, its web apps and its
''' limits. SubscriptionHeader carries a summary of it.
''' </summary>
<Serializable()> Public Class Subscription
    Public Property SubscriptionKey As String = String.Empty
    Public Property AccessKey As String = String.Empty
    Public Property PrimaryEmail As String = String.Empty
    Public Property ExpirationDate As Date
    Public Property MaxSessionAdmins As Int32 = 1
    Public Property SessionAdmins As New List(Of SessionAdmin)
    Public Property MaxWebParticipants As Int32
    Public Property WebAppIdentifiers As New List(Of WebAppIdentifier)
    Public Property Tag As String = String.Empty
    Public Property AdHocOptions As String = String.Empty
End Class

''' <summary>
''' A person allowed to run sessions under a subscription.
''' </summary>
<Serializable()> Public Class SessionAdmin
    Public Property Email As String = String.Empty
End Class
