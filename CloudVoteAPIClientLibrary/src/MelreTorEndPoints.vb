' Holds relative route strings for the server's web API, grouped by area: authentication,
' subscriptions, templates with their slides, metadata and tags, polling, reports, participant
' management, builds and moderators. The paths carry no host, so callers must join them to a
' server base address. Routes ending in a slash expect an id, key or other value appended, and
' routes containing braces need the braced token replaced first. The class holds only constants,
' so it keeps no state and sends nothing.
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports Tus

''' <summary>
''' Declares only constants and no instance members, so entries are read as MelreTorEndPoints.NAME
''' without creating an object.
''' </summary>
Public Class MelreTorEndPoints

    ''' <summary>
    ''' Authentication routes share the api/authentication prefix with the QR-code and two-factor
    ''' routes near the end of the class, so changing that prefix means editing both groups.
    ''' </summary>
    Public Const LOGIN As String = "api/authentication/authenticate"
    Public Const LOGINWITHOUT2FA As String = "api/authentication/authenticatewithout2FA"
    Public Const ADHOCLOGIN As String = "api/authentication/adhoc/authenticate"
    Public Const GETTOKEN As String = "api/authentication/token"

    ''' <summary>
    ''' A trailing slash means the id becomes the last path segment; for example, an id of 42 gives
    ''' api/subscription/details/42.
    ''' </summary>
    Public Const GETSUBSCRIPTIONDETAILS As String = "api/subscription/details/" ' + Id (integer)
    Public Const GETSUBSCRIPTIODETAILSBYUSERID As String = "api/subscription/details/by/user/" ' + Id (integer)
    Public Const GETSUBSCRIPTIONS = "api/subscription/list"
    Public Const CREATESUBSCRIPTION = "api/subscription/create"
    Public Const CREATEADHOCSUBSCRIPTION As String = "api/subscription/adhoc/create"
    Public Const UPDATESUBSCRIPTION As String = "api/subscription/update"
    Public Const GETSUBSCRIPTIONSBYDATE As String = "api/subscription/list/filter/"
    Public Const DELETESUBSCRIPTION As String = "api/subscription/delete/" ' + Id (integer)

    Public Const GETSUBSCRIPTIONSETTINGS As String = "api/subscription/settings/" ' + Id (integer)
    Public Const UPDATESUBSCRIPTIONSETTING As String = "api/subscription/setting/update"
    ''' <summary>
    ''' Braced tokens such as {userId} are literal text and must be replaced, for example with
    ''' String.Replace, before the request is built; otherwise the braces end up in the URL.
    ''' </summary>
    Public Const GETSUBSCRIPTIONAPPSETTINGS As String = "api/subscription/{userId}/app-settings"
    Public Const GETSUBSCRIPTIONPLANAPPSETTINGS As String = "api/subscription/subscription-plans/{id}/app-settings"
    Public Const GETSUBSCRIPTIONTEMPLATESETTINGS As String = "api/subscription/template/settings/"

    ''' <summary>
    ''' Template routes: the list, info, archived, deleted and shared variants differ only by path
    ''' segment, and the routes ending in child/ take a subscription key rather than a numeric id.
    ''' </summary>
    Public Const UPLOADTEMPLATE As String = "api/template/upload"
    Public Const GETTEMPLATES As String = "api/template/list"
    Public Const GETTEMPLATESINFO As String = "api/template/list/info"
    Public Const GETSHAREDTEMPLATESINFO As String = "api/template/shared/list/info/"
    Public Const GETCHILDTEMPLATESINFO As String = "api/template/list/info/child/" ' + SubscriptionKey (string)
    Public Const GETARCHIVEDCHILDTEMPLATESINFO As String = "api/template/archived/list/info/child/" ' + SubscriptionKey (string)
    Public Const GETTEMPLATE As String = "api/template/details/" ' + Id (integer)
    Public Const ARCHIVETEMPLATE As String = "api/template/archive"
    Public Const UNARCHIVETEMPLATE As String = "api/template/unarchive"
    Public Const GETARCHIVEDTEMPLATES As String = "api/template/archived/list"
    Public Const GETARCHIVEDTEMPLATESINFO As String = "api/template/archived/list/info"
    Public Const GETSHAREDARCHIVEDTEMPLATESINFO As String = "api/template/archived/shared/list/info/"
    Public Const GETDELETEDTEMPLATES As String = "api/template/deleted/list"
    Public Const DELETETEMPLATE As String = "api/template/delete/" ' + id (integer)
    Public Const UNDELETETEMPLATE As String = "api/template/undelete"
    Public Const UPDATETEMPLATE As String = "api/template/update"
    Public Const CLONETEMPLATE As String = "api/template/clone"
    Public Const CLONEADHOCTEMPLATE As String = "api/template/clone/adhoc"

    Public Const ADDTEMPLATEMETADATA As String = "api/template/metadata/add"
    Public Const GETTEMPLATEMETADATA As String = "api/template/metadata/details/"
    Public Const UPDATETEMPLATEMETADATA As String = "api/template/metadata/Update"
    Public Const DELETETEMPLATEMETADATA As String = "api/template/metadata/delete/"

    ''' <summary>
    ''' Slide and answer routes nest under api/template, so an id of 7 gives
    ''' api/template/slide/details/7 or api/template/slide/question/answer/details/7.
    ''' </summary>
    Public Const GETSLIDE As String = "api/template/slide/details/" ' + Id (integer)
    Public Const UPDATESLIDE As String = "api/template/slide/update"

    Public Const GETANSWER As String = "api/template/slide/question/answer/details/" ' + Id (integer)
    Public Const UPDATEANSWER As String = "api/template/slide/question/answer/update"

    Public Const GETTEMPLATEINFOBYLASTSYNCDATE As String = "api/template/last/sync/" '.../{dt}
    Public Const GETDEFAULTTEMPLATESETTINGS As String = "api/template/settings/default"
    ''' <summary>
    ''' Ends in settings/ and takes a trailing value, whereas the default and update settings routes
    ''' are complete as written.
    ''' </summary>
    Public Const GETTEMPLATESETTINGS As String = "api/template/settings/"
    Public Const UPDATETEMPLATESETTINGS As String = "api/template/settings/update"
    Public Const ADHOCSLIDE As String = "api/template/adhoc-slide"
    Public Const ADDTEMPLATETAG As String = "api/template/tag/create"
    Public Const ADDTAG As String = "api/tag/create"
    ''' <summary>
    ''' The tag name becomes a path segment, so a name containing a slash or another reserved
    ''' character needs escaping first, for example with Uri.EscapeDataString.
    ''' </summary>
    Public Const GETTAGBYNAME As String = "api/tag/by/name/"
    Public Const GETTAGS As String = "api/tag/list/" ' + Id (integer)

    Public Const GETIDENTIFYINGCOLUMNS As String = "api/participant/management/globalList/identifyingColumn/"
    Public Const OFFLINESUPPORTVALIDATE As String = "api/participant/management/verify-offline-support-column/"
    ''' <summary>
    ''' Polled-data routes follow the same list, list/info, archived and deleted pattern as the
    ''' template routes; the upload path uses the upload-with-tags segment.
    ''' </summary>
    Public Const UPLOADPOLLEDDATA As String = "api/polling/data/upload-with-tags"
    Public Const GETPOLLEDDATA As String = "api/polling/data/list"
    Public Const GETPOLLEDDATAINFO As String = "api/polling/data/list/info"

    Public Const ARCHIVEPOLLINGDATA As String = "api/polling/data/archive"
    Public Const UNARCHIVEPOLLINGDATA As String = "api/polling/data/unarchive"
    Public Const DELETEPOLLINGDATA As String = "api/polling/data/delete/"
    Public Const UNDELETEPOLLINGDATA As String = "api/polling/data/undelete"
    Public Const GETPOLLINGDATADETAILS As String = "api/polling/data/details/"
    Public Const GETARCHIVEDPOLLEDDATA As String = "api/polling/data/archived/list"
    Public Const GETARCHIVEDPOLLEDDATAINFO As String = "api/polling/data/archived/list/info"
    Public Const GETDELETEDPOLLEDDATA As String = "api/polling/data/deleted/list"

    ''' <summary>
    ''' Live polling routes: STARTPOLLINGWITHPL inserts with/pl before start, and the by/accesskey/
    ''' and by/uniqueid/ routes take the access key or unique id as the final segment.
    ''' </summary>
    Public Const STARTPOLLING As String = "api/polling/start"
    Public Const STARTPOLLINGWITHPL As String = "api/polling/with/pl/start"
    Public Const ENDPOLLING As String = "api/polling/end"
    Public Const GETOPENPOLLINGDETAILSBYACCESSKEY = "api/polling/open/details/by/accesskey/"
    Public Const GETPOLLINGPARTICIPANTBYUNIQUEID = "api/polling/participant/by/uniqueid/"
    Public Const SAVEPOLLINGPARTICIPANT As String = "api/polling/participant/save"
    Public Const SAVEPOLLINGMESSAGE As String = "api/polling/message/save"
    Public Const SAVEPARTICIPANTRESPONSE As String = "api/polling/participant/response/save"

    Public Const SAVEPOLLEDSLIDE As String = "api/polling/slide/data/save"
    Public Const UPDATEPOLLEDSLIDE As String = "api/polling/slide/data/update"
    Public Const ADDPOLLMETADATA As String = "api/polling/metadata/add"


    Public Const GETMESSAGESREPORT As String = "api/report/messages/"
    Public Const GETPARTICIPANTRESPONSESUMMARYREPORT As String = "api/report/participants/response/summary/"
    Public Const GETSLIDESRESPONSESUMMARYREPORT As String = "api/report/slides/response/summary/"

    Public Const ISSERVERUPDATED As String = "api/values/latest"
    ''' <summary>
    ''' This is the only path that begins with a slash. When it is resolved against a base address
    ''' with System.Uri, the leading slash replaces the base's whole path, so it lands at the host
    ''' root.
    ''' </summary>
    Public Const TUSFILES As String = "/files/"
    Public Const PARTICIPANTGROUPSLIST As String = "api/participant/management/participantGroups/list"
    Public Const PARTICIPANTGLOBALLISTINFO As String = "api/participant/management/globaList/metaData"
    Public Const UpdatePARTICIPANTGLOBALLISTINFO As String = "api/participant/management/globaList/metaData/update"
    ''' <summary>
    ''' Replace {participantGroupId} here and in GETPARTICIPANTGROUPMETADATA with the group id; for
    ''' example, 5 gives api/participant/management/participantGroup/5.
    ''' </summary>
    Public Const PARTICIPANTGROUP As String = "api/participant/management/participantGroup/{participantGroupId}"
    Public Const CREATEPARTICIPANTSINGLOBALLIST As String = "api/participant/management/globalList/participant/range/create"
    Public Const CREATEPARTICIPANTGROUP As String = "api/participant/management/participantGroup/create"
    Public Const ADDPARTICIPANTSTOGROUP As String = "api/participant/management/participantGroup/participant/add"
    Public Const GETPARTICIPANTGROUPMETADATA As String = "api/participant/management/participantGroup/metaData/{participantGroupId}"
    Public Const UPDATEPARTICIPANTGROUPMETADATA As String = "api/participant/management/participantGroup/metaData/update"

    ''' <summary>
    ''' Sits under api/participantlist rather than api/participant/management like its neighbours,
    ''' and takes a poll participant value after the final slash.
    ''' </summary>
    Public Const GETJOINEDPARTICIPANTINFO As String = "api/participantlist/join/participant/info/by/pollParticipant/"
    Public Const VALIDATEPARTICIPANTFROMGLOBALLIST As String = "api/participant/management/globalList/participant/validate/"
    Public Const CREATEPARTICIPANTINGLOBALLIST As String = "api/participant/management/globalList/participant/create"
    ''' <summary>
    ''' None of the QR-code or two-factor verification routes take a trailing value.
    ''' </summary>
    Public Const GETQRCODEURIANDKEY As String = "api/authentication/qrcode/key"
    Public Const VERIFYAUTHENTICATORAPPCODE As String = "api/authentication/verify/authenticator/app/code"
    Public Const VERIFYTWOFACTORCODE As String = "api/authentication/verify/twofa/code"
    Public Const VERIFYTWOFACTORRECOVERYCODE As String = "api/authentication/verify/twofa/recovery/code"

    Public Const GETEZVOTECONNECTBUILDBYBUILDNUMBER As String = "api/ezvoteconnect/build/by/buildnumber/"
    Public Const GETEZVOTECONNECTLATESTBUILD As String = "api/ezvoteconnect/build/latest"
    Public Const GETEZVOTECONNECTLASTELIGIBLEBUILD As String = "api/ezvoteconnect/build/before/expiry/"
    Public Const GETMODERATORLIST As String = "api/moderator/list"
    Public Const SENDMODERATORINVITATIONS As String = "api/moderator/send/session/invitation"
    Public Const GETPARTICIPANTGROUPCOLUMNNAMES = "api/participant/management/participantGroup/columnNames/"
End Class
