Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Caching
Imports Jallavik.Cms
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.CacheControl
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.CookieEncryption
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.EkException
Imports Jallavik.Cms.EkEnumeration
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Settings.User
Imports Jallavik.Cms.Site
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Extensions
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Jallavik.Cms.Service
Imports System.Collections.Generic
Imports System.Web.HttpContext
Imports System.Linq
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Extensions.System

Partial Public NotInheritable Class EkUser
    Implements DataIO.IPermission

#Region "Members"

#Region "groups"
    ''' <summary>
    ''' This function gets all the Cms users
    ''' </summary>
    ''' <param name="OrderBy">The fields to order the results by.</param>
    ''' <returns>A collection of users</returns>
    ''' <remarks>Uses to get the list of cms users</remarks>
    Public Function GetAllCmsUsersV4(ByVal OrderBy As String) As Collection
        ' Builds the list of CMS author users and adds a "DisplayUserName" entry to each record.
        ' Full administrators see every author. Callers holding only the UserAdmin or MemberAdmin
        ' role see the authors minus anyone in group 1. Any other caller gets the permission
        ' error.
        Dim callerId As Long = Me.m_iCallerId
        Dim resultCms As New Collection
        ' Stays Nothing until a permission branch fills it, so the Finally block can fall back to
        ' an empty collection when no branch completed.
        Dim cmsUser As Collection = Nothing
        Dim dimRecord As Collection
        Dim memberAdminUsers As Hashtable
        Dim cmsAdminUsers As Collection

        Try
            'If user has Administrator Permission > Get all cms users
            If IsAllowed(callerId, 0, "users", "IsAdmin", 0) Then

                resultCms = New EkUserRW(Me.m_RequestInfo).GetAllAuthorUsersV4(OrderBy)
                'add display username to the collection
                For Each dimRecord In resultCms
                    ' The "DisplayUserName" key is added to the record itself, so a record that
                    ' already held that key would make Collection.Add throw. The last argument 0
                    ' is the kind passed for user names in every user listing here.
                    dimRecord.Add(FormatDisplayName(dimRecord.Item("UserName"), (dimRecord.Item("Domain")), 0), "DisplayUserName")
                Next
                cmsUser = resultCms

                'Check if user is in the UserAdmin or MemberAdmin role
            ElseIf (IsARoleMember_UserAdmin() = True) Or (IsARoleMember_MemberAdmin() = True) Then

                resultCms = New EkUserRW(Me.m_RequestInfo).GetAllAuthorUsersV4(OrderBy)
                'add display username to the collection
                For Each dimRecord In resultCms
                    dimRecord.Add(FormatDisplayName(dimRecord.Item("UserName"), (dimRecord.Item("Domain")), 0), "DisplayUserName")
                Next
                ' Role-only callers get a fresh collection holding the same record objects that
                ' pass the filter. For example, authors with ids 5, 7 and 9, where 7 is in group
                ' 1, yield records 5 and 9.
                cmsUser = New Collection
                ' Lookup of group 1 members keyed by UserID, so each Contains check below is a
                ' hash lookup rather than a scan.
                memberAdminUsers = Me.GetUsersByGroupHT(1)
                For Each cmsAdminUsers In resultCms
                    If memberAdminUsers.Contains(cmsAdminUsers.Item("UserID")) = False Then
                        cmsUser.Add(cmsAdminUsers)
                    End If
                Next
            Else
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                ' Thrown inside the Try, so the Catch hands it to EkException.ThrowException like
                ' any other failure.
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Assigning to the function name in Finally sets the return value on every path that
            ' does not end in a propagating exception. If ThrowException rethrows, this value is
            ' discarded.
            If (IsNothing(cmsUser)) Then
                GetAllCmsUsersV4 = (New Collection)
            Else
                GetAllCmsUsersV4 = (cmsUser)
            End If

            resultCms = Nothing
            cmsUser = Nothing
            dimRecord = Nothing
            memberAdminUsers = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns membership users with a "DisplayUserName" added to each record. Unlike
    ''' GetAllCmsUsersV4, administrators and both admin roles all receive the same unfiltered list.
    ''' </summary>
    Public Function GetAllMemberShipUsersV4(ByVal OrderBy As String) As Collection
        Dim callerId As Long = Me.m_iCallerId
        Dim MemberUsers As New Collection
        Dim dimRecord As Collection
        Try
            'If user has Administrator Permission > Get all membership users
            If IsAllowed(callerId, 0, "users", "IsAdmin", 0) OrElse _
                (IsARoleMember_UserAdmin()) OrElse _
                (IsARoleMember_MemberAdmin()) _
            Then

                MemberUsers = New EkUserRW(Me.m_RequestInfo).GetAllMemberShipUsersV4(OrderBy)
                'add display username to the collection
                For Each dimRecord In MemberUsers
                    dimRecord.Add(FormatDisplayName(dimRecord.Item("UserName"), (dimRecord.Item("Domain")), 0), "DisplayUserName")
                Next

            Else
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            ' The return value is captured here, so clearing MemberUsers in Finally does not
            ' change what the caller receives.
            Return (MemberUsers)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            MemberUsers = Nothing
            dimRecord = Nothing
        End Try
        ' Reached only when EkException.ThrowException returns instead of throwing, which gives
        ' the caller an empty collection.
        Return (New Collection)
    End Function

    ''' <summary>
    ''' Returns the ids of the users in the specified group as keys of a hashtable.
    ''' </summary>
    ''' <param name="groupId">The ID of the group.</param>
    ''' <returns>A hashtable keyed by user id</returns>
    Protected Function GetUsersByGroupHT(Optional ByVal groupId As Long = 1) As Hashtable
        Dim UserColl As Collection
        Dim UserHT As Hashtable = Nothing
        Try
            ' Reuses the unchecked helper ordered by "username". The order is irrelevant because
            ' only ids are kept, but each record still gets its display name formatted.
            UserColl = pGetUsersByGroupv2_0(groupId, "username")
            UserHT = New Hashtable
            For Each UserRecord As Collection In UserColl
                ' Hashtable.Add rejects duplicate keys, so a user id listed twice raises
                ' ArgumentException, which goes to EkException.ThrowException. The value True is
                ' only a marker, because callers test key presence alone.
                UserHT.Add(UserRecord.Item("UserID"), True)
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Returns an empty table rather than Nothing when the lookup failed and ThrowException
            ' returned, so callers can call Contains without a null check.
            If (IsNothing(UserHT)) Then
                GetUsersByGroupHT = (New Hashtable)
            Else
                GetUsersByGroupHT = (UserHT)
            End If
            UserColl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a list of users in the specified group.
    ''' </summary>
    ''' <param name="groupId">The ID of the group.</param>
    ''' <param name="OrderBy">The comma-delimited fields to order the results by. ('firstname asc', 'firstname desc', 'lastname asc, firstname asc', 'lastname desc, firstname desc' etc...)</param>
    ''' <returns>A collection of users</returns>
    Public Function GetUsersByGroupv2_0(ByVal groupId As Long, ByVal OrderBy As String) As Collection
        Dim callerId As Long = Me.m_iCallerId
        Dim filteredData As Collection = Nothing
        Dim EveryoneHT As Hashtable
        Dim EveryoneColl As Collection
        Dim EveryoneUserColl As Collection
        Try
            ' Starts empty, so a role-only caller asking for group 1 gets an empty collection
            ' rather than Nothing.
            filteredData = New Collection
            ' Full administrators get the whole member list for any group, including group 1.
            If IsAllowed(callerId, 0, "users", "IsAdmin", 0) Then
                filteredData = pGetUsersByGroupv2_0(groupId, OrderBy)
            ElseIf (IsARoleMember_UserAdmin() = True) Or (IsARoleMember_MemberAdmin() = True) Then
                ' Role-only callers never see group 1's list. For other groups, members who also
                ' belong to group 1 are dropped; for example, group 4 with users 2, 3 and 8, where
                ' 3 is in group 1, yields 2 and 8.
                If groupId <> 1 Then
                    EveryoneHT = GetUsersByGroupHT(1)
                    EveryoneColl = pGetUsersByGroupv2_0(groupId, OrderBy)
                    For Each EveryoneUserColl In EveryoneColl
                        If Not EveryoneHT.Contains(EveryoneUserColl.Item("UserID")) Then
                            filteredData.Add(EveryoneUserColl)
                        End If
                    Next
                End If

            Else
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (IsNothing(filteredData)) Then
                GetUsersByGroupv2_0 = (New Collection)
            Else
                GetUsersByGroupv2_0 = (filteredData)
            End If
            filteredData = Nothing
            EveryoneHT = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a list of users in the specified group for a task.
    ''' </summary>
    ''' <param name="groupId">The ID of the group.</param>
    ''' <param name="OrderBy">The comma-delimited fields to order the results by. ('firstname asc', 'firstname desc', 'lastname asc, firstname asc', 'lastname desc, firstname desc' etc...)</param>
    ''' <returns>A collection of users</returns>
    Public Function GetTaskUsersByGroupv2_0(ByVal groupId As Long, ByVal OrderBy As String) As Collection
        ' Only checks that the caller is logged in and returns the group unfiltered, so group 1
        ' members stay in the list, unlike in GetUsersByGroupv2_0.
        Dim callerId As Long = Me.m_iCallerId
        Dim result As New Collection
        Try
            If IsAllowed(callerId, 0, "users", "IsLoggedIn", 0) = False Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            Return pGetUsersByGroupv2_0(groupId, OrderBy)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (New Collection)
    End Function

    Public Function GetAllUsersIdsByGroup(ByVal arGroupId As Long(), ByVal OrderBy As String) As Long()
        Dim callerId As Long = Me.m_iCallerId

        Try
            Dim dal As New EkUserRW(Me.m_RequestInfo)

            ' Any logged-in caller may read the ids. The array comes straight from the data layer,
            ' with no display-name formatting and no group 1 filtering.
            If IsAllowed(callerId, 0, "users", "IsLoggedIn", 0) = False Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            Return dal.GetAllUsersIdsByGroup(arGroupId, OrderBy)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' Returns Nothing rather than an empty array when ThrowException returns, so callers must
        ' check for Nothing.
        Return Nothing

    End Function

    ''' <summary>
    ''' Has no permission check of its own; the public wrappers above decide who reaches it. It
    ''' fetches the members and adds a "DisplayUserName" to every record.
    ''' </summary>
    Public Function pGetUsersByGroupv2_0(ByVal groupId As Long, ByVal OrderBy As String) As Collection
        Dim UserColl As New Collection
        Dim ResultColl As Collection

        Try
            UserColl = (New EkUserRW(Me.m_RequestInfo)).GetUsersByGroupv2_0(groupId, OrderBy)
            For Each ResultColl In UserColl
                ResultColl.Add(FormatDisplayName(ResultColl.Item("UserName"), (ResultColl.Item("Domain")), 0), "DisplayUserName")
            Next
            Return (UserColl)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            UserColl = Nothing
            ResultColl = Nothing
        End Try
        Return (New Collection)
    End Function


    ''' <summary>
    ''' Gets a list of users that are not assigned to the group.
    ''' </summary>
    ''' <param name="req">The group request.</param>
    ''' <returns>An array of users</returns>
    Public Function GetUsersNotInGroup(ByVal req As GroupRequest) As UserData()
        Dim callerId As Long = Me.m_iCallerId
        Dim result As UserData() = Nothing
        Dim i As Integer
        Try
            ' Passes when the caller has any one of the three rights. The failure is raised
            ' through ThrowException inside the Try, so the Catch below receives it again.
            If Not IsAllowed(callerId, 0, "users", "IsAdmin", 0) AndAlso Not IsARoleMember_UserAdmin() AndAlso Not IsARoleMember_MemberAdmin() Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException((New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))))
            End If

            result = New EkUserRW(Me.m_RequestInfo).GetUsersNotInGroup(req)

            ' The display-name kind depends on the request: 1000 when req.GroupType is 0, and 2000
            ' for any other group type. DisplayName is set on the returned UserData items in
            ' place.
            Dim reqTYpe As Integer = 1000
            If req.GroupType <> 0 Then
                reqTYpe = 2000
            End If
            ' A Nothing result from the data layer is returned as Nothing, without any formatting.
            If Not result Is Nothing Then
                For i = 0 To result.Length - 1
                    result(i).DisplayName = FormatDisplayName(result(i).Username, result(i).Domain, reqTYpe)
                Next
            End If

        Catch ex As Exception
            If Me.m_refMsg Is Nothing Then
                Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
            End If
            EkException.ThrowException(ex)
        End Try


        Return result

    End Function

    Public Function AddUserToGroupv2_0(ByVal UserID As Long, ByVal groupId As Long) As Boolean

        Dim callerId As Long = Me.m_iCallerId
        Try
            If ((IsAllowed(callerId, 0, "users", "IsAdmin", 0)) = False) AndAlso Not IsARoleMember_UserAdmin() AndAlso Not IsARoleMember_MemberAdmin() Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            ' The caller id is passed to pAddUserToGroup along with the target user and group.
            pAddUserToGroup(callerId, UserID, groupId)

            ' Returns False whenever the add completes, so the value does not signal success.
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function
    Public Sub AddUserToCommunityGroup(ByVal UserIds As String, ByVal groupId As Long)
        Try
            ' Replaces the community group id with its linked CMS group id. A result of zero or
            ' less means there is no linked group, and the call does nothing.
            groupId = (New EkUserRW(Me.m_RequestInfo)).GetCmsGroupForCommunityGroup(groupId)
            If groupId > 0 Then
                ' Override True bypasses the admin and role checks in AddUserToGroup, so any
                ' caller reaching this method can add users to the linked group.
                AddUserToGroup(UserIds, groupId, True)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub
    Public Sub AddUserToGroup(ByVal UserIds As String, ByVal groupId As Long)

        ' Keeps the permission check in force by passing Override False.
        AddUserToGroup(UserIds, groupId, False)

    End Sub
    Public Sub AddUserToGroup(ByVal UserIds As String, ByVal groupId As Long, ByVal Override As Boolean)
        Dim callerId As Long = Me.m_iCallerId
        Try
            ' The error is raised only when the caller lacks every one of the three rights and
            ' Override is False.
            If ((IsAllowed(callerId, 0, "users", "IsAdmin", 0)) = False _
                    AndAlso Not IsARoleMember_UserAdmin() AndAlso Not IsARoleMember_MemberAdmin() AndAlso Override = False) Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            Else
                ' UserIds goes to the data layer as the same string and is not parsed here.
                Call (New EkUserRW(Me.m_RequestInfo)).AddUserToGroup(UserIds, groupId)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub RemoveUserFromCommunityGroup(ByVal UserID As Long, ByVal groupId As Long)
        Try
            ' Uses the same mapping as AddUserToCommunityGroup; a non-positive id skips the
            ' removal.
            groupId = (New EkUserRW(Me.m_RequestInfo)).GetCmsGroupForCommunityGroup(groupId)
            If groupId > 0 Then
                DeleteCommunityUserFromGroup(UserID, groupId)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    Private Function DeleteCommunityUserFromGroup(ByVal UserID As Long, ByVal groupId As Long) As Boolean


        Dim callerId As Long = Me.m_iCallerId
        Try
            ' Calls the removal helper with ReturnDeleted False and without any permission check.
            pDeleteUserFromGroup(callerId, UserID, groupId, False)

            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Remove user from a group
    ''' </summary>
    ''' <param name="UserID">id of the user</param>
    ''' <param name="groupId">id of the group to remove user from</param>
    ''' <param name="ReturnDeleted">(typically false, to maintain prior behavior) This value determines if a group is returned when it is deleted.)</param>
    ''' <returns>False</returns>
    Public Function DeleteUserFromGroupv2_0(ByVal UserID As Long, ByVal groupId As Long, Optional ByVal ReturnDeleted As Boolean = False) As Boolean


        Dim callerId As Long = Me.m_iCallerId
        Try
            If ((IsAllowed(callerId, 0, "users", "IsAdmin", 0)) = False) AndAlso Not IsARoleMember_UserAdmin() AndAlso Not IsARoleMember_MemberAdmin() Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            ' ReturnDeleted is forwarded to pDeleteUserFromGroup, but the value returned here
            ' stays False either way.
            pDeleteUserFromGroup(callerId, UserID, groupId, ReturnDeleted)

            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

#End Region

#Region "Session/cookie"

    ''' <summary>
    ''' Logs the user out in the database and raises before- and after-logout events around the
    ''' work. It then clears the context user and expires the "ecm" and "ecmSecure" cookies. Every
    ''' path that returns a value returns False.
    ''' </summary>
    Public Function LogOutUser(ByVal UserID As Long, ByVal RandomNumber As String) As Boolean
        Dim SplitString() As String
        Dim UserData As UserData = Nothing
        Dim CmsUser As Collection = Nothing
        Dim encryptionEnabled As Boolean = False

        ' Read before the Try, so a failure while reading this setting is not handled by the Catch
        ' below.
        encryptionEnabled = EkFunctions.GetConfigBoolean("ek_EnableCookieEncryption", False)

        Try
            ' An empty token means there is nothing to log out, so it returns False without
            ' touching the database or cookies.
            If RandomNumber = "" Then
                Return (False)
            End If
            ' The token must hold at least two comma-separated parts. For example, "12,345" splits
            ' into "12" and "345", and "345" is passed to the data layer; "345" alone has an upper
            ' bound of 0 and is rejected.
            SplitString = Split(RandomNumber, ",")
            If UBound(SplitString) = 0 Then
                Throw _
                    (New Exception("Invalid Cookie - User Not Logged In"))
            End If

            Dim _db As New EkUserRW(Me.m_RequestInfo)
            ' The user record is loaded only to build UserData for the logout events. If the
            ' record is missing, both events are skipped but the logout still runs.
            CmsUser = _db.GetUserByID(UserID, False, False)
            If (CmsUser IsNot Nothing) Then
                UserData = ConvertUserData(CmsUser)
            End If

            If UserData IsNot Nothing Then
                OnBeforeLogout(UserData)
            End If

            ' CInt on a non-numeric second part throws here, before any cookie changes. The last
            ' argument is a fresh value from EkFunctions.Random between 1 and Integer.MaxValue.
            _db.LogOutUserv2_0(UserID, CInt(SplitString(1)), EkFunctions.Random(1, Integer.MaxValue))

            ' Without a valid context, the database logout has already happened, but context state
            ' and cookies are left alone and OnAfterLogout is not raised.
            If Not EkFunctions.IsContextValid() Then
                Return (False)
            End If

            UserContext.CurrentUsername = String.Empty

            ' UserContext.ClearData runs only when both a request context and a session exist.
            If Not HttpContext.Current Is Nothing AndAlso Not HttpContext.Current.Session Is Nothing Then
                UserContext.ClearData()
            End If

            Dim myCookies As HttpCookie = HttpContext.Current.Request.Cookies("ecm")
            If myCookies IsNot Nothing Then
                ' With encryption on, a cookie whose "user_id" value cannot be read directly is
                ' treated as encoded and decoded first. If decoding raises CryptographicException,
                ' the Catch below swallows it.
                If encryptionEnabled AndAlso myCookies("user_id") Is Nothing Then
                    myCookies = SecureCookie.Decode(myCookies)
                End If

                myCookies.Path = "/"
                myCookies.Values("user_id") = "0"
                ' An expiry one year in the past makes the browser delete the cookie. Setting
                ' "user_id" to "0" also clears the value if the cookie is kept anyway.
                myCookies.Expires = System.DateTime.UtcNow.AddYears(-1)
                ' The SameSite attribute is carried by appending it to the path text.
                myCookies.Path += ";sameSite=Lax;"
                ' Removing any cookie of the same name already in the response first keeps a
                ' single "ecm" entry.
                HttpContext.Current.Response.Cookies.Remove("ecm")

                ' When encryption is on, the cookie is re-encoded before sending, matching the
                ' decode step above.
                If encryptionEnabled Then
                    HttpContext.Current.Response.Cookies.Add(SecureCookie.Encode(myCookies))
                Else
                    HttpContext.Current.Response.Cookies.Add(myCookies)
                End If
            End If

            ' The "ecmSecure" cookie goes through the same decode, reset, expire and re-add steps
            ' as "ecm".
            Dim myCookies2 As HttpCookie = HttpContext.Current.Request.Cookies("ecmSecure")
            If myCookies2 IsNot Nothing Then
                If encryptionEnabled AndAlso myCookies2("user_id") Is Nothing Then
                    myCookies2 = SecureCookie.Decode(myCookies2)
                End If

                myCookies2.Path = "/"
                myCookies2.Values("user_id") = "0"
                myCookies2.Expires = System.DateTime.UtcNow.AddYears(-1)
                myCookies2.Path += ";sameSite=Lax;"
                HttpContext.Current.Response.Cookies.Remove("ecmSecure")

                If encryptionEnabled Then
                    HttpContext.Current.Response.Cookies.Add(SecureCookie.Encode(myCookies2))
                Else
                    HttpContext.Current.Response.Cookies.Add(myCookies2)
                End If
            End If
            If UserData IsNot Nothing Then
                OnAfterLogout(UserData)
            End If
            Return (False)
        Catch ex As Exception
            ' CryptographicException is swallowed so an unreadable cookie does not fail the
            ' logout. The function then returns its default False and skips any remaining cookie
            ' and event steps.
            If Not TypeOf ex Is System.Security.Cryptography.CryptographicException Then
                EkException.ThrowException(ex)
            End If
        Finally
        End Try

    End Function
