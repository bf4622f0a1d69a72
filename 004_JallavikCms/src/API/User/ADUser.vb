' Forwards Active Directory synchronization and mapping requests to the user API and hands back
' its results unchanged. Every method sets the shared userAPI field from UserApiInstance, makes
' one call on it with the same arguments, and runs restoreActualUserID with the User instance type
' in a Finally block, so that step follows both normal returns and exceptions. The class inherits
' User, so all of User's forwarding methods are also available on an ADUser instance. No method
' here checks its arguments; empty collections, null objects or out-of-range integer flags reach
' the user API exactly as given.
Imports System.Collections.Generic
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Common.EkEnumeration


Namespace API.User
Public Class ADUser
    Inherits User

    ' Methods
    Public Function DeSynchUsers(ByVal Flag As Boolean) As AdDeSyncUserData()
        ' Every method in this class assigns userAPI from UserApiInstance immediately before its
        ' single call, so the shared field always holds the current instance when the call is
        ' made.
        Try
            userAPI = UserApiInstance
            Return userAPI.DeSynchUsers(Flag)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function DeSynchUserGroups(ByVal Flag As Boolean) As AdDeSyncGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.DeSynchUserGroups(Flag)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' GroupPaths is typed Object, so the compiler accepts any value, and this method performs no
    ''' check before passing it on.
    ''' </summary>
    Public Sub AddADGroupToCMS(ByVal GroupPaths As Object)
        Try
            userAPI = UserApiInstance
            userAPI.AddADGroupToCMS(GroupPaths)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' UserNames and UserDomains arrive as two separate Collections; this method neither compares
    ''' their counts nor pairs their items before forwarding them.
    ''' </summary>
    Public Sub AddADUsersToCMSByUsername(ByVal UserNames As Collection, ByVal UserDomains As Collection)
        Try
            userAPI = UserApiInstance
            userAPI.AddADUsersToCMSByUsername(UserNames, UserDomains)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' Same signature and forwarding as User.GetADMapping; the Integer arguments Map, Exclude and
    ''' Editable are passed through without any range check.
    ''' </summary>
    Public Function GetADMapping(ByVal CallerId As Long, ByVal MapType As String, ByVal Map As Integer, ByVal Exclude As Integer, ByVal Editable As Integer) As AdMappingData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetADMapping(CallerId, MapType, Map, Exclude, Editable)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetADStatus() As AdSyncData
        Try
            userAPI = UserApiInstance
            ' GetADStatus is written without parentheses, which Visual Basic treats as an ordinary
            ' parameterless call.
            Return userAPI.GetADStatus
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetAvailableADGroups(ByVal Filter As String, ByVal Domain As String) As GroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAvailableADGroups(Filter, Domain)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Attributes and Filter are typed Object, so any value compiles; OrderBy and Domain are passed
    ''' on as plain strings.
    ''' </summary>
    Public Function GetAvailableADUsers(ByVal Attributes As Object, ByVal Filter As Object, ByVal OrderBy As String, ByVal Domain As String) As UserData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAvailableADUsers(Attributes, Filter, OrderBy, Domain)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetDomains(ByVal ShowAll As Integer, ByVal CheckIntegration As Integer) As DomainData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetDomains(ShowAll, CheckIntegration)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Sub MapCMSUserGroupToAD(ByVal GroupId As Long, ByVal GroupName As String, ByVal Domain As String)
        Try
            userAPI = UserApiInstance
            userAPI.MapCMSUserGroupToAD(GroupId, GroupName, Domain)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub MapCMSUserToAD(ByVal UserId As Long, ByVal UserName As String, ByVal Domain As String, ByVal PullInfo As Integer)
        Try
            userAPI = UserApiInstance
            userAPI.MapCMSUserToAD(UserId, UserName, Domain, PullInfo)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' The four Collections are handed over as given; this wrapper keeps no per-item relationship
    ''' between group ids, user names, domains and actions.
    ''' </summary>
    Public Sub SynchCMSGroupsToAD(ByVal GroupIds As Collection, ByVal UserNames As Collection, ByVal Domains As Collection, ByVal Actions As Collection)
        Try
            userAPI = UserApiInstance
            userAPI.SynchCMSGroupsToAD(GroupIds, UserNames, Domains, Actions)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub SynchCMSRelationshipsToAD(ByVal UserIds As Collection, ByVal GroupIds As Collection, ByVal Actions As Collection)
        Try
            userAPI = UserApiInstance
            userAPI.SynchCMSRelationshipsToAD(UserIds, GroupIds, Actions)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' PullInfo is an Integer flag forwarded as is, matching the parameter of the same name in
    ''' MapCMSUserToAD.
    ''' </summary>
    Public Sub SynchCMSUsersToAD(ByVal UserIds As Collection, ByVal UserNames As Collection, ByVal Domains As Collection, ByVal Actions As Collection, ByVal PullInfo As Integer)
        Try
            userAPI = UserApiInstance
            userAPI.SynchCMSUsersToAD(UserIds, UserNames, Domains, Actions, PullInfo)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' pagedata is typed Object, so its shape is up to the caller; it reaches UpdateADMapping
    ''' untouched alongside UserId.
    ''' </summary>
    Public Sub UpdateADMapping(ByVal UserId As Long, ByVal pagedata As Object)
        Try
            userAPI = UserApiInstance
            userAPI.UpdateADMapping(UserId, pagedata)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub UpdateADUsersGroups(ByVal UserName As String, ByVal Domain As String)
        Try
            userAPI = UserApiInstance
            userAPI.UpdateADUsersGroups(UserName, Domain)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' MaxReturn is forwarded without clamping, so a zero or negative value is interpreted by the
    ''' user API, not here.
    ''' </summary>
    Public Function GetCMSUsersToSync(ByVal MaxReturn As Integer) As UserData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetCMSUsersToSync(MaxReturn)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' The result is a Dictionary keyed by UserBaseData, so it can hold at most one UserGroupData
    ''' for each key object.
    ''' </summary>
    Public Function GetCMSRelationshipsToSyncWithActiveDirectory(ByVal MaxReturn As Integer) As Dictionary(Of UserBaseData, UserGroupData)
        Try
            userAPI = UserApiInstance
            Return userAPI.GetCMSRelationshipsToSyncWithActiveDirectory(MaxReturn)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Kept for callers of the array form; the Obsolete attribute makes the compiler warn them
    ''' toward GetCMSRelationshipsToSyncWithActiveDirectory.
    ''' </summary>
    <Obsolete("The return of this method is deprecated, use GetCMSRelationshipsToSyncWithActiveDirectory()")> _
    Public Function GetCMSRelationshipsToSync(ByVal MaxReturn As Integer) As UserGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetCMSRelationshipsToSync(MaxReturn)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetCMSGroupsToSync(ByVal MaxReturn As Integer) As GroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetCMSGroupsToSync(MaxReturn)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Takes a user name and domain rather than an id and is a Sub, so the caller sees no result
    ''' value and learns of failure only through an exception.
    ''' </summary>
    Public Sub UpdateUsersInfoFromAD(ByVal UserName As String, ByVal Domain As String)
        Try
            userAPI = UserApiInstance
            userAPI.UpdateUsersInfoFromAD(UserName, Domain)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

End Class
End Namespace
