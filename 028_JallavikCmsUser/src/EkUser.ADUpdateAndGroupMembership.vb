' Keeps CMS user and group records in step with directory and permission data. It refreshes a
' stored user profile from Active Directory, lists user groups with display names, and removes a
' user from a group. It also fetches a user's groups, strips a user's or group's approvals and
' permissions from a folder tree, formats display names, and loads user data with preferences.
' Public entry points check the caller's rights through IsAllowed or role membership, then hand
' off to private methods that call EkUserRW or EkContentRW. Failures become exceptions whose text
' comes from m_refMsg, which is created on first use, and are passed to EkException.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site

Partial Public NotInheritable Class EkUser
    Implements IPermission

#Region "Membership-related code"

#Region "ActiveDirectory User and Group functions"

#Region "User functions"
    ''' <summary>
    ''' Loads the CMS record for username and Domain, reads the "userprop" mapping, and queries the
    ''' directory with the record's AuthGuid. It then builds one flat collection of user fields for
    ''' pUpdateUser. If the directory says the domain does not exist, names, e-mail and UserName
    ''' come from the CMS record and Domain and UserPath are left empty. Otherwise those fields come
    ''' from the directory. Returns 0 on success; every failure raises an exception instead of a
    ''' nonzero code.
    ''' </summary>
    Private Function pUpdateUsersInfoFromAD(ByVal CallerId As Long, ByVal username As String, ByVal Domain As String) As Long
        Dim pUserInfo As Collection = Nothing
        Dim ADInfo As EkADUser = Nothing
        Dim pMapData() As AdMappingData = Nothing
        Dim pMapData2 As Collection = Nothing
        Dim ADUserObj As New Collection
        ' Starts True and turns False only when the directory result carries DomainExists = False;
        ' a missing key leaves it True.
        Dim DomainFound As Boolean = True

        Try
            Dim DBAux As New DataIO.EkUserRW(m_RequestInfo)
            ADInfo = New EkADUser(m_RequestInfo)
            Dim sitePath As String = m_strSite

            ' get the user name and auth guid using the passed in domain 
            pUserInfo = DBAux.GetUserByUserNamev2_0(username, Domain, False, False)
            If pUserInfo.Count = 0 Then
                If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: Could not retrieve user info from CMS")))
            Else
                pMapData = DBAux.GetADMappingArray("userprop", 1, 0, 2)

                ' An empty mapping array is treated as an error before any directory query is
                ' made.
                If (0 = pMapData.Length) Then
                    If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information")))
                Else
                    pMapData2 = ADInfo.GetUserInformation(pUserInfo("AuthGuid"), username, Domain, pMapData)

                    ' pMapData2 holds both the AD user information and a boolean on the domain found or not
                    If (EkFunctions.DoesKeyExist(pMapData2, "DomainExists") AndAlso pMapData2("DomainExists") = False) Then
                        DomainFound = False
                    ElseIf (pMapData2.Count = 0) Then
                        If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: Could not retrieve AD user information")))
                    End If


                    ADUserObj = New Collection

                    If (DomainFound = False) Then
                        ADUserObj.Add(pUserInfo("UserName"), "UserName")
                        ADUserObj.Add(pUserInfo("UserName"), "Password")
                    Else
                        ADUserObj.Add(pMapData2("UserName"), "UserName")
                        ADUserObj.Add(pMapData2("UserName"), "Password")
                    End If

                    ' An empty first or last name falls back to the user name; for example,
                    ' FirstName "" with UserName "editor1" stores FirstName "editor1". The same
                    ' rule applies to whichever source the DomainFound branch picked.
                    If (DomainFound = False) Then
                        If (0 < Len(pUserInfo("FirstName"))) Then
                            ADUserObj.Add(pUserInfo("FirstName"), "FirstName")
                        Else
                            ADUserObj.Add(pUserInfo("UserName"), "FirstName")
                        End If

                        If (0 < Len(pUserInfo("LastName"))) Then
                            ADUserObj.Add(pUserInfo("LastName"), "LastName")
                        Else
                            ADUserObj.Add(pUserInfo("UserName"), "LastName")
                        End If
                    Else
                        If (0 < Len(pMapData2("FirstName"))) Then
                            ADUserObj.Add(pMapData2("FirstName"), "FirstName")
                        Else
                            ADUserObj.Add(pMapData2("UserName"), "FirstName")
                        End If

                        If (0 < Len(pMapData2("LastName"))) Then
                            ADUserObj.Add(pMapData2("LastName"), "LastName")
                        Else
                            ADUserObj.Add(pMapData2("UserName"), "LastName")
                        End If
                    End If


                    ' The remaining profile fields are copied unchanged from the CMS record, so
                    ' pUpdateUser gets a complete record. MembershipUser is added only when
                    ' present, since reading an absent key would throw.
                    ADUserObj.Add(pUserInfo("UserID"), "UserID")
                    ADUserObj.Add(pUserInfo("Address"), "Address")
                    ADUserObj.Add(pUserInfo("EditorOptions"), "EditorOptions")
                    ADUserObj.Add(pUserInfo("Language"), "Language")
                    ADUserObj.Add(pUserInfo("LoginAttempts"), "LoginAttempts")
                    ADUserObj.Add(pUserInfo("DisplayName"), "DisplayName")
                    ADUserObj.Add(pUserInfo("Signature"), "Signature")
                    ADUserObj.Add(pUserInfo("AcceptedTerms"), "AcceptedTerms")
                    ADUserObj.Add(pUserInfo("Avatar"), "Avatar")
                    If (EkFunctions.DoesKeyExist(pUserInfo, "MembershipUser")) Then
                        ADUserObj.Add(pUserInfo("MembershipUser"), "MembershipUser")
                    End If
                    ' AuthGuid is read from the directory result in both branches, unlike the name
                    ' and e-mail fields.
                    ADUserObj.Add(pMapData2("AuthGuid"), "AuthGuid")
                    If (DomainFound = False) Then
                        ADUserObj.Add(pUserInfo("EmailAddr1"), "EmailAddr1")
                    Else
                        ADUserObj.Add(pMapData2("EmailAddr1"), "EmailAddr1")
                    End If
                    ADUserObj.Add(pUserInfo("DisableMsg"), "DisableMsg")
                    If (DomainFound = False) Then
                        ADUserObj.Add("", "Domain")
                        ADUserObj.Add("", "UserPath")
                    Else
                        ADUserObj.Add(pMapData2("Domain"), "Domain")
                        ADUserObj.Add(pMapData2("UserPath"), "UserPath")
                    End If
                    ' Marks the collection with ADUser = True before it is handed to pUpdateUser.
                    ADUserObj.Add(True, "ADUser")
                    ' A True result from pUpdateUser is treated as failure here, so success means
                    ' it returned False.
                    If (pUpdateUser(CallerId, ADUserObj, True)) Then
                        If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw (New Exception(m_refMsg.GetMessage("com: Could not update CMS user information")))
                    End If

                    Return 0
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ADInfo = Nothing
            pMapData = Nothing
            pUserInfo = Nothing
            pMapData2 = Nothing
            ADUserObj = Nothing
        End Try
    End Function
