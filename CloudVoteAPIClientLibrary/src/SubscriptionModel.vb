' Models for subscription accounts and login. A subscription holds keys, credentials, limits,
' web-app identifiers and session admins, with the lists kept in BindingLists so bound controls
' see changes. Marking a subscription verified seeds its first session admin from PrimaryEmail and
' Password, so set those two before IsVerified.
Imports System.ComponentModel

Public Class SessionAdminModel
    Public Property SessionAdminKey As String = String.Empty
    Public Property Email As String
    Public Property Password As String = String.Empty
    Public Property IsVerified As Boolean
End Class

Public Class SubscriptionModel
    Public Property SubscriptionKey As String = String.Empty
    Public Property ChildSubscriptionKeys As New BindingList(Of String)
    Public Property AccessKey As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property PrimaryEmail As String = String.Empty
    Private _IsVerified As Boolean = False
    Public Property IsVerified As Boolean
        Get
            Return _IsVerified
        End Get
        Set(value As Boolean)
            _IsVerified = value
            If _IsVerified AndAlso SessionAdmins.Count = 0 Then
                Dim sessionAdmin As New SessionAdminModel()
                sessionAdmin.Email = _PrimaryEmail
                sessionAdmin.Password = _Password
                sessionAdmin.IsVerified = True
                SessionAdmins.Add(sessionAdmin)
            End If
        End Set
    End Property
    Public Property ExpirationDate As Date
    Public Property IsUserEditable As Boolean = True
    ''' <summary>
    ''' These limits and the pending additions below are only stored; nothing in this class checks
    ''' SessionAdmins.Count against MaxSessionAdmins.
    ''' </summary>
    Public Property MaxSessionAdmins As Integer = 1
    Public Property SessionAdmins As New BindingList(Of SessionAdminModel)
    Public Property MaxWebParticipants As Integer = 0
    Public Property WebAppIdentifiers As New BindingList(Of WebAppIdentifierModel)
    Public Property Tag As String = String.Empty

    'Pending properties set by customer.
    Public Property PendingAdditionalYears As Integer = 0
    Public Property PendingAdditionalMaxSessions As Integer = 0
    Public Property PendingAdditionalMaxWebParticipants As Integer = 0
    Public Property AdHocOptions As String = String.Empty
End Class

Public Class SubscriptionLoginViewModel
    Public Property EmailAddress As String = String.Empty
    Public Property AccessKey As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property AppVersionInfo As String = String.Empty
End Class
