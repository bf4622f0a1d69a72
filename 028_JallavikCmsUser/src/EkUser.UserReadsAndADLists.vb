Option Strict Off
Option Explicit On

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Messaging

Imports System.Data.SqlClient
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports Jallavik.Cms.Controls
Imports Jallavik.Cms.Common.ModelExtensions
Imports Jallavik.Cms.Interfaces.Providers.Roles
Imports DirectoryServices = System.DirectoryServices

Imports Interfaces=Jallavik.Cms.Common.Interfaces

Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Retrieves a collection of a folder admin's user object.  Throws an exception if user
    ''' does not have user permissions.
    ''' </summary>
    ''' <param name="FolderId">Folder ID</param>
    ''' <param name="id">User's ID</param>
    ''' <param name="ReturnDeleted">Type boolean, return deleted users when true</param>
    ''' <param name="GetPreference">Get the user preferences collection when true.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Allows a user with folder admin permission to perform GetUserByID() on all users in the folder
    ''' </remarks>
    Public Function GetUserByIDForFolderAdmin(ByVal FolderId As Int64, ByVal id As Int64, ByVal ReturnDeleted As Boolean, Optional ByVal GetPreference As Boolean = False) As Collection
        ' Starts empty so the Finally block and the error path always have a Collection to work
        ' with; the Return in the Try hands back the row fetched below.
        Dim ret As New Collection
        Dim caller_id As Int64 = m_RequestInfo.CallerId

        Dim DTCollection As New Collection
        Dim bIsMembershipAdmin, bIsCommunityAdmin, isAdmin As Boolean

        isAdmin = False

        ' Two role checks with different roles: bIsMembershipAdmin holds membership in the
        ' CommunityAdmin role, and bIsCommunityAdmin holds membership in the AdminUsers role. The
        ' check further down relies on these exact meanings, so follow the role ids rather than
        ' the variable names.
        bIsMembershipAdmin = IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, caller_id, False)
        bIsCommunityAdmin = IsARoleMember(EkEnumeration.CmsRoleIds.AdminUsers, caller_id, False)
        isAdmin = IsUserIdAdmin(caller_id)

        Try
            ' Access is granted if any one of these holds: the IsAdmin permission, the caller
            ' reading its own record while logged in, the user-admin or member-admin role, the
            ' AdminFolderUsers role on FolderId, or the CommunityAdmin role. A negative FolderId
            ' skips the folder role test entirely.
            If IsAllowed(caller_id, 0, "users", "IsAdmin", 0) OrElse (id = caller_id AndAlso IsAllowed(caller_id, 0, "users", "IsLoggedIn", 0)) _
                OrElse IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin() OrElse (FolderId >= 0 AndAlso IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, FolderId, caller_id, False)) OrElse bIsMembershipAdmin Then
                'User exists or valid user -----------------------------
                ret = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo).GetUserByIDv2_6(id, ReturnDeleted, GetPreference)

                ' An empty Collection from the data layer means no matching row, which includes
                ' deleted users when ReturnDeleted is False. This is reported as an exception, not
                ' as an empty result.
                If (ret.Count = 0) Then
                    ' m_refMsg is created lazily and then kept on the instance, so later calls
                    ' reuse the same message helper.
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: no user with id")))
                End If
                ' Compares against m_RequestInfo.UserId, while the permission test above uses
                ' CallerId. The membership-only restriction applies only when the two ids differ.
                If (m_RequestInfo.UserId <> id) Then
                    ' A caller whose only standing is the CommunityAdmin role may read only
                    ' membership users (MemberShipUser = 1). Holding AdminUsers or being an admin
                    ' lifts that limit.
                    If (ret("MemberShipUser") <> 1 And bIsMembershipAdmin = True AndAlso bIsCommunityAdmin = False AndAlso isAdmin = False) Then
                        If (m_refMsg Is Nothing) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                    End If
                End If
                ' Adds a computed display name under its own key. The last argument 0 selects user
                ' formatting; group lookups pass 1.
                ret.Add(FormatDisplayName(CType(ret("UserName"), String), CType(ret("Domain"), String), 0), "DisplayUserName")
                ' The raw Preferences entry is decoded by pUserPreferences and stored back under
                ' the same key. Remove must come first because Collection keys are unique and Add
                ' would otherwise throw.
                If (GetPreference = True) Then
                    'Decode values
                    DTCollection = pUserPreferences(ret("Preferences"))
                    ret.Remove("Preferences")
                    ret.Add(DTCollection, "Preferences")
                End If
            Else
                'Bad Permissions -----------------------------
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
            Return (ret)
        Catch ex As Exception
            ' All failures, including the permission and not-found exceptions thrown above, go
            ' through EkException.ThrowException. If that call returns, the caller receives an
            ' empty Collection.
            EkException.ThrowException(ex)
            Return (New Collection)
        Finally
            ' Clearing ret here does not change the value the Try block already returned, because
            ' the Return expression is evaluated before Finally runs.
            ret = Nothing
        End Try
    End Function

#Region "Community User Object"
    '
    '   Purpose: Get a User object by ID.
    '   One less parameter to call.
    '
    '---------------------------------------------------------------------
    Public Function GetCommunityUserByID(ByVal userId As Int64) As CommunityUserData
        ' Convenience overload that leaves preferences unloaded.
        Return GetCommunityUserByID(userId, False)
    End Function


    '
    '   Purpose: Get a Community User object by ID.
    '
    '---------------------------------------------------------------------
    Public Function GetCommunityUserByID(ByVal userId As Int64, ByVal retrievePreferences As Boolean) As CommunityUserData
        Dim userRW As Jallavik.Cms.DataIO.EkUserRW = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
        Dim result As CommunityUserData = Nothing

        ' The core user data comes from the data layer. Custom properties and preferences are then
        ' attached from separate lookups.
        result = userRW.GetCommunityUserByID(userId)
        result.AttributeList = GetUserCustomProperties(userId)
        If retrievePreferences = True Then
            ' Preferences are fetched by the user id passed as a string, decoded, and then
            ' converted into the typed UserPreference object.
            Dim DTCollection As Collection = userRW.GetUsersPreferences(CStr(userId))
            'Decode values
            DTCollection = pUserPreferences(DTCollection)

            result.UserPreference = GetUserPreferencesFromCollection(DTCollection)
        End If

        ' Assigning to the function name sets the return value, just as Return would.
        GetCommunityUserByID = result
    End Function

#End Region

    Public Function GetUserByIDv2_0(ByVal id As Int64, Optional ByVal GetPreference As Boolean = False) As Collection
        Dim DTCollection As New Collection
        Dim caller_id As Int64 = m_iCallerId
        Dim ret As New Collection

        Try
            ' Thin wrapper that always excludes deleted users and otherwise behaves like
            ' GetUserByID.
            ret = GetUserByID(id, False, GetPreference)
            Return (ret)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (New Collection)
        Finally
        End Try

    End Function

    Public Function GetActiveUserbyID(ByVal id As Int64) As Collection
        Dim ReturnDeleted As Boolean = False
        Dim GetPreference As Boolean = False
        Dim ret As New Collection
        Dim caller_id As Int64 = m_iCallerId
        Dim DTCollection As New Collection
        Dim dr As DataIO.EkUserRW
        Try

            dr = New DataIO.EkUserRW(m_RequestInfo)
            ' The internal admin account is read even when it is marked deleted; every other id
            ' excludes deleted users.
            If (id = EkConstants.InternalAdmin) Then
                ret = dr.GetUserByIDv2_6(id, True, GetPreference)
            Else
                ret = dr.GetUserByIDv2_6(id, ReturnDeleted, GetPreference)
            End If

            ' Unlike the other lookups, a missing user is not an error here: only the message
            ' helper is prepared, and the empty Collection is returned.
            If (ret.Count = 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
            Else
                ret.Add(FormatDisplayName(CType(ret("UserName"), String), CType(ret("Domain"), String), 0), "DisplayUserName")


                If (GetPreference = True) Then
                    'Decode values
                    DTCollection = pUserPreferences(ret("Preferences"))
                    ret.Remove("Preferences")
                    ret.Add(DTCollection, "Preferences")
                End If
                ' Any stored Password entry is replaced with an empty string. The key still exists
                ' for callers that read it, but no stored value leaves this method.
                If (EkFunctions.DoesKeyExist(ret, "Password")) Then
                    ret.Remove("Password")
                End If
                ret.Add("", "Password")
            End If
            Return (ret)
        Catch ex As Exception
            ' Errors propagate directly to the caller instead of going through
            ' EkException.ThrowException.
            Throw ex
        Finally
            ret = Nothing
            dr = Nothing
        End Try
    End Function


    Public Function GetActiveUserGroupbyID(ByVal id As Int64) As UserGroupData
        Dim ret As New Collection
        Dim caller_id As Int64 = m_iCallerId
        Dim UserGroup As UserGroupData = Nothing

        Try
            ' Any logged-in caller may read a group; no admin role is required.
            If (Not (IsAllowed(caller_id, 0, "users", "IsLoggedIn", 0))) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If


            ' The result is a keyed Collection; the typed UserGroupData below is built from its
            ' UserGroup* keys.
            ret = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo).GetUserGroupByIDv2_0(id)

            If (ret.Count = 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: no user with id")))
            End If
            ' Flag 1 formats the name as a group, and the result is read back below as
            ' GroupDisplayName.
            ret.Add(FormatDisplayName(CType(ret("UserGroupName"), String), CType(ret("UserGroupDomain"), String), 1), "DisplayUserGroupName")

            ' Always true at this point, because an empty result has already thrown above.
            If (ret.Count > 0) Then
                UserGroup = New UserGroupData()
                UserGroup.Id = CLng(ret("UserGroupID"))
                UserGroup.GroupName = CType(ret("UserGroupName"), String)
                UserGroup.GroupDomain = CType(ret("UserGroupDomain"), String)
                UserGroup.GroupPath = CType(ret("UserGroupPath"), String)
                ' MembershipGroup is stored as a value convertible by CBool, for example 0 or 1.
                UserGroup.IsMemberShipGroup = CBool(ret("MembershipGroup"))
                UserGroup.GroupDisplayName = CType(ret("DisplayUserGroupName"), String)
            End If


        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ret = Nothing
        End Try
        ' Returns Nothing when EkException.ThrowException returns instead of throwing.
        Return UserGroup
    End Function

    ''' <summary>
    ''' id is untyped; a value that CLng cannot convert raises InvalidCastException, which goes
    ''' through the same exception path.
    ''' </summary>
    Public Function GetUserEmailInfoByID(ByVal id) As Object
        Dim ret As New Collection
        Dim DTCollection As New Collection
        Try
            If (Not (IsAllowed(m_iCallerId, 0, "users", "IsLoggedIn", 0))) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            Else
                ' Reads the user without deleted records or preferences, then only adds
                ' DisplayUserName. The record is otherwise returned as stored.
                ret = New DataIO.EkUserRW(m_RequestInfo).GetUserByID(CLng(id), False, False)
                If (ret.Count = 0) Then
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: no user with id")))
                End If
                ret.Add(FormatDisplayName(CType(ret("UserName"), String), CType(ret("Domain"), String), 0), "DisplayUserName")
                Return (ret)

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (New Collection)
        Finally
            ret = Nothing
        End Try
    End Function

    Public Function GetMembershipUserByUserName(ByVal Username As String) As Collection
        Dim C As New Collection
        Try
            ' Not-found errors from GetUserByUsername surface through EkException.ThrowException
            ' rather than as an empty result.
            C = GetUserByUsername(Username)
            ' A user that exists but is not a membership user yields an empty Collection instead
            ' of an error.
            If Not C Is Nothing And Not CInt(C("MemberShipUser")) = 1 Then
                C = New Collection
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return C
    End Function

    '---------------------------------------------------------------------
    Public Function GetUserByUsername(ByVal Username As String) As Collection
        Dim ret As New Collection
        Try

            ' The data layer returns a Collection of user Collections, and an empty type string is
            ' passed for userNameTypes.
            ret = New DataIO.EkUserRW(m_RequestInfo).GetUsersByUserName(Username, "")
            If (ret.Count = 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: no user with id")))
            End If
            ' Only the first match (Collection indexes start at 1) is kept. Any further matches,
            ' for example from a comma-separated name list, are dropped.
            ret = ret(1)
            ' Any DisplayUserName already present is removed so the recomputed one can be added
            ' under the same unique key.
            If (EkFunctions.DoesKeyExist(ret, "DisplayUserName")) Then
                ret.Remove("DisplayUserName")
            End If
            ret.Add(FormatDisplayName(CType(ret("UserName"), String), CType(ret("Domain"), String), 0), "DisplayUserName")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (ret)
    End Function

    Public Function GetUserIdFromEmailAddress(ByVal emailAddress As String) As Long
        ' Stays 0 when the lookup fails and EkException.ThrowException returns.
        Dim emailId As Long = 0

        Try
            Dim userRW As New DataIO.EkUserRW(m_RequestInfo)
            emailId = userRW.GetUserIdFromEmailAddress(emailAddress)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return emailId

    End Function

    Public Function GetAvailableLDAPUsers(ByVal Attributes As Object, ByVal Filter As Object, ByVal OrderBy As String, ByVal Path As String, ByVal Recurse As Integer) As UserData()
        Dim arrADUsers() As UserData = Nothing
        Dim objUserRW As Jallavik.Cms.DataIO.EkUserRW
        Dim bFoundMatch As Boolean = False
        Dim sLdapUsersFQDN As String() = Nothing
        Dim colADUsers As ArrayList = Nothing
        Dim objADUser As UserData
        Dim i As Integer
        Dim sFQDN As String
        Dim siteSettings As New LDAPSettingsData
        Dim nCallerId As Int64 = m_iCallerId
        Dim adminName As String

        Try
            ' DirectCast requires the LDAPSettings site variable to be an LDAPSettingsData;
            ' anything else throws InvalidCastException.
            siteSettings = DirectCast((New Site.EkSite(m_RequestInfo)).GetSiteVariables()("LDAPSettings"), LDAPSettingsData)
            objUserRW = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            ' Starts as an empty array, so a failed call that returns still yields a zero-length
            ' array rather than Nothing.
            arrADUsers = CType(Array.CreateInstance(GetType(UserData), 0), UserData())


            If (IsAllowed(nCallerId, 0, "users", "IsAdmin", 0) OrElse _
                IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()) Then

                ' Searches the directory with the site connection string and the AD credentials
                ' carried on the request.
                arrADUsers = pGetLDAPUsers(siteSettings.ConnectionString, m_RequestInfo.ADUsername, m_RequestInfo.ADPassword, Path, nCallerId, Attributes, Filter, OrderBy, Recurse)

                ' Copied into an ArrayList so entries can be removed while scanning.
                colADUsers = New ArrayList(arrADUsers)
                ' Identifiers of users already in the CMS, built with the "uid=" prefix and ","
                ' separator. Array.BinarySearch below gives correct results only if this array is
                ' sorted in default string order and in lower case.
                sLdapUsersFQDN = objUserRW.GetAllFQDN("uid=", ",")
                ' The built-in account's user name is always filtered out of the results.
                adminName = CType((objUserRW.GetUserByID(EkConstants.BuiltIn, False, False)("Username")), String)

                'Compare FQDN 
                For i = colADUsers.Count - 1 To 0 Step -1

                    sFQDN = ""

                    objADUser = CType(colADUsers.Item(i), UserData)

                    If (objADUser.Username <> adminName) Then
                        If (objADUser.Domain <> "") Then
                            ' Example: Username "jdoe" with Domain "ou=staff,dc=ex" gives
                            ' "uid=jdoe,ou=staff,dc=ex" after lowercasing.
                            sFQDN = "uid=" & objADUser.Username & "," & objADUser.Domain
                            sFQDN = sFQDN.ToLower()
                        Else
                            ' With an empty domain the key keeps its trailing comma, for example
                            ' "uid=jdoe,", to match how the stored identifiers are built.
                            sFQDN = "uid=" & objADUser.Username & ","
                            sFQDN = sFQDN.ToLower()
                        End If

                        If Array.BinarySearch(Of String)(sLdapUsersFQDN, sFQDN) > -1 Then
                            bFoundMatch = True
                            colADUsers.RemoveAt(i)
                        End If
                    Else
                        bFoundMatch = True
                        colADUsers.RemoveAt(i)
                    End If

                    objADUser = Nothing
                Next

                ' The array is rebuilt only when something was removed; otherwise the directory
                ' result is returned unchanged.
                If (bFoundMatch = True) Then
                    arrADUsers = DirectCast(colADUsers.ToArray(GetType(UserData)), UserData())
                End If
            Else
                'Bad Permissions 
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objUserRW = Nothing
            objADUser = Nothing
        End Try
        Return (arrADUsers)
    End Function

    Public Function GetAvailableADUsers(ByVal Attributes As Object, ByVal Filter As Object, ByVal OrderBy As String, ByVal Domain As String) As UserData()
        Dim arrADUsers() As UserData = Nothing
        Dim objUserRW As Jallavik.Cms.DataIO.EkUserRW
        Dim bFoundMatch As Boolean = False
        Dim sADUsersFQDN As String() = Nothing
        Dim colADUsers As ArrayList = Nothing
        Dim objADUser As UserData
        Dim i As Integer
        Dim sFQDN As String
        Dim nCallerId As Int64 = m_iCallerId

        Dim adminName As String

        Try
            objUserRW = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            arrADUsers = CType(Array.CreateInstance(GetType(UserData), 0), UserData())


            If (IsAllowed(nCallerId, 0, "users", "IsAdmin", 0) OrElse _
                IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()) Then

                ' Same filtering as the LDAP variant, but the keys use the "name@domain" form.
                arrADUsers = pGetADUsers(nCallerId, Attributes, Filter, OrderBy, Domain)

                colADUsers = New ArrayList(arrADUsers)
                ' Stored identifiers with no prefix and "@" as the separator; they must be sorted
                ' and lowercased for the BinarySearch below.
                sADUsersFQDN = objUserRW.GetAllFQDN("", "@")
                adminName = objUserRW.GetUserByID(EkConstants.BuiltIn, False, False).Item("Username")

                'Compare FQDN 
                For i = colADUsers.Count - 1 To 0 Step -1

                    sFQDN = ""

                    objADUser = colADUsers.Item(i)

                    If Not (objADUser.Username = adminName) Then
                        If Not (objADUser.Domain = "") Then
                            ' Example: Username "Alice" with Domain "CORP" gives the key
                            ' "alice@corp".
                            sFQDN = objADUser.Username & "@" & objADUser.Domain
                            sFQDN = sFQDN.ToLower()
                        Else
                            sFQDN = objADUser.Username & "@"
                            sFQDN = sFQDN.ToLower()
                        End If

                        If Array.BinarySearch(Of String)(sADUsersFQDN, sFQDN) > -1 Then
                            bFoundMatch = True
                            colADUsers.RemoveAt(i)
                        End If
                    Else
                        bFoundMatch = True
                        colADUsers.RemoveAt(i)
                    End If

                    objADUser = Nothing
                Next

                If (bFoundMatch = True) Then
                    arrADUsers = DirectCast(colADUsers.ToArray(GetType(UserData)), UserData())
                End If
            Else
                'Bad Permissions 
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objUserRW = Nothing
            objADUser = Nothing
        End Try
        Return (arrADUsers)
    End Function

    '----------------------------------------------------------
    'GetADUsers
    Public Function GetADUsers(ByVal Attributes As Object, ByVal Filter As Object, ByVal OrderBy As String, ByVal Domain As String) As UserData()
        Dim arrADUsers() As UserData = Nothing
        Dim nCallerId As Int64 = m_iCallerId

        Try
            arrADUsers = CType(Array.CreateInstance(GetType(UserData), 0), UserData())

            If (IsAllowed(nCallerId, 0, "users", "IsAdmin", 0) OrElse _
                IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()) Then

                ' Returns the directory search unfiltered, including users who already exist in
                ' the CMS.
                arrADUsers = pGetADUsers(nCallerId, Attributes, Filter, OrderBy, Domain)
            Else
                'Bad Permissions 
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (arrADUsers)
    End Function



    Public Function AddADMemberShipGroupToCmsV4(ByVal GroupObj) As Boolean
        Dim ugName As String
        Dim i As Integer
        Dim Path As String
        Dim prevId As Int64
        Dim UserGroup As Collection
        Dim nCallerId As Int64 = m_iCallerId
        Dim allKeys As Object
        Try
            If (IsAllowed(nCallerId, 0, "users", "IsAdmin", 0) OrElse _
              IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()) Then
                ' GroupObj is late-bound (Option Strict Off). It must expose allkeys, Count and an
                ' indexer by key, and each value is a directory group identifier.
                allKeys = GroupObj.allkeys
                For i = 0 To GroupObj.Count - 1
                    UserGroup = New Collection
                    ugName = GroupObj(allKeys(i))

                    ' The CMS group name is derived from the identifier, and the description marks
                    ' the group as directory-sourced.
                    UserGroup.Add(GetGroupName(ugName), "UserGroupName")
                    UserGroup.Add("Added by AD", "Description")
                    Path = Jallavik.Cms.Common.EkConstants.GetDomainPath(ugName)
                    ' Success requires AddMemberShipGroupV4 to return 0; any other value throws.
                    ' Groups added earlier in the loop are left in place.
                    prevId = -CInt(AddMemberShipGroupV4(UserGroup, ugName, Path))
                    UserGroup = Nothing
                    If (prevId <> 0) Then
                        If (m_refMsg Is Nothing) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: generic add user group error")))
                    End If

                Next i

            Else
                'Bad Permissions 
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            ' Returns False on success too, so callers detect failure only through exceptions.
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    Public Function AddADGroupToCMS(ByVal GroupsPaths) As Boolean
        Dim strgroupname As String
        Dim groupPath As String
        Dim i As Integer
        Dim Path As String
        Dim nCallerId As Int64 = m_iCallerId
        Dim allKeys As Object
        Try
            If (IsAllowed(nCallerId, 0, "users", "IsAdmin", 0) OrElse _
              IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()) Then
                allKeys = GroupsPaths.allkeys
                For i = 0 To GroupsPaths.Count - 1
                    groupPath = GroupsPaths(allKeys(i))
                    strgroupname = GetGroupName(groupPath)
                    Path = Jallavik.Cms.Common.EkConstants.GetDomainPath(groupPath)

                    ' As above, a nonzero result from AddUserGroupv2_0 aborts the loop. Groups
                    ' already added stay added.
                    If (-AddUserGroupv2_0(strgroupname, groupPath, Path) <> 0) Then
                        If (m_refMsg Is Nothing) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: generic add user group error")))
                    End If
                Next i
            Else
                'Bad Permissions 
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    Public Function GetAvailableADGroups(ByVal Filter As String, ByVal Domain As String) As Collection
        Dim ADgroup As Collection
        Dim someGroups As Collection
        Dim objUserRW As Jallavik.Cms.DataIO.EkUserRW
        Dim aduser As Jallavik.Cms.User.EkADUser
        Dim ugroups As Collection
        Dim group As Collection
        Dim cnt As Integer
        Dim cnt2 As Integer
        Dim aad As Jallavik.Cms.AdMappingData
        Dim nCallerId As Int64 = m_iCallerId

        Try
            objUserRW = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            aduser = New EkADUser(m_RequestInfo)


            If (IsAllowed(nCallerId, 0, "users", "IsAdmin", 0) OrElse _
              IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()) Then
                Dim tt As Integer = 1
                ' Every directory group matching Filter in Domain is loaded. Groups already known
                ' to the CMS are then removed from this Collection.
                ADgroup = aduser.GetAllGroups(Filter, Domain, tt)
                ' Compared against at most 3000 visible CMS groups ordered by name; groups beyond
                ' that limit are not matched.
                ugroups = objUserRW.GetAllVisibleUserGroupsV4(3000, "usergroup_name", True, "", 0, Nothing)
                ' The first group mapping supplies a CmsName that is excluded from the list. With
                ' no mapping the method throws instead of returning groups.
                Dim admapArray As Jallavik.Cms.AdMappingData() = objUserRW.GetADMappingArray("group", 0, 1, 2) 'GET MAPPING
                If (admapArray.Length = 0) Then
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information")))
                End If
                aad = admapArray(0)
                Dim p1 As String
                Dim p2 As String
                Dim astr() As String
                ' Walks the 1-based Collection backwards because matched entries are removed from
                ' it.
                For cnt = ADgroup.Count To 1 Step -1
                    someGroups = ADgroup.Item(cnt)
                    For cnt2 = 1 To ugroups.Count
                        group = ugroups.Item(cnt2)
                        p1 = (someGroups("GroupPath").ToString()).ToLower()
                        p2 = (group("GroupPath").ToString()).ToLower()
                        ' Normalizes paths that contain "/cn=": the part before the first slash is
                        ' dropped and the remaining slashes are removed. For example,
                        ' "ldap/cn=admins,dc=ex" becomes "cn=admins,dc=ex".
                        If (p1.ToLower().IndexOf("/cn=") > -1) Then
                            astr = Split(p1, "/")
                            astr(0) = ""
                            p1 = Join(astr, "")
                        End If
                        If (p2.ToLower().IndexOf("/cn=") > -1) Then
                            astr = Split(p2, "/")
                            astr(0) = ""
                            p2 = Join(astr, "")
                        End If
                        ' A directory group is dropped when both its name and its normalized,
                        ' lowercased path match an existing CMS group.
                        If (someGroups("GroupName") = group("GroupName") And p1 = p2) Then
                            ADgroup.Remove(cnt)
                            Exit For
                        ElseIf (someGroups("GroupName") = aad.CmsName) Then
                            ADgroup.Remove(cnt)
                            Exit For
                        End If
                        group = Nothing
                    Next
                    someGroups = Nothing
                Next
            Else
                'Bad Permissions 
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            ' The remaining directory groups are those not yet present in the CMS.
            Return (ADgroup)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (New Collection)
        Finally
            aduser = Nothing
            objUserRW = Nothing
            someGroups = Nothing
            group = Nothing
        End Try

    End Function

End Class