#End Region

#Region "Util functions"
    ''' <summary>
    ''' Probes for the key by indexing the collection: a VB Collection throws on an unknown key, so
    ''' any exception maps to False and any successful read to True.
    ''' </summary>
    Private Function pCheckForKey(ByVal TheCollection As Collection, ByVal TheKey As String) As Boolean
        Try
            Dim ignore = TheCollection(TheKey)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Group functions"

    ''' <summary>
    ''' Reads all groups of the given type in the requested order. Each group gets an extra
    ''' DisplayGroupName entry built by FormatDisplayName with type 1. An empty result is raised as
    ''' an error rather than returned as an empty collection.
    ''' </summary>
    Private Function pGetAllUserGroupsByTypeV4(ByVal CallerId As Long, ByVal groupType As Integer, ByVal OrderBy As String) As Collection
        Dim dbUserGroupCol As New Collection
        Dim aUserGroup As Collection

        Try
            Dim dbuser As New EkUserRW(m_RequestInfo)
            dbUserGroupCol = dbuser.GetAllUserGroupsByTypeV4(groupType, OrderBy)
            If (dbUserGroupCol.Count = 0) Then
                If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: no user groups in the database")))
            End If

            For Each aUserGroup In dbUserGroupCol
                aUserGroup.Add(FormatDisplayName(aUserGroup("GroupName"), aUserGroup("GroupDomain"), 1), "DisplayGroupName")
            Next
            Return dbUserGroupCol
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing the local here does not affect the caller, because the Return value was
            ' already captured before Finally ran.
            dbUserGroupCol = Nothing
            aUserGroup = Nothing
        End Try
        ' Gives the function a value on the path that continues past the Catch block.
        Return New Collection
    End Function

    ''' <summary>
    ''' Group 1 may not lose its last member. Group 2 refuses every removal. Both the user (deleted
    ''' ones too when ReturnDeleted is True) and the group must exist before DeleteUserFromGroupv2_0
    ''' runs. Returns False after a successful delete.
    ''' </summary>
    Private Function pDeleteUserFromGroup(ByVal CallerId As Long, ByVal UserID As Long, ByVal groupId As Long, Optional ByVal ReturnDeleted As Boolean = False) As Boolean
        Try
            Dim dbUser As New EkUserRW(m_RequestInfo)

            If (1 = groupId) Then
                Dim UserCol As Collection
                UserCol = dbUser.GetUsersByGroupv2_0(groupId, "groupID")

                Dim theUser As Collection
                Dim foundUser As Boolean = False
                ' Scans the group's members for the user; the loop stops at the first match.
                For Each theUser In UserCol
                    If (theUser("UserID") = UserID) Then
                        foundUser = True
                        Exit For
                    End If
                Next

                ' Throws only when the user is a member and is the sole member. For example, if
                ' group 1 holds just this user, the call throws; if it holds two members, removal
                ' proceeds. The non-short-circuit And evaluates both sides, which is harmless
                ' here.
                If ((True = foundUser) And (UserCol.Count < 2)) Then
                    If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: can not delete only admin")))
                End If
            End If

            If (2 = groupId) Then
                If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: can not delete everyone user")))
            End If

            ' ReturnDeleted is passed through, so a user already marked deleted can still pass
            ' this existence check when the flag is True.
            Dim pUser As Collection = dbUser.GetUserByID(UserID, ReturnDeleted, False)
            If (pUser.Count = 0) Then
                If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not exist")))
            End If


            Dim pUserGroup As Collection = dbUser.GetUserGroupByIDv2_0(groupId)
            If (pUserGroup.Count = 0) Then
                If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user group does not exist")))
            End If

            dbUser.DeleteUserFromGroupv2_0(UserID, groupId)
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Private Function pGetGroupsUserIsInv2_0(ByVal UserID As Long, ByVal OrderBy As String) As Collection
        Try
            ' The string overload matches "groupid" case-insensitively to GroupID; any other
            ' value, including an empty string, orders by GroupName. A null OrderBy fails on
            ' ToLowerInvariant and goes to the Catch.
            If (OrderBy.ToLowerInvariant() = "groupid") Then
                Return pGetGroupsUserIsInv2_0(UserID, EkEnumeration.GroupOrderBy.GroupID)
            Else
                Return pGetGroupsUserIsInv2_0(UserID, EkEnumeration.GroupOrderBy.GroupName)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return New Collection
    End Function
    Private Function pGetGroupsUserIsInv2_0(ByVal UserID As Long, ByVal OrderBy As EkEnumeration.GroupOrderBy) As Collection
        Try
            Dim dbgrp As New EkUserRW(m_RequestInfo)
            ' The enum overload does the read, passing an empty string as the third argument.
            Return dbgrp.GetGroupsUserIsInv2_0(UserID, OrderBy, "")
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return New Collection
    End Function
