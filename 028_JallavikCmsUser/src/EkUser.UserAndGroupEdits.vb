Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Contracts
Imports Jallavik.Cms.Contracts.Event.User
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.EventLog
Imports Jallavik.Cms.Extensibility.User
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Permission
Imports Jallavik.Cms.Notifications
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Personalization
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.WorkAlert
Imports System.DirectoryServices
Imports System.Web
Imports System.Web.SessionState

Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

#Region "AD User Group Methods"

#Region "GetADGroups"
    ''' <summary>
    ''' Returns all the AD groups for a given filter.
    ''' </summary>
    ''' <param name="Filter">OU or group filter</param>
    ''' <param name="Domain">AD Domain in which to search</param>
    ''' <returns>Collection of AD groups</returns>
    ''' <remarks></remarks>
    Public Function GetADGroups(ByVal Filter As String, ByVal Domain As String) As Collection
        Dim myADCol As Collection
        Dim adMap As AdMappingData
        Dim CallerId As Integer
        Dim Countx As Integer
        Dim GroupTypeId As Integer

        CallerId = Me.m_iCallerId
        Try
            Dim myUserAPI As New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)
            Dim adUserApi As New EkADUser(Me.m_RequestInfo)

            ' Access gate: the caller needs the "IsAdmin" permission on "users" or one of the
            ' user-admin or member-admin roles; anyone else reaches the Else branch and gets the
            ' permission error.
            If (Me.IsAllowed(CallerId, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin) Then
                GroupTypeId = 1

                ' The group type id 1 is passed to GetAllGroups unchanged. Each item in the result
                ' is itself a Collection keyed by "GroupName", which is how the removal loop below
                ' reads it.
                myADCol = CType(adUserApi.GetAllGroups(Filter, Domain, GroupTypeId), Collection)  'All AD groups
                ' An empty AD result is treated as a failure, not as an empty list, so callers
                ' never get an empty collection from this check.
                If myADCol.Count = 0 Then
                    ' The message helper is created on first need and kept in m_refMsg, so later
                    ' errors from this instance reuse it; the same check-then-create step comes
                    ' before every Throw in this class.
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: Could not retrieve AD UserGroup info"))
                End If

                'Validate data input returned error Or no record
                If myUserAPI.GetADMappingArray("group", 1, 0, 2).Length = 0 Then
                    ' This first mapping query only checks that something exists. Its rows are
                    ' discarded, and the query below, called with different flag arguments,
                    ' supplies the row that is actually used.
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
                End If

                'Get CMS AD user group
                Dim adMaps As AdMappingData() = myUserAPI.GetADMappingArray("group", 0, 1, 2)
                ' Only the first mapping row is used; its CmsName is the group name removed from
                ' the AD list.
                If adMaps.Length = 0 Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
                Else
                    adMap = adMaps(0)
                End If

                'remove cms AD group for current AD groups to avoid two CMS AD group in the selection box
                'Below loop from back to forward so do not corrupt the reference for next remove, when removing adds update the collection index reference
                For Countx = myADCol.Count To 1 Step -1
                    ' Matching is plain string equality between GroupName and CmsName, and Exit
                    ' For stops after the first match found from the end. For example, with five
                    ' groups and a match at index 3, only item 3 is removed and items 4 and 5 are
                    ' untouched.
                    If (CType(myADCol.Item(Countx), Collection)("GroupName") = adMap.CmsName) Then
                        myADCol.Remove(Countx)
                        Exit For
                    End If
                Next
            Else
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
            ' Returns the AD groups minus the one matching the CMS mapping.
            Return myADCol
        Catch ex As Exception
            ' Every error thrown above, including the permission and lookup errors, is passed to
            ' EkException.ThrowException. If that call returns, control falls through to the empty
            ' collection below.
            EkException.ThrowException(ex)
        End Try
        Return New Collection
    End Function
#End Region

#End Region
#Region "User Methods"

#Region "GetAllUsersv2_0"
    ''' <summary>
    ''' Get all users from the CMS
    ''' </summary>
    ''' <param name="OrderBy">Column to sort by.  See UserProperty for available keys</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllUsersv2_0(ByVal OrderBy As String) As Collection
        Dim cCollection As New Collection
        Dim CallerId As Integer
        CallerId = Me.m_iCallerId
        Try
            ' Same three-way admin gate as GetADGroups; the order argument is passed through
            ' unchanged to pGetAllUsers.
            If (Me.IsAllowed(CallerId, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin) Then
                cCollection = Me.pGetAllUsers(CallerId, OrderBy)
            Else
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
            Return cCollection
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing the local here does not affect the caller, because the Return above has
            ' already taken the reference before Finally runs.
            cCollection = Nothing
        End Try
        Return New Collection
    End Function
#End Region
#Region "DeleteUserByIDv2_0"
    ''' <summary>
    ''' delete a user given a userid
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteUserByIDv2_0(ByVal id As Long) As Boolean
        Dim DeleteDocsOwnedByUserID As Boolean = False '=true == delete; =false ==> assign current user as owner
        Dim rCollection As New Collection
        Dim altCol As New Collection
        Dim PermissionCollection As New Collection
        Dim rstable As Collection
        Dim userGroups As Collection
        Dim groupCol As Collection
        Dim erw As EkContentRW
        Dim ecm As EkContent
        Dim iResult As Boolean
        Dim CallerId As Long
        Dim id_str As String
        Dim orig_LanguageID As Integer
        Dim user_id_str As String
        Dim urw As New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)

        CallerId = Me.m_iCallerId

        ' The language is saved because the permission loop below switches
        ' m_RequestInfo.ContentLanguage per row and per approval language. It is restored after
        ' the loop and again in Finally, so a failure mid-loop does not leave the shared request
        ' info on another language.
        orig_LanguageID = Me.m_RequestInfo.ContentLanguage
        Try
            ' Self-deletion is refused before any permission check is made.
            If (CallerId = id) Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: delete yourself problem"))
            ElseIf id = 888888888 Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: can not delete explorer user"))
            End If
            ' These role flags do two jobs: they give CommunityAdmin members another way through
            ' the gate below, and they limit callers whose only right is that role.
            Dim isCurrentUserInUserAdminRole As Boolean = Me.IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, CallerId, False)
            Dim isCurrentUserInContributorAdminRole As Boolean = Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminUsers, CallerId, False)
            Dim isCurrentUserSiteAdmin As Boolean = Me.IsUserIdAdmin(CallerId)

            ' Besides the usual admin rights, the caller passes if their id equals
            ' EkConstants.InternalAdmin or if they hold the CommunityAdmin role.
            If (Me.IsAllowed(CallerId, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin OrElse CallerId = EkConstants.InternalAdmin OrElse isCurrentUserInUserAdminRole) Then

                ' The workflow check runs before any data is touched, so a refused user is left
                ' fully intact.
                If Not (urw.IsAdvancedWorkflowUserRemovable(id, False)) Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("lbl Contentworkflow UserRemovable"))
                End If

                rCollection = Me.GetUserByID(id, False, False)
                ' A caller whose only right is CommunityAdmin (not AdminUsers and not site admin)
                ' may delete only users whose MemberShipUser is 1. For example, such a caller
                ' deleting a user with MemberShipUser 0 gets the permission error.
                If rCollection("MemberShipUser") <> 1 And isCurrentUserInUserAdminRole And Not isCurrentUserInContributorAdminRole And Not isCurrentUserSiteAdmin Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
                End If

                erw = New EkContentRW(Me.m_RequestInfo)
                userGroups = Me.pGetGroupsUserIsInv2_0(id, "")
                Dim isCurentUserEveryone As Boolean = False
                ' Checks whether the target user belongs to group 1.
                For Each groupCol In userGroups
                    If groupCol("UserGroupID") = 1 Then
                        isCurentUserEveryone = True
                        Exit For
                    End If
                Next

                ' For a member of group 1, that group's members are counted. Zero members raises
                ' the generic error, and exactly one member raises "can not delete only admin".
                ' With two or more members, deletion goes on.
                If isCurentUserEveryone Then
                    rCollection = urw.GetUsersByGroupv2_0(1, "UserID")
                    If rCollection.Count = 0 Then
                        If Me.m_refMsg Is Nothing Then
                            Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(Me.m_refMsg.GetMessage("com: generic user deletion problem"))
                    ElseIf rCollection.Count = 1 Then
                        DeleteUserByIDv2_0 = True
                        If Me.m_refMsg Is Nothing Then
                            Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(Me.m_refMsg.GetMessage("com: can not delete only admin"))
                    End If
                End If

                ' Each row describes one permission the user holds, with FolderID, ContentID and
                ' ContentLanguage columns.
                rstable = erw.GetUserPermissionsListByID(id)
                ' A fresh keyed PermissionCollection is built for each row. It is replaced at the
                ' end of the row because Collection.Add throws on a duplicate key, so reusing it
                ' would fail on the second row.
                For Each altCol In rstable
                    'For the first try just delete the -users- permissions.
                    ecm = New Jallavik.Cms.Content.EkContent(Me.m_RequestInfo)
                    PermissionCollection.Add(id, "UserID", Nothing, Nothing)
                    PermissionCollection.Add("", "UserGroupID", Nothing, Nothing)
                    PermissionCollection.Add(altCol("FolderID"), "FolderID", Nothing, Nothing)
                    PermissionCollection.Add(altCol("ContentID"), "ContentID", Nothing, Nothing)
                    ' The membership flag is added only when rCollection has that key; the
                    ' permission deletion receives it as "isMembershipUser".
                    If EkFunctions.DoesKeyExist(rCollection, "MemberShipUser") Then
                        PermissionCollection.Add(rCollection("MemberShipUser"), "isMembershipUser", Nothing, Nothing)
                    End If
                    ' The row's language is applied only when the row has one; otherwise the
                    ' current language is kept.
                    If Len(altCol("ContentLanguage")) <> 0 Then
                        m_RequestInfo.ContentLanguage = CLng(altCol("ContentLanguage"))
                    End If
                    'delete user from tblContentApprovalData
                    Dim permissionLanguage As Integer = Me.m_RequestInfo.ContentLanguage
                    ' Approval entries are deleted once for each distinct approval language, and
                    ' then the permission's own language is restored before the permission itself
                    ' is deleted. For example, with a permission in language 10 and approvals in
                    ' 10 and 20, approvals are deleted under 10 and 20, then the permission under
                    ' 10.
                    Dim distinctAppLanguageResult As Collection = erw.GetDistinctApprovalLanguages(id)

                    If distinctAppLanguageResult.Count <> 0 Then
                        For Each distinctAppLanguage_row As Collection In distinctAppLanguageResult

                            Me.m_RequestInfo.ContentLanguage = CLng(distinctAppLanguage_row("ApprovalLanguage"))

                            iResult = ecm.DeleteItemApprovalv2_0(PermissionCollection)
                        Next
                    End If
                    Me.m_RequestInfo.ContentLanguage = permissionLanguage
                    iResult = ecm.DeleteItemPermissionv2_0(PermissionCollection)
                    PermissionCollection = Nothing
                    PermissionCollection = New Collection
                Next
                ' The caller's original language is restored before task reassignment, so the task
                ' queries are not filtered by the last permission row's language.
                Me.m_RequestInfo.ContentLanguage = orig_LanguageID
                ' Assign any task group of this user as CurrentUser
                Dim tCriteria As Jallavik.Cms.TaskCriteria = New Jallavik.Cms.TaskCriteria()
                ' Finds tasks assigned to the user. RecordsPerPage is set to Integer.MaxValue so
                ' one page holds every match.
                tCriteria.AddFilter(Jallavik.Cms.Common.TaskProperty.AssignedToId, CriteriaFilterOperator.EqualTo, id)
                tCriteria.PagingInfo.RecordsPerPage = Integer.MaxValue
                Dim assignedTaskList As List(Of TaskData) = ObjectFactory.GetTaskManager().GetList(tCriteria)
                ' Task ids are joined with commas, so tasks 4, 7 and 9 give "4,7,9". No tasks
                ' gives an empty string, and the reassignment call is skipped.
                user_id_str = String.Join(",", assignedTaskList.Select(Function(x) x.Id))

                If Len(user_id_str) > 0 Then
                    ' The call for assigned tasks and the call for created tasks below differ in
                    ' which id slot carries CallerId and in the final flag.
                    iResult = New EkTask(Me.m_RequestInfo).SetUserForTasks(user_id_str, 1, 0, CallerId, True)
                End If

                ' Assign any task group of which this user created as the task creator as CurrentUser
                Dim tCriteria1 As Jallavik.Cms.TaskCriteria = New Jallavik.Cms.TaskCriteria()
                tCriteria1.AddFilter(Jallavik.Cms.Common.TaskProperty.CreatedById, CriteriaFilterOperator.EqualTo, id)
                tCriteria1.PagingInfo.RecordsPerPage = Integer.MaxValue
                ' A second query, filtered on CreatedById, finds tasks the user created.
                Dim createdTaskList As List(Of TaskData) = ObjectFactory.GetTaskManager().GetList(tCriteria1)
                id_str = String.Join(",", createdTaskList.Select(Function(x) x.Id))
                If Len(id_str) > 0 Then
                    ' iResult now holds this call's result, replacing the earlier one; the history
                    ' step below depends on it.
                    iResult = New EkTask(Me.m_RequestInfo).SetUserForTasks(id_str, 1, CallerId, 0, False)
                End If

                ' The user is read again with the first flag True. Its Username goes into the task
                ' history note.
                rCollection = Me.GetUserByID(id, True, False)

                ' Disassociate Replies From User
                erw.DisassociateRepliesFromUser(id)

                ' A history note is written only when there were created tasks and the last
                ' SetUserForTasks returned False.
                If iResult = False And id_str <> "" Then
                    'Create task history for the tasks.
                    iResult = New EkTaskHistory(Me.m_RequestInfo).AddHistoryAndNoteForTasks(id_str, CallerId, CType(TaskAction.DeleteUser, Integer), id, "Assigned user " & rCollection("Username") & " is deleted")
                End If

                ' A True iResult at this point raises the generic deletion error before the user
                ' row is removed.
                If iResult Then
                    DeleteUserByIDv2_0 = True
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: generic user deletion problem"))
                End If

                ' The final removal. DeleteDocsOwnedByUserID decides how the user's documents are
                ' handled, and a True result raises the generic error.
                iResult = urw.DeleteUserv2_0(id, DeleteDocsOwnedByUserID)
                If iResult Then
                    DeleteUserByIDv2_0 = True
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: generic user deletion problem"))
                End If
            Else
                DeleteUserByIDv2_0 = True
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
            ' A run that gets this far without an exception returns False.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Runs on every exit path, so the request language is back to its value from the start
            ' even after a failure.
            Me.m_RequestInfo.ContentLanguage = orig_LanguageID
            erw = Nothing
            rCollection = Nothing
            ecm = Nothing
            PermissionCollection = Nothing
            rstable = Nothing
            altCol = Nothing
            groupCol = Nothing
            userGroups = Nothing
        End Try
    End Function
#End Region
#Region "AddUserv2_0"
    ''' <summary>
    ''' creates a user for web explorer
    ''' </summary>
    ''' <param name="UserObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddUserv2_0(ByRef UserObj As Collection) As Boolean
        Dim CallerId As Long = Me.m_iCallerId

        Try
            ' Delegates with the fixed user type 1000; AddMemberShipUserV4 uses 2000.
            Return AddUserByUserTypeV4(CallerId, 1000, UserObj)
        Catch ex As Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString & " [EkUser->AddUserv2_0]")
        End Try
    End Function
#End Region

#Region "UpdateUser"

    Public Function AddMember(ByVal data As UserData) As Long
        Try
            ' The keyed collection is passed ByRef, so the add call can write to it.
            Dim userObj As Collection = ConvertUserdataToCol(data)

            AddMemberShipUserV4(userObj)

            ' The new id is read back from the collection afterwards. If "UserID" was not written,
            ' 0 is returned, and 0 is also the default result if ThrowException returns.
            If (EkFunctions.DoesKeyExist(userObj, "UserID")) Then
                Return userObj.Item("UserID")
            Else
                Return 0
            End If
        Catch e As Exception
            EkException.ThrowException(e)
        End Try
    End Function

    Public Sub UpdateUser(ByVal data As UserData)
        Dim UserObj As New Collection
        ' The empty collection created on the line above is replaced by the converted one.
        UserObj = ConvertUserdataToCol(data)
        ' The id is added under "UserID" because UpDateUserv2_0 uses that key both for the user
        ' lookup and for the self-edit check.
        UserObj.Add(data.Id, "UserID")
        UpDateUserv2_0(UserObj)
    End Sub

#End Region

#Region "AddMemberShipUserV4"

    Public Function AddMemberShipUserV4(ByRef UserObj As Collection) As Boolean
        Dim CallerId As Long = Me.m_iCallerId
        ' User type 2000 separates membership users from the type 1000 users created by
        ' AddUserv2_0.
        Return AddUserByUserTypeV4(CallerId, 2000, UserObj)
    End Function

    Public Function AddMemberShipUserV4(ByRef UserObj As Collection, ByVal sendActivationEmail As Boolean) As Boolean
        Dim CallerId As Long = Me.m_iCallerId
        ' Same as the overload above, but the caller chooses whether the activation email is sent.
        Return AddUserByUserTypeV4(CallerId, 2000, UserObj, sendActivationEmail)
    End Function

#End Region

#Region "UpdateForumPropertiesbyID"

    ''' <summary>
    ''' UpdateForumPropertiesbyID
    ''' </summary>
    ''' <param name="userId"></param>
    ''' <param name="displayname"></param>
    ''' <param name="editoroptions"></param>
    ''' <param name="signature"></param>
    ''' <param name="avatar"></param>
    ''' <param name="pagesize"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Updates the forum properties for the given userId
    ''' </remarks>
    Public Function UpdateForumPropertiesbyID(ByVal userId As Long, ByVal displayname As String, ByVal editoroptions As String, ByVal signature As String, ByVal avatar As String, ByVal pagesize As Integer) As Boolean
        Dim myUserAPI As New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)
        Dim retVal As Boolean = False

        Try
            ' A direct pass-through to the data layer. retVal stays False if the handler below
            ' returns instead of throwing.
            retVal = myUserAPI.UpdateForumPropertiesbyID(userId, displayname, editoroptions, signature, avatar, pagesize)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return retVal
    End Function
#End Region

#Region "UpdateAcceptedTermsbyID"

    Public Sub UpdateAcceptedTermsbyID(ByVal userId As Long, ByVal Accepted As Boolean)
        Dim myUserAPI As New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)
        Try
            ' A direct pass-through; errors go through EkException like the rest of this class.
            myUserAPI.UpdateAcceptedTermsbyID(userId, Accepted)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region

#Region "UpDateUserv2_0"
    ''' <summary>
    ''' update a user giva  UserObj collection
    ''' </summary>
    ''' <param name="UserObj"> key is from UserProperty</param>
    ''' <returns></returns>
    ''' <remarks>The cached time zone of the current user is cleared on update.</remarks>
    Public Function UpDateUserv2_0(ByVal UserObj As Collection) As Boolean
        Dim rCollection As Collection
        Dim CallerId As Long
        Dim IsAllowed As Boolean
        CallerId = Me.m_iCallerId

        ' The target user is read outside the Try, so an error here (for example a missing
        ' "UserID" key) does not go through EkException.
        rCollection = New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo).GetUserByID(UserObj("UserID"), True, False)
        Try
            ' Full rights come from admin permission or the admin roles, or from CommunityAdmin
            ' when the target's MemberShipUser is 1.
            IsAllowed = (Me.IsAllowed(CallerId, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin OrElse _
                         (rCollection("MemberShipUser") = 1 And Me.IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, CallerId, False)))
            ' Without full rights, a caller may edit only their own record. For example, caller 15
            ' editing user 15 proceeds with IsAllowed False, while editing user 16 raises the
            ' permission error.
            If Not IsAllowed AndAlso CallerId <> CLng(UserObj("UserID")) Then
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
            ' IsAllowed is passed on so pUpdateUser can tell an admin edit from a self-edit.
            UpDateUserv2_0 = Me.pUpdateUser(CallerId, UserObj, IsAllowed)

            'clear the cached time zone if the user is current
            If ((CallerId = CLng(UserObj("UserID"))) AndAlso EkFunctions.IsContextValid()) Then

                Dim requestInfo As New RequestInformationManager()
                If (Not String.IsNullOrEmpty(requestInfo.GetCookieValue("ekTimeZone"))) Then
                    requestInfo.SetCookieValue("ekTimeZone", "-1")
                End If
                ' Session can be Nothing, for example where session state is off, so it is checked
                ' first and AndAlso short-circuits.
                If Not (HttpContext.Current.Session Is Nothing) AndAlso (Not String.IsNullOrEmpty(HttpContext.Current.Session("ekTimeZone"))) Then
                    HttpContext.Current.Session.Remove("ekTimeZone")
                End If

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        'DO NOT PUT CODE HERE
    End Function
#End Region

#End Region

#Region "UserGroup Methods"

#Region "GetUserGroupByNamev2_0()"
    ''' <summary>
    ''' get the usergroup via a name
    ''' </summary>
    ''' <param name="usergroupName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUserGroupByNamev2_0(ByVal usergroupName As String) As Collection
        Dim rCollection As New Collection
        Try
            ' Looks the group up by name with an empty path.
            rCollection = New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo).GetUserGroupByNamev2_0(usergroupName, "")
            ' The display name is added only when a group was found, built by FormatDisplayName
            ' from its name and domain. A lookup with no match returns the empty collection as is.
            If rCollection.Count > 0 Then
                rCollection.Add((Me.FormatDisplayName(rCollection("UserGroupName"), rCollection("UserGroupDomain"), 1)), "DisplayUserGroupName")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return rCollection
    End Function
#End Region

#Region "UpDateUserGroup"
    ''' <summary>
    ''' UpDateUserGroupv2_0
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpDateUserGroupv2_0(ByVal GroupObj As Collection) As Boolean
        Dim myUserAPI As Jallavik.Cms.DataIO.EkUserRW
        Dim rCollection As Collection
        Dim UserGroupObj As New Collection
        Dim CallerId As Long

        CallerId = Me.m_iCallerId

        ' The CommunityAdmin role is checked before the Try, so a failure in this check is not
        ' routed through EkException.
        Dim IsAllowed As Boolean = (Me.IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, CallerId, False))

        Try
            ' Uses the "groups" permission, unlike the user methods, and admits CommunityAdmin
            ' members.
            If (Me.IsAllowed(CallerId, 0, "groups", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin OrElse IsAllowed) Then
                UpDateUserGroupv2_0 = False
                myUserAPI = New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)

                ' Only four fields are copied to the data-layer object. "UserGroupID" and
                ' "UserGroupName" must be present, while a missing domain or path defaults to an
                ' empty string.
                UserGroupObj.Add(GroupObj("UserGroupID"), "UserGroupID")
                UserGroupObj.Add(GroupObj("UserGroupName"), "UserGroupName")

                If Not EkFunctions.DoesKeyExist(GroupObj, "UserGroupDomain") Then
                    UserGroupObj.Add("", "UserGroupDomain")
                Else
                    UserGroupObj.Add(GroupObj("UserGroupDomain"), "UserGroupDomain")
                End If

                If Not EkFunctions.DoesKeyExist(GroupObj, "UserGroupPath") Then
                    UserGroupObj.Add("", "UserGroupPath")
                Else
                    UserGroupObj.Add(GroupObj("UserGroupPath"), "UserGroupPath")
                End If

                ' Group id 2 is refused with the "can not rename everyone" message, before any
                ' lookup.
                If CLng(GroupObj("UserGroupID")) = 2 Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: can not rename everyone"))
                End If

                rCollection = myUserAPI.GetUserGroupByIDv2_0(CStr(GroupObj("UserGroupID")))

                ' The group must exist, and the stored id must match the id requested.
                If rCollection.Count = 0 OrElse CLng(GroupObj("UserGroupID")) <> rCollection("UserGroupID") Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: user group does not exist"))
                End If

                ' The name-uniqueness check also uses the path when one is given. A hit with the
                ' same id is the group itself, so a group can be saved without being renamed.
                If Not EkFunctions.DoesKeyExist(GroupObj, "UserGroupPath") Then
                    rCollection = myUserAPI.GetUserGroupByNamev2_0(GroupObj("UserGroupName"), "")
                Else
                    rCollection = myUserAPI.GetUserGroupByNamev2_0(GroupObj("UserGroupName"), GroupObj("UserGroupPath"))
                End If

                ' For example, renaming group 5 to "Editors" while group 8 has that name fails,
                ' but saving group 5 under its current name passes.
                If rCollection.Count > 0 AndAlso CLng(GroupObj("UserGroupID")) <> rCollection("UserGroupID") Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: user group already exists"))
                End If
                rCollection = Nothing
                ' After the write, a UserGroupData is built from the copied fields for the
                ' OnAfterUpdateUserGroup event.
                myUserAPI.UpDateUserGroupv2_0(UserGroupObj)

                Dim group As UserGroupData = New UserGroupData()
                group.Id = UserGroupObj("UserGroupID")
                group.GroupName = UserGroupObj("UserGroupName")
                group.GroupDomain = UserGroupObj("UserGroupDomain")
                group.GroupPath = UserGroupObj("UserGroupPath")
                OnAfterUpdateUserGroup(group)

            Else
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            myUserAPI = Nothing
            rCollection = Nothing
            UserGroupObj = Nothing
        End Try
    End Function

    Public Function UpDateUserGroupv2_0(ByVal userGroup As UserGroupData) As Boolean
        Dim userGroupCollection As New Collection

        ' All four keys are always set here, so the empty-string defaults in the collection
        ' overload do not apply; a null domain or path is passed on as is.
        userGroupCollection.Add(userGroup.Id, "UserGroupID")
        userGroupCollection.Add(userGroup.GroupName, "UserGroupName")
        userGroupCollection.Add(userGroup.GroupDomain, "UserGroupDomain")
        userGroupCollection.Add(userGroup.GroupPath, "UserGroupPath")

        UpDateUserGroupv2_0(userGroupCollection)
    End Function
#End Region
#Region "AddMemberShipGroupV4"
    ''' <summary>
    ''' Creates an UserGroup with the type of group it is.
    ''' 
    ''' </summary>
    ''' <param name="GroupObj"></param>
    ''' <param name="groupType">
    ''' #define MembershipGroup = 2000
    '''  #define NormalUserGroup = 1000
    ''' </param>
    ''' <returns></returns>
    ''' <remarks>Adds an User Group after checking that the caller has adequate rights.
    ''' If the user group already exists, an exception is thrown.
    ''' </remarks>
    Public Function AddUserGroupByTypeV4(ByRef GroupObj As Collection, ByVal groupType As Integer, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As String
        Dim CallerId As Long
        Dim myUserAPI As Jallavik.Cms.DataIO.EkUserRW
        CallerId = Me.m_iCallerId
        ' The return type is String, so False is stored as the string "False";
        ' AddMemberShipGroupV4 turns it back into a Boolean with CBool.
        AddUserGroupByTypeV4 = False
        Try
            ' Admin rights, or CommunityAdmin only when groupType is 2000. The And evaluates the
            ' role check even when the type differs.
            If (Me.IsAllowed(CallerId, 0, "groups", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin OrElse (groupType = 2000 And Me.IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, Me.m_iCallerId, False))) Then
                myUserAPI = New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)

                Dim rCollection As Collection

                ' Duplicate check by name and GroupPath. GroupDomain is not part of the lookup.
                rCollection = myUserAPI.GetUserGroupByNamev2_0(GroupObj("UserGroupName"), GroupPath)
                If rCollection.Count > 0 Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: user group already exists"))
                End If
                ' Creation is left to the data layer, with GroupObj passed ByRef so the data layer
                ' can write back to it.
                myUserAPI.AddUserGroupByTypeV4(GroupObj, groupType, GroupPath, GroupDomain)

            Else
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Public Function AddMemberShipGroupV4(ByVal GroupObj As Collection, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As Boolean
        ' CBool converts the string result. OnAfterAddUserGroup then runs whatever that Boolean
        ' is, but not if an exception has propagated.
        Dim bResult As Boolean = CBool(AddUserGroupByTypeV4(GroupObj, 2000, GroupPath, GroupDomain))
        OnAfterAddUserGroup(GroupObj)
        Return bResult
    End Function
#End Region

#End Region
End Class