#End Region

#End Region

#Region "Methods"

#Region "Groups"

    ''' <summary>
    ''' Retrieves groups that the user is currently assigned to.
    ''' </summary>
    ''' <param name="UserID">id of the user</param>
    ''' <param name="OrderBy">"groupid" to order by group id</param>
    ''' <returns>Returns a list of groups.</returns>
    <Obsolete("Use GetGroupsUserIsInv2_0(ByVal UserID As Long, ByVal OrderBy As EkEnumeration.GroupOrderBy)")>
    Public Function GetGroupsUserIsInv2_0(ByVal UserID As Long, ByVal OrderBy As String) As Collection
        Try
            ' ToLowerInvariant makes "groupid" match in any letter case. Any other text, including
            ' unknown values, orders by group name. A Nothing OrderBy raises
            ' NullReferenceException, which goes to ThrowException.
            If OrderBy.ToLowerInvariant = "groupid" Then
                Return GetGroupsUserIsInv2_0(UserID, EkEnumeration.GroupOrderBy.GroupId)
            Else
                Return GetGroupsUserIsInv2_0(UserID, EkEnumeration.GroupOrderBy.GroupName)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return New Collection
    End Function

    ''' <summary>
    ''' Retrieves groups that the user is currently assigned to.
    ''' </summary>
    ''' <param name="UserID">id of the user</param>
    ''' <param name="OrderBy">the order of the groups</param>
    ''' <returns>Returns a list of groups.</returns>
    Public Function GetGroupsUserIsInv2_0(ByVal UserID As Long, ByVal OrderBy As GroupOrderBy) As Collection
        Dim result, groups, group As Collection
        Dim callerId As Long = Me.m_iCallerId
        ' Computed before the Try, so a failure in this role lookup is not passed to
        ' EkException.ThrowException.
        Dim isRoleAdmin As Boolean = IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, callerId, False)

        Try

            ' Grants access to full administrators, to a logged-in caller asking about their own
            ' groups, and to the UserAdmin, MemberAdmin and CommunityAdmin roles.
            If (IsAllowed(callerId, 0, "users", "IsAdmin", 0)) OrElse _
                 (callerId = UserID AndAlso IsAllowed(callerId, 0, "users", "IsLoggedIn", 0)) OrElse _
                 (IsARoleMember_UserAdmin()) OrElse _
                 (IsARoleMember_MemberAdmin()) OrElse _
                 (isRoleAdmin) _
            Then

                groups = pGetGroupsUserIsInv2_0(UserID, OrderBy)

                For Each group In groups
                    ' Group records get a "DisplayGroupName" with kind 1, whereas the user
                    ' listings in this class pass 0.
                    group.Add(FormatDisplayName(group.Item("GroupName"), (group.Item("GroupDomain")), 1), "DisplayGroupName")
                Next
                Return (groups)
            Else
                result = New Collection
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            groups = Nothing
            group = Nothing
        End Try

        ' Reached only if ThrowException returns without throwing.
        Return (New Collection)
    End Function

#End Region
#End Region

End Class