#End Region

    ''' <summary>
    ''' Removes the group from three sets of approval chains: general ones, content-level ones and
    ''' folder-level ones. Any failure is logged and then rethrown with a bare Throw, which keeps
    ''' the original stack trace.
    ''' </summary>
    Private Sub RemoveUserGroupFromApprovalChains(ByVal userGroupId As Long)
        Try
            Dim content = New EkContent(m_RequestInfo)
            content.RemoveGroupFromApprovalChains(userGroupId)
            content.RemoveGroupFromContentApprovalChains(userGroupId)
            content.RemoveGroupFromFolderApprovalChains(userGroupId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Walks a folder tree depth first and removes the user or group named by PermObj from
    ''' approvals and permissions. It handles each non-inherited content item, then the folder
    ''' itself if not inherited, then each subfolder through recursion. PermObj must hold UserID and
    ''' UserGroupID keys. ContentLanguage is switched during the work and put back at each step and
    ''' in Finally, so the caller's language survives even after an error.
    ''' </summary>
    Private Function DeleteUserOrGroupRecursionv2_0(ByVal FolderID As Long, ByRef PermObj As Collection) As Boolean
        Dim folders As New Collection
        Dim folder As New Collection
        Dim result As New Collection
        Dim item As New Collection
        Dim PermRails As New Collection
        Dim dbObject As EkContentRW
        Dim contentObj As EkContent
        Dim iSaveContentLanguage As Integer = Me.m_RequestInfo.ContentLanguage

        Try
            contentObj = New EkContent(m_RequestInfo)
            dbObject = New EkContentRW(m_RequestInfo)

            ' Remove all users/groups from items in this folder
            result = dbObject.GetAllChildContentInfov2_0(FolderID, "title", -1, True)

            For Each item In result
                ' Only entries with Inherited = 0 carry their own settings; inherited ones are
                ' left for the parent to handle.
                If (0 = item("Inherited")) Then
                    ' The keys end up as FolderID "", ContentID set to the item ID, and the
                    ' PermObj user and group IDs. ContentID is first added empty and then swapped
                    ' for the item ID.
                    PermRails.Add("", "FolderID")
                    PermRails.Add("", "ContentID")
                    PermRails.Add(PermObj("UserID"), "UserID")
                    PermRails.Add(PermObj("UserGroupID"), "UserGroupID")
                    PermRails.Remove("ContentID")
                    PermRails.Add(item("ID"), "ContentID")

                    ' The deletes for an item run under that item's language, set through the
                    ' shared request info.
                    Me.m_RequestInfo.ContentLanguage = CLng(item("Language"))
                    contentObj.DeleteItemApprovalv2_0(PermRails)
                    contentObj.DeleteItemPermissionv2_0(PermRails)

                    ' A fresh collection is needed for each item because adding a key that already
                    ' exists to a VB Collection throws.
                    PermRails = Nothing
                    PermRails = New Collection
                End If
            Next

            ' Restores the caller's language before the folder step, which sets its own languages.
            Me.m_RequestInfo.ContentLanguage = iSaveContentLanguage

            ' Remove all users/groups folder itself.
            PermRails = Nothing
            PermRails = New Collection
            folder = dbObject.GetFolderInfov2_0(FolderID, False, False, False)
            If (0 = folder("Inherited")) Then
                PermRails.Add(FolderID, "FolderID")
                PermRails.Add("", "ContentID")
                PermRails.Add(PermObj("UserID"), "UserID")
                PermRails.Add(PermObj("UserGroupID"), "UserGroupID")

                ' Folder approvals are deleted once for each distinct approval language. The
                ' folder permission is deleted once after that loop, and only when at least one
                ' approval language was found.
                Dim approvalLanguages As Collection = dbObject.GetDistinctApprovalLanguages(0)
                If (approvalLanguages.Count > 0) Then
                    Dim approvalLanguage As Collection
                    For Each approvalLanguage In approvalLanguages
                        Me.m_RequestInfo.ContentLanguage = CLng(approvalLanguage.Item("ApprovalLanguage"))
                        contentObj.DeleteItemApprovalv2_0(PermRails)
                    Next
                    contentObj.DeleteItemPermissionv2_0(PermRails)
                End If
            End If
            PermRails = Nothing
            Me.m_RequestInfo.ContentLanguage = iSaveContentLanguage

            ' Remove all users/groups from all subfolders of this folder
            folders = dbObject.GetAllChildContentFoldersv2_0(FolderID, "FolderID")
            For Each folder In folders
                DeleteUserOrGroupRecursionv2_0(folder("ID"), PermObj)
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Me.m_RequestInfo.ContentLanguage = iSaveContentLanguage
        End Try
    End Function

    ''' <summary>
    ''' Reads ADAuthentication (1 becomes Windows, 2 becomes LDAP, anything else becomes none) and
    ''' ADIntegration from the site variables. Returns Name alone when there is no directory type or
    ''' no domain, when it is Windows without integration for uType 1, or when Name contains "_@_".
    ''' Otherwise it returns Name@Domain; for example, Name "editor1", Domain "corp" and ADType 2
    ''' give "editor1@corp".
    ''' </summary>
    Private Function DisplayUserName(ByVal Name As String, ByVal Domain As String, ByVal uType As Long) As String
        Dim Site As EkSite
        Dim DBUser As EkUserRW
        Dim sitevariables As Hashtable
        Dim ADObj As Boolean
        Dim ADType As Long
        DisplayUserName = ""

        Try
            Site = New EkSite(m_RequestInfo)
            DBUser = New EkUserRW(m_RequestInfo)
            sitevariables = Site.GetSiteVariables

            If (CType(sitevariables("ADAuthentication"), Long) = 1) Then
                ADType = 1 'Windows
            Else
                If (CType(sitevariables("ADAuthentication"), Long) = 2) Then
                    ADType = 2 'LDAP 
                Else
                    ADType = 0 'Custom ,no domain  
                End If
            End If
            If (CType(sitevariables("ADIntegration"), Boolean) = True) Then
                ADObj = True 'Groups
            Else
                ADObj = False
            End If


            ' In VB a Nothing string compares equal to "", so a null Domain also returns the bare
            ' name.
            If (ADType = 0) Or (Domain = "") Then
                'Name
                DisplayUserName = Name
                Exit Function
            ElseIf (ADType = 1) And (ADObj = False) And (uType = 1) Then
                'Name
                DisplayUserName = Name
                Exit Function
            ElseIf (0 <> InStr(Name, "_@_")) Then
                'Name
                DisplayUserName = Name
            Else
                'Name+@+Domain
                DisplayUserName = Name + "@" + Domain
                Exit Function
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            sitevariables = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The caller must pass the IsAdmin check or belong to the UserAdmin role; anyone else gets a
    ''' permission error. A nonzero code from the private update is raised as an error. Returns
    ''' False on success.
    ''' </summary>
    Public Function UpdateUsersInfoFromAD(ByVal username As String, ByVal Domain As String) As Boolean
        Dim CallerId As Long = m_iCallerId

        Try
            If _
                (IsAllowed(CallerId, EkEnumeration.Permission.NoPermission, "users", "IsAdmin", 0) OrElse _
                 IsARoleMember(Convert.ToInt64(EkEnumeration.CmsRoleIds.UserAdmin), CallerId, False)) Then
                If (0 <> pUpdateUsersInfoFromAD(CallerId, username, Domain)) Then
                    If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: error updateing ad user group info")))
                End If
            Else
                If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads the user through the folder-admin path with folder -1 and converts a non-empty result
    ''' to UserData. When Preference is True, it also maps the nested Preferences collection. Any
    ''' exception is replaced by a new one whose message ends with "[UserApi-&gt;GetUserById]", so
    ''' the original exception type is not kept.
    ''' </summary>
    Public Function GetUserDataById(ByVal Id As Long, Optional ByVal Preference As Boolean = False, Optional ByVal ReturnDeleted As Boolean = False) As UserData
        Dim m_objColl As Collection
        Dim ImplUser As UserData = Nothing
        Dim UserPref As UserPreferenceData = Nothing
        Try
            m_objColl = GetUserByIDForFolderAdmin(-1, Id, ReturnDeleted, Preference)
            If m_objColl.Count > 0 Then
                ImplUser = ConvertUserData(m_objColl)
            End If
            If (Preference) Then
                ' Preferences is a nested collection whose fields are read by key and cast one by
                ' one. If it is empty, UserPreference is set to Nothing. The preference object is
                ' attached only when a user was converted.
                If (m_objColl("Preferences").count > 0) Then
                    UserPref = New UserPreferenceData
                    Dim UserPrefColL As Collection = CType(m_objColl("Preferences"), Collection)
                    UserPref.Template = CType(UserPrefColL("template"), String)
                    UserPref.FolderId = CType(UserPrefColL("folderid"), String)
                    UserPref.Width = CType(UserPrefColL("width"), Integer)
                    UserPref.Height = CType(UserPrefColL("height"), Integer)
                    UserPref.FolderPath = CType(UserPrefColL("folderpath"), String)
                    UserPref.DisplayBorders = CType(UserPrefColL("dispborders"), String)
                    UserPref.DisplayTitleText = CType(UserPrefColL("disptitletext"), String)
                    UserPref.ForceSetting = CType(UserPrefColL("forcesetting"), Boolean)
                    UserPref.PageSize = CType(UserPrefColL("pagesize"), Integer)
                End If
                If Not ImplUser Is Nothing Then
                    ImplUser.UserPreference = UserPref
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message & "[UserApi->GetUserById]")
        End Try
        Return ImplUser
    End Function
    ''' <summary>
    ''' Works like GetUserDataById but looks the user up by name without verification. The whole
    ''' conversion is guarded by Count &gt; 0, so an unknown name returns Nothing.
    ''' </summary>
    Public Function GetNonVerifyUser(ByVal username As String, ByVal Preference As Boolean) As UserData
        Dim ImplUser As UserData = Nothing
        Dim m_objColl As Collection
        Dim UserPref As UserPreferenceData = Nothing
        Try
            m_objColl = GetNonVerifyUserByNameForFolderAdmin(-1, username, Preference)
            If m_objColl.Count > 0 Then

                ImplUser = ConvertUserData(m_objColl)
                If (Preference) Then
                    If (m_objColl("Preferences").count > 0) Then
                        UserPref = New UserPreferenceData
                        Dim UserPrefColL As Collection = CType(m_objColl("Preferences"), Collection)
                        UserPref.Template = CType(UserPrefColL("template"), String)
                        UserPref.FolderId = CType(UserPrefColL("folderid"), String)
                        UserPref.Width = CType(UserPrefColL("width"), Integer)
                        UserPref.Height = CType(UserPrefColL("height"), Integer)
                        UserPref.FolderPath = CType(UserPrefColL("folderpath"), String)
                        UserPref.DisplayBorders = CType(UserPrefColL("dispborders"), String)
                        UserPref.DisplayTitleText = CType(UserPrefColL("disptitletext"), String)
                        UserPref.ForceSetting = CType(UserPrefColL("forcesetting"), Boolean)
                        UserPref.PageSize = CType(UserPrefColL("pagesize"), Integer)
                    End If
                    If Not ImplUser Is Nothing Then
                        ImplUser.UserPreference = UserPref
                    End If
                End If

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message & "[UserApi->GetNonVerifyUser]")
        End Try
        Return ImplUser
    End Function

    Private Function GetNonVerifyUserByNameForFolderAdmin(ByVal FolderId As Long, ByVal username As String, ByVal GetPreference As Boolean) As Collection
        Dim dbObject As EkUserRW
        Dim Retobj As New Collection
        Dim CallerId As Long = Me.m_RequestInfo.CallerId
        Dim TmpColl As New Collection
        Try
            ' Access is allowed to admins, logged-in callers, and members of the UserAdmin or
            ' MemberAdmin roles. A FolderUserAdmin role on the given folder also counts, but only
            ' when FolderId >= 0, so -1 skips that check.
            If Not (IsAllowed(CallerId, EkEnumeration.Permission.NoPermission, "users", "IsAdmin", 0) OrElse
                    IsAllowed(CallerId, EkEnumeration.Permission.NoPermission, "users", "IsLoggedIn", 0) OrElse
                    IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin() OrElse
                    (FolderId >= 0 AndAlso IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.FolderUserAdmin, FolderId, CallerId, False))) Then

                If (Object.ReferenceEquals(m_refMsg, Nothing)) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
            dbObject = New EkUserRW(m_RequestInfo)
            Retobj = dbObject.GetNonVerifyUser(username, GetPreference)
            If (0 < Retobj.Count) Then
                ' Adds DisplayUserName built by FormatDisplayName with type 0.
                Retobj.Add(FormatDisplayName(Retobj("UserName"), Retobj("Domain"), 0), "DisplayUserName")
                If (True = GetPreference) Then
                    ' Raw preference data is replaced by the pUserPreferences result under the
                    ' same key. The old entry is removed first because keys must be unique.
                    TmpColl = pUserPreferences(Retobj("Preferences"))
                    Retobj.Remove("Preferences")
                    Retobj.Add(TmpColl, "Preferences")
                End If
            End If
            Return Retobj

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' As above, clearing Retobj here leaves the already returned collection intact for the
            ' caller.
            Retobj = Nothing
        End Try
        Return New Collection
    End Function

    ''' <summary>
    ''' Public wrapper that always uses folder -1, so no folder-specific role applies.
    ''' </summary>
    Public Function GetUserByID(ByVal id As Long, ByVal ReturnDeleted As Boolean, Optional ByVal GetPreference As Boolean = False) As Collection
        Try
            Return GetUserByIDForFolderAdmin(-1, id, ReturnDeleted, GetPreference)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return New Collection
    End Function

#End Region

#End Region

End Class
