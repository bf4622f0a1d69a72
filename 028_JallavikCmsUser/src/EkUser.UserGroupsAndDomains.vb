' Manages CMS user groups and the Active Directory and LDAP domains and users tied to them, for
' the calling user held in m_iCallerId. Each public method first checks the caller's rights
' through IsAllowed and the role-membership helpers. It then hands the work to EkUserRW, the
' site-variable table from EkSite, or private helpers that report failure with a nonzero result.
' Group details travel as a VB Collection keyed by field name. Any failure becomes an exception
' whose text comes from m_refMsg, which is created only on first use, and is then passed to
' EkException.ThrowException.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Site

Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Imports"
#Region "Private Members"
#End Region

#End Region

#Region "User Groups API"
    ''' <summary>
    ''' This function creates a user group
    ''' </summary>
    ''' <param name="GroupName"></param>
    ''' <param name="GroupPath">Specify the OU of which org or suborg the user will be added to.</param>
    ''' <param name="GroupDomain">if zero, there is no integration with AD. if non-zero, its the ad_domainid</param>
    ''' <returns>True or False according to success. If groupname already exists, it shouldnt add.</returns>
    ''' <remarks>Earlier signature: AddUserGroup(ByVal GroupName As String) As Boolean </remarks>
    Public Function AddUserGroupv2_0(ByVal GroupName As String, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As Boolean
        ' The keyed collection is the only data carrier between this method, the add call and the
        ' after-add event, so every step sees the same UserGroupName and Description entries.
        Dim cGroupData As New Collection
        Try
            cGroupData.Add(GroupName, "UserGroupName")
            cGroupData.Add("CMS Group", "Description")
            ' The result is the Boolean from the add call itself, so callers of this overload
            ' learn only success or failure and never the new group's ID.
            AddUserGroupv2_0 = AddUserGroupByTypeV4(cGroupData, Jallavik.Cms.Common.EkEnumeration.CmsGroupType.CMSOnly, GroupPath, GroupDomain)
            ' The after-add event receives the same collection the add step filled, so handlers
            ' see whatever keys that step stored.
            OnAfterAddUserGroup(cGroupData)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Public Function AddUserGroupv2(ByVal GroupName As String, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As Long
        Dim cGroupData As New Collection
        Try
            cGroupData.Add(GroupName, "UserGroupName")
            cGroupData.Add("CMS Group", "Description")
            ' The add call's own return value is not inspected here; only the ID read back from
            ' the collection is used.
            AddUserGroupByTypeV4(cGroupData, EkEnumeration.CmsGroupType.CMSOnly, GroupPath, GroupDomain)
            OnAfterAddUserGroup(cGroupData)
            ' This relies on the add step having stored UserGroupID in the shared collection; if
            ' that key is absent, Collection.Item raises an error, which the catch block routes to
            ' EkException.ThrowException.
            AddUserGroupv2 = CType(cGroupData.Item("UserGroupID"), Long)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' One main signature with optional parameters.
    ''' </summary>
    ''' <param name="GroupName"></param>
    ''' <param name="IsMemberShipGroup"></param>
    ''' <param name="GroupPath">Specify the OU of which org or suborg the user will be added to.</param>
    ''' <param name="GroupDomain">if zero, there is no integration with AD. if non-zero, its the ad_domainid</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddUserGroupv2_1(ByVal GroupName As String, Optional ByVal IsMemberShipGroup As Boolean = False, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As Long
        Dim cGroupData As New Collection
        Try
            cGroupData.Add(GroupName, "UserGroupName")
            cGroupData.Add("CMS Group", "Description")
            ' A membership group is added as MemberOnly and skips OnAfterAddUserGroup, which fires
            ' only for CMSOnly groups.
            If IsMemberShipGroup Then
                AddUserGroupByTypeV4(cGroupData, EkEnumeration.CmsGroupType.MemberOnly, GroupPath, GroupDomain)
            Else
                AddUserGroupByTypeV4(cGroupData, EkEnumeration.CmsGroupType.CMSOnly, GroupPath, GroupDomain)
                OnAfterAddUserGroup(cGroupData)
            End If
            ' Both branches read the new ID from the same collection key, so the result is the
            ' same kind of value whichever group type was created.
            AddUserGroupv2_1 = CType(cGroupData.Item("UserGroupID"), Long)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Public Function IsGroupPartOfSubscriptionProduct(ByVal groupId As Long) As Boolean

        Dim rw As New EkUserRW(m_RequestInfo)
        ' The result is preset to False, so it reads False whenever the data-layer call fails.
        IsGroupPartOfSubscriptionProduct = False
        Try
            IsGroupPartOfSubscriptionProduct = rw.IsGroupPartOfSubscriptionProduct(groupId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Public Function DeleteUserGroupv2_0(ByVal groupId As Long) As Boolean

        Dim rw As EkUserRW
        Dim contentObj As EkContent = Nothing
        Dim cChange As New Collection
        Dim ErrMsg As String
        Dim GroupData As New Collection
        Dim UserID As Long = m_iCallerId
        Dim strTaskIDs As String
        Dim bError As Boolean
        Dim arrTemp As String()
        Dim TaskHistoryObj As EkTaskHistory
        Dim x As Integer
        Dim moduleRW As New EkModuleRW(Me.m_RequestInfo)

        Try
            rw = New EkUserRW(m_RequestInfo)
            ' The group record is loaded before the rights check because that check reads its
            ' MembershipGroup value.
            GroupData = rw.GetUserGroupByIDv2_0(groupId)
            ' This role counts only together with a membership group (MembershipGroup = 1); on its
            ' own it does not allow deleting a CMS group.
            Dim IsContentWorkflowSystemActor As Boolean = IsARoleMember(EkEnumeration.CmsRoleIds.ContentWorkflowSystemActor, UserID, False)

            ' Allowed callers are group admins, user-admin or member-admin role holders, or
            ' workflow system actors deleting a membership group; every other caller gets the
            ' permission exception below.
            If (IsAllowed(UserID, 0, "groups", "IsAdmin", 0) OrElse IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin() OrElse ((GroupData.Item("MembershipGroup") = 1) And IsContentWorkflowSystemActor)) Then
                Select Case groupId
                    ' Group IDs 1, 2 and 888888 are refused with an exception even for callers who
                    ' pass the rights check above.
                    Case 1, 2, 888888
                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("Request denied, this user group is not allowed to be deleted")))
                    Case Else
                        ' A group that advanced workflow still needs cannot be removed, and
                        ' nothing has been changed yet when this exception is thrown.
                        If Not rw.IsAdvancedWorkflowUserRemovable(groupId, True) Then
                            If m_refMsg Is Nothing Then
                                m_refMsg = New EkMessageHelper(m_RequestInfo)
                            End If
                            Throw (New Exception(m_refMsg.GetMessage("lbl Contentworkflow UserRemovable")))
                        Else
                            DeleteUserGroupv2_0 = False

                            cChange.Add(groupId, "UserGroupID")
                            cChange.Add("", "UserID")
                            cChange.Add(0, "FolderID")
                            cChange.Add("", "ContentID")
                            ' Approval-chain entries and folder permissions are removed before the
                            ' group row is deleted, so no approval chain or permission record is
                            ' left pointing at a missing group.
                            RemoveUserGroupFromApprovalChains(groupId)
                            If contentObj Is Nothing Then
                                contentObj = New EkContent(Me.m_RequestInfo)
                            End If
                            contentObj.DeleteGroupPermission(groupId)

                            cChange = Nothing 'no need for the data any longer.

                            'Update notifications, if any tasks are assigned to this user group.
                            'Set notifications to be assigned to current admin user.
                            strTaskIDs = moduleRW.GetTaskIDs(-1, groupId, -1, 4, False)

                            If Len(strTaskIDs) > 0 Then
                                ' The tasks that were assigned to the group are reassigned to the
                                ' calling user. When there are no tasks this call is skipped, and
                                ' bError keeps its default of False.
                                bError = (New EkTask(Me.m_RequestInfo)).SetUserForTasks(strTaskIDs, 1, UserID, 0, False) 'Last parameter false is passed since this is admin call.
                            End If
                            ' History rows are written only when reassignment did not report an
                            ' error. The group itself is deleted further down either way.
                            If Not (bError) Then
                                If Not (strTaskIDs = "") Then
                                    ' For example, "12,15" splits into two entries, and each entry
                                    ' gets one AssignUserGroup history row for the same group.
                                    arrTemp = Split(strTaskIDs, ",")
                                    TaskHistoryObj = New EkTaskHistory(m_RequestInfo)
                                    For x = 0 To UBound(arrTemp)
                                        ' The one history object is reused: every field is set
                                        ' again on each pass, then AddTaskHistory writes it.
                                        TaskHistoryObj.ChangeDate = DateTime.UtcNow
                                        TaskHistoryObj.ChangeData = groupId
                                        TaskHistoryObj.ChangeType = Jallavik.Cms.Common.EkEnumeration.TaskHistoryType.AssignUserGroup
                                        TaskHistoryObj.InitiatorID = UserID
                                        ' An empty entry, as an extra comma would produce, is
                                        ' recorded with TaskID 0 instead of an empty string.
                                        If (Not arrTemp(x) = "") Then
                                            TaskHistoryObj.TaskID = arrTemp(x)
                                        Else
                                            TaskHistoryObj.TaskID = 0
                                        End If
                                        ' The comment stores the group name read before the
                                        ' deletion, because the record no longer exists once the
                                        ' row is removed.
                                        TaskHistoryObj.Comment = "Assigned user group " & GroupData.Item("UserGroupName") & " deleted"
                                        bError = TaskHistoryObj.AddTaskHistory()
                                    Next
                                End If
                            End If
                            ' The group row is deleted only after its approval chains, permissions
                            ' and tasks have been handled. OnAfterDeleteUserGroup then receives
                            ' only the ID, because the record itself is gone.
                            bError = rw.DeleteUserGroupv2_0(groupId)
                            OnAfterDeleteUserGroup(groupId)
                            ' Failures are reported by the thrown exceptions; the function result
                            ' is left False.
                            DeleteUserGroupv2_0 = False
                        End If
                End Select
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' References are cleared in Finally, so they are released on both the success path and
            ' the exception path.
            rw = Nothing
            contentObj = Nothing
            cChange = Nothing
        End Try
    End Function

    Public Function UpdateADUsersGroups(ByVal username As String, ByVal Domain As String) As Boolean
        Dim UserID As Long = m_iCallerId
        Dim ErrMsg As String

        Try
            ' Unlike group deletion, this check uses the "users" area of IsAllowed rather than
            ' "groups".
            If IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin() Then
                ' The helper reports success as 0. Any other value becomes the AD group-update
                ' exception.
                If (pUpdateADUserInCMSGroups(UserID, username, Domain) <> 0) Then
                    If m_refMsg Is Nothing Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: error updateing ad user group info")))
                End If
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
            ' The result is left False either way; failure is reported only by the exceptions
            ' above.
            UpdateADUsersGroups = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    Public Function AddLDAPUsersToCMSByUsername(ByVal usernames As Collection, ByVal UserDomains As Collection, ByVal IsMember As Integer) As Boolean
        Dim UserID As Long = m_iCallerId
        Dim ErrMsg As String
        Dim x As Integer
        Dim username As String
        Dim Domain As String
        Dim LDAPData As New LDAPSettingsData
        Dim sretval As Long

        Try
            ' The site variables are read before the rights check. LDAPSettings supplies the LDAP
            ' connection data passed to every add call in the loop.
            Dim hSiteVarTable As Hashtable = (New EkSite(m_RequestInfo)).GetSiteVariables
            LDAPData = hSiteVarTable("LDAPSettings")
            Dim domainName As String = CType(hSiteVarTable("ADDomainName"), String)
            If IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin() Then
                ' Usernames and domains are paired by their 1-based position, so UserDomains needs
                ' at least as many items as usernames; otherwise Item(x) raises an error partway
                ' through the loop.
                For x = 1 To usernames.Count
                    username = usernames.Item(x)
                    Domain = UserDomains.Item(x)

                    ' Only IsMember = 1 selects member users; any other value, including 0 or 2,
                    ' adds CMS users.
                    If (IsMember = 1) Then
                        sretval = pAddUserFromLDAPbyType(UserID, EkEnumeration.CmsGroupType.MemberOnly, username, Domain, LDAPData)
                    Else
                        sretval = pAddUserFromLDAPbyType(UserID, EkEnumeration.CmsGroupType.CMSOnly, username, Domain, LDAPData)
                    End If
                    ' The loop stops at the first nonzero result. Users already added earlier in
                    ' the loop are not undone by this method.
                    If (Not sretval = 0) Then
                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: add user error")))
                    End If
                Next
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            AddLDAPUsersToCMSByUsername = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    Public Function AddADmemberUsersToCmsByUsername(ByVal usernames As Collection, ByVal UserDomains As Collection) As Boolean
        Dim UserID As Long = m_iCallerId
        Dim ErrMsg As String
        Dim x As Integer
        Dim username As String
        Dim Domain As String

        Try
            ' This checks the same roles as the LDAP path, but every user here is always added as
            ' a MemberOnly user from AD.
            If IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin() Then
                For x = 1 To usernames.Count
                    username = usernames.Item(x)
                    Domain = UserDomains.Item(x)
                    ' A nonzero result from the add helper means failure and ends the loop with
                    ' the add-user exception.
                    If (pAddUserFromADbyTypeV4(UserID, EkEnumeration.CmsGroupType.MemberOnly, username, Domain) <> 0) Then
                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: add user error")))
                    End If
                Next
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            AddADmemberUsersToCmsByUsername = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    Public Function AddADUsersToCMSByUsername(ByVal usernames As Collection, ByVal UserDomains As Collection) As Boolean
        Dim UserID As Long = m_iCallerId
        Dim ErrMsg As String
        Dim x As Integer
        Dim username As String
        Dim Domain As String
        Dim hSiteVarTable As Hashtable

        Try
            ' The site variables are fetched once before the loop, so the ADAutoUserToGroup
            ' setting is read once for the whole batch.
            hSiteVarTable = (New EkSite(m_RequestInfo)).GetSiteVariables
            ' This path does not accept the member-admin role, unlike the other AD and LDAP add
            ' methods.
            If IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse IsARoleMember_UserAdmin() Then
                For x = 1 To usernames.Count
                    username = usernames.Item(x)
                    Domain = UserDomains.Item(x)
                    If (pAddUserFromAD(UserID, username, Domain) <> 0) Then
                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: add user error")))
                    End If

                    'automatically add users to groups that have been configured too
                    If CType(hSiteVarTable("ADAutoUserToGroup"), Boolean) Then
                        If (pUpdateADUserInCMSGroups(UserID, username, Domain) <> 0) Then
                            If m_refMsg Is Nothing Then
                                m_refMsg = New EkMessageHelper(m_RequestInfo)
                            End If
                            Throw (New Exception(m_refMsg.GetMessage("com: error updateing ad user group info")))
                        End If
                    End If
                Next
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            AddADUsersToCMSByUsername = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Public Function GetDomainsAdvanced() As ADDomain()
        Dim domainList As ArrayList = New ArrayList
        ' Starts as an empty array (upper bound -1), so callers get zero elements rather than
        ' Nothing when no domains are stored.
        Dim domainArray() As ADDomain = (New ADDomain(-1) {})
        Dim tmpDomain As ADDomain = Nothing
        Dim tmpCol As Collection = Nothing
        Dim i As Integer

        Try
            ' GetDomains(0) returns one keyed collection per stored domain, and each field is
            ' copied into an ADDomain by key.
            tmpCol = (New EkUserRW(m_RequestInfo)).GetDomains(0)
            If (tmpCol.Count > 0) Then
                For i = 1 To tmpCol.Count
                    tmpDomain = New ADDomain
                    tmpDomain.ID = CLng(tmpCol.Item(i)("DomainID"))
                    tmpDomain.DomainShortName = CStr(tmpCol.Item(i)("DomainShortName"))
                    tmpDomain.DomainPath = CStr(tmpCol.Item(i)("DomainPath"))
                    tmpDomain.DomainDNS = CStr(tmpCol.Item(i)("Domain"))
                    tmpDomain.NetBIOS = CStr(tmpCol.Item(i)("NetBIOS"))
                    tmpDomain.Username = CStr(tmpCol.Item(i)("UserName"))
                    tmpDomain.Password = CStr(tmpCol.Item(i)("Password"))
                    tmpDomain.ServerIP = CStr(tmpCol.Item(i)("Server_IP"))
                    domainList.Add(tmpDomain)
                Next i
                ' ToArray with the element type yields a typed ADDomain array in the order the
                ' rows came back.
                domainArray = CType(domainList.ToArray(GetType(ADDomain)), ADDomain())
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            tmpDomain = Nothing
            domainList = Nothing
            tmpCol = Nothing
        End Try
        Return domainArray
    End Function
    Public Function GetDomains(ByVal ShowAll As Integer, ByVal CheckIntegration As Integer) As Collection
        Dim ADDomains As New Collection
        Dim hSiteVarTable As Hashtable
        Dim ADuserObj As EkADUser
        Dim pDomains As Collection
        Dim Domain As String
        Dim x As Integer
        Dim returnEmptyCollection As Boolean = False
        Dim mySite As New EkSite(m_RequestInfo)
        Dim myUserRW As EkUserRW

        Try
            myUserRW = New EkUserRW(m_RequestInfo)
            hSiteVarTable = mySite.GetSiteVariables
            ' An empty site-variable table means the settings could not be loaded, so this throws
            ' rather than returning domains.
            If hSiteVarTable.Count = 0 Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: Could not retrieve CMS settings")))
            End If
            ' With CheckIntegration = 1, a missing ADAuthentication setting or any value other
            ' than 1 gives an empty collection rather than an error.
            If CheckIntegration = 1 Then
                If (hSiteVarTable.ContainsKey("ADAuthentication")) Then
                    If (Not hSiteVarTable("ADAuthentication") = 1) Then
                        returnEmptyCollection = True
                    End If
                Else
                    returnEmptyCollection = True
                End If
            End If
            If returnEmptyCollection Then
                pDomains = New Collection
            Else
                ADuserObj = New EkADUser(m_RequestInfo)
                ' In advanced AD configuration the domains come from stored records; otherwise
                ' they are read through EkADUser.
                If (Me.m_RequestInfo.ADAdvancedConfig) Then
                    pDomains = myUserRW.GetDomains(0)
                Else
                    ' The inner Try turns a failed AD lookup into an empty list, so this case
                    ' never reaches the outer exception handler.
                    Try
                        pDomains = ADuserObj.GetAllDomains
                    Catch ex As Exception
                        pDomains = New Collection
                    End Try
                End If
                ' ShowAll = 0 keeps only domains whose third item equals the configured
                ' ADDomainName. An empty configured name keeps them all.
                If (ShowAll = 0) Then
                    Domain = CStr(hSiteVarTable("ADDomainName"))

                    If Not Domain = "" Then
                        ' Removal runs from the last index down to 1, so removing item x does not
                        ' shift items still to be checked. For example, with 3 domains, removing
                        ' item 3 and then item 1 leaves the original item 2.
                        For x = pDomains.Count To 1 Step -1
                            If CType(pDomains.Item(x), Collection).Item(3) <> Domain Then
                                pDomains.Remove(x)
                            End If
                        Next
                    End If
                End If
            End If
            ' The return value is captured before Finally runs, so setting pDomains to Nothing
            ' there does not empty what the caller receives.
            Return pDomains
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            pDomains = Nothing
            ADuserObj = Nothing
            hSiteVarTable = Nothing
            myUserRW = Nothing
        End Try
        ' This line runs only if the exception handler returns without throwing, and then the
        ' caller gets an empty collection.
        Return New Collection
    End Function


    Public Function GetAllUserGroupsv2_0(ByVal OrderBy As String) As Collection
        Dim GroupDetails, cTempCol As Collection
        Dim cTemp As Collection
        Dim UserID As Long = m_iCallerId

        Try
            GroupDetails = Nothing
            ' Callers with the users IsAdmin permission get every CMS group unfiltered.
            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0)) Then
                GroupDetails = pGetAllUserGroupsByTypeV4(UserID, EkEnumeration.CmsGroupType.CMSOnly, OrderBy)
            ElseIf IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin() Then
                cTempCol = pGetAllUserGroupsByTypeV4(UserID, EkEnumeration.CmsGroupType.CMSOnly, OrderBy)
                GroupDetails = New Collection
                For Each cTemp In cTempCol
                    ' User-admin and member-admin role holders get the same list with group ID 1
                    ' left out.
                    If cTemp.Item("GroupID") <> 1 Then
                        GroupDetails.Add(cTemp)
                    End If
                Next
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The result is set in Finally, so callers get an empty collection instead of Nothing
            ' whenever GroupDetails was never filled.
            If IsNothing(GroupDetails) Then
                ' make sure nothing gets returned if exception happens
                GetAllUserGroupsv2_0 = New Collection
            Else
                GetAllUserGroupsv2_0 = GroupDetails
            End If
        End Try
    End Function

    Public Function GetAllmemberShipGroupsV4(ByVal OrderBy As String) As Collection
        Dim GroupDetails As Collection
        Dim UserID As Long = m_iCallerId

        Try
            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()) Then
                ' Membership groups are returned unfiltered to any of the three allowed roles,
                ' unlike CMS groups, where ID 1 is hidden from role admins.
                Return pGetAllUserGroupsByTypeV4(UserID, EkEnumeration.CmsGroupType.MemberOnly, OrderBy)
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' This line runs only when the exception handler returns without throwing.
        Return New Collection
    End Function

    ''' <summary>
    ''' Returns User Group collection for given User Group ID.
    ''' </summary>
    ''' <param name="groupId"></param>
    ''' <returns>Collection that holds details of the group record.</returns>
    ''' <remarks>
    ''' <para>returns collection that holds following information..</para>
    ''' <para>GroupID - Id of Group</para>
    ''' <para>UserGroupName - Name of the Group</para>
    ''' <para>MembershipGroup 0 - CMS group only; 1 - membership group only; 2 both</para>
    ''' <para>AddedBy - Name of the user who added/last updated this group, contains 'UserName(ID)' format</para>  
    ''' <para>DateCreated - Date when the group was created.</para>  
    ''' <para>LastEditDate- Date when the group was last edited.</para>  
    ''' </remarks>
    Public Function GetUserGroupByIDv2_0(ByVal groupId As Long) As Collection
        Try
            ' Passing -1 as the folder means folder-author rights never grant access here, because
            ' that check requires FolderId >= 0.
            Return GetUserGroupByIdForFolderAdmin(-1, groupId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return New Collection
    End Function

    Public Function GetUserGroupByIdForFolderAdmin(ByVal FolderId As Long, ByVal groupId As Long) As Collection
        Dim GroupData As New Collection
        Dim UserID As Long = m_iCallerId
        Dim ErrMsg As String
        Dim IsLibraryAuthor As Boolean
        Dim isID_Role_User_Admin As Boolean
        Dim IsFolderAuthor As Boolean
        Dim IsEditor As Boolean = False
        Dim isID_Role_User_Admin_GA As Boolean = False

        ' This role check runs outside Try, so an error from it does not pass through
        ' EkException.ThrowException.
        IsLibraryAuthor = IsARoleMember(EkEnumeration.CmsRoleIds.LibraryAuthor, UserID, False)

        Try
            isID_Role_User_Admin = IsARoleMember_UserAdmin()
            IsEditor = IsUserIdAdmin(UserID)
            isID_Role_User_Admin_GA = IsARoleMember(EkEnumeration.CmsRoleIds.GeneralAdminUsers, UserID, False)
            IsFolderAuthor = IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.Author, FolderId, UserID, False)

            ' The first gate lets in users admins, user-admin role holders, library authors, and
            ' authors of the given folder when a real folder ID (0 or above) is supplied.
            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse isID_Role_User_Admin OrElse IsLibraryAuthor OrElse (FolderId >= 0 AndAlso IsFolderAuthor)) Then
                Dim rw As New EkUserRW(m_RequestInfo)
                GroupData = rw.GetUserGroupByIDv2_0(groupId)
                If (GroupData.Count = 0) Then
                    If m_refMsg Is Nothing Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: user group does not exist")))
                End If

                ' The display name is built from the group name and domain and added under
                ' DisplayUserGroupName, so callers can show it without formatting it themselves.
                GroupData.Add(FormatDisplayName(CStr(GroupData("UserGroupName")), CStr(GroupData("UserGroupDomain")), 1), "DisplayUserGroupName")

                ' For any group other than a membership-only group, a library author who is not a
                ' user admin passes only as an author of a real folder, an editor, or a general
                ' admin-users role member.
                If CStr(GroupData.Item("MembershipGroup")) <> "1" Then
                    If IsLibraryAuthor AndAlso (Not isID_Role_User_Admin) Then
                        If (FolderId < 0 OrElse (Not IsFolderAuthor)) Then
                            If ((Not IsEditor) AndAlso (Not isID_Role_User_Admin_GA)) Then
                                If m_refMsg Is Nothing Then
                                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                                End If
                                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                            End If
                        End If
                    End If
                End If
                Return GroupData
            Else
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing GroupData in Finally does not affect the returned collection, because
            ' Return captured it first.
            GroupData = Nothing
        End Try
        Return New Collection
    End Function

#End Region

End Class
