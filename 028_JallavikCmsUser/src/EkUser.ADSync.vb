Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Collections
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Instrumentation
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports System.Web.Security.AntiXss
Imports Jallavik.Cms.User.TimeZone

Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

#Region "AD"
    ''' <summary>
    ''' Finds CMS groups, users and user-to-group links that need synchronizing with the directory
    ''' domain, and applies the delete or map actions a caller chooses for them. Every public method
    ''' except FormatDisplayName first checks that the caller is an admin or a user/member admin
    ''' role member, and otherwise throws a localized permission error. All errors pass to
    ''' EkException.ThrowException. The getters turn EkUserRW query rows into Collections of keyed
    ''' entries, and the Synch methods take parallel 1-based Collections of IDs and action strings.
    ''' GetADStatus calls the getters with Max = 1 to get cheap yes/no flags, and
    ''' UpdateUserPreferences fills in default preference values before saving.
    ''' </summary>
    Public Function GetCMSGroupsToSynch(ByVal Max As Int64) As Collection
        Dim retSetTemp As New Collection
        Dim entryTemp As New Collection
        Dim retSetFinal As New Collection
        Dim entry As New Collection
        Dim dbAccess As DataIO.EkUserRW
        Dim GroupRows As Collection
        Dim CMSGroupRow As Collection
        Dim addomain As String = ""
        ' The permission check uses the caller's id, so access depends only on who is calling.
        Dim UserID As Int64 = m_iCallerId
        ' Starts at 3000 and drops to 1000 below when the request is not an LDAP membership user;
        ' this is the page size handed to the group query.
        Dim PageSize As Integer = 3000

        Try
            dbAccess = New DataIO.EkUserRW(Me.m_RequestInfo)
            Dim adUser As New EkADUser(Me.m_RequestInfo)

            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse _
                        Me.IsARoleMember_UserAdmin OrElse _
                        Me.IsARoleMember_MemberAdmin) Then
                ' The configured domain is needed only for the simple filter; in advanced config
                ' addomain stays empty and the filter checks ad_domain_tbl instead.
                If Not Me.m_RequestInfo.ADAdvancedConfig Then
                    addomain = CStr(New EkSite(Me.m_RequestInfo).GetSiteVariables(UserID, False)("ADDomainName"))
                End If

                If Not (Me.RequestInformation.LDAPMembershipUser) Then
                    PageSize = 1000
                End If

                If (Me.m_RequestInfo.ADAdvancedConfig) Then
                    ' Excludes group ids 1, 2 and 888888, and any group whose domain is listed in
                    ' ad_domain_tbl, so only groups outside a known domain come back. CInt(Max)
                    ' throws OverflowException for values outside the Int32 range, and that
                    ' exception reaches the Catch below.
                    GroupRows = dbAccess.GetAllVisibleUserGroupsV4(PageSize, "", True, " NOT usergroup_id IN (1,2,888888) AND usergroup_domain NOT IN (select domain_dns from ad_domain_tbl)", CInt(Max), Nothing)

                Else
                    ' The domain is passed as the @addomain parameter instead of being
                    ' concatenated into the filter text.
                    Dim param As New Dictionary(Of String, String)
                    param.Add("addomain", addomain)
                    ' Same exclusions as the advanced branch, except that the groups left out are
                    ' those already in the single configured domain.
                    GroupRows = dbAccess.GetAllVisibleUserGroupsV4(PageSize, "", True, " NOT usergroup_id IN (1,2,888888) AND NOT usergroup_domain = @addomain ", CInt(Max), param)
                End If

                ' Each row becomes an entry keyed GroupID, GroupName, GroupDomain, ADGroupName,
                ' ADGroupDomain and MemberShipGroup.
                For Each CMSGroupRow In GroupRows

                    entryTemp.Add(CLng(CMSGroupRow("GroupID")), "GroupID")
                    ' GroupName holds the display form built from name and domain, not the raw
                    ' stored name.
                    entryTemp.Add(FormatDisplayName(CStr(CMSGroupRow("GroupName")), CStr(CMSGroupRow("GroupDomain")), eUserType.Group), "GroupName")
                    entryTemp.Add(CMSGroupRow("GroupDomain"), "GroupDomain")
                    ' Both AD fields start empty; nothing in this method fills them.
                    entryTemp.Add("", "ADGroupName")
                    entryTemp.Add("", "ADGroupDomain")
                    entryTemp.Add(CMSGroupRow("MemberShipGroup"), "MemberShipGroup")
                    retSetTemp.Add(entryTemp)
                    ' A fresh Collection is needed for every row, because adding "GroupID" to the
                    ' same Collection a second time would throw on the duplicate key.
                    entryTemp = Nothing
                    entryTemp = New Collection

                Next
            Else

                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If

                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
            Return (retSetTemp)
        Catch ex As Exception
            ' If ThrowException returns instead of throwing, control falls to the empty Collection
            ' returned after the Try block.
            EkException.ThrowException(ex)
        Finally

            ' The Return value is evaluated before Finally runs, so setting retSetTemp to Nothing
            ' here does not empty the Collection already handed back.
            dbAccess = Nothing
            GroupRows = Nothing
            CMSGroupRow = Nothing
            retSetFinal = Nothing
            retSetTemp = Nothing
            entry = Nothing
            entryTemp = Nothing

        End Try

        Return New Collection

    End Function

    ''' <summary>
    ''' IDs, usernames, domains and actions are parallel Collections; the loop runs IDs.Count times,
    ''' so each of the others needs at least that many items or indexing throws. A "delete" action
    ''' removes the group, a "map" action maps it to the given AD name and domain, and any other
    ''' action string is skipped.
    ''' </summary>
    Public Function SynchCMSGroupsToAD(ByVal IDs As Collection, ByVal usernames As Collection, ByVal domains As Collection, ByVal actions As Collection) As Boolean
        Dim index As Integer
        Dim id As Int64
        Dim username As String
        Dim domain As String
        Dim action As String
        Dim idList As Collection
        Dim names As Collection
        Dim doms As Collection
        Dim acts As Collection
        Dim UserID As Int64 = m_iCallerId

        Try
            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse _
                       Me.IsARoleMember_UserAdmin OrElse _
                        Me.IsARoleMember_MemberAdmin) Then

                idList = IDs
                names = usernames
                doms = domains
                acts = actions

                ' VB Collections are 1-based, so index runs from 1 to Count inclusive.
                For index = 1 To IDs.Count
                    id = CLng(idList(index))
                    username = CStr(names(index))
                    domain = CStr(doms(index))
                    action = CStr(acts(index))
                    If (action = "delete") Then
                        DeleteUserGroupv2_0(id)
                    ElseIf (action = "map") Then
                        MapCMSUserGroupToAD(id, username, domain)
                    End If
                Next

            Else

                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If

                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
            ' Returns False whenever every item is processed without an exception; failures
            ' surface only as exceptions.
            Return (False)

        Catch ex As Exception
            EkException.ThrowException(ex)

        End Try

    End Function

    ''' <summary>
    ''' Lists CMS user-to-group links to be synchronized, and leaves out links whose group path
    ''' already appears in the user's directory memberships. Max = 0 means no cap, and any other Max
    ''' stops the list at Max entries. Max = 1 is also a quick probe that can return a single
    ''' placeholder entry.
    ''' </summary>
    Public Function GetCMSRelationshipsToSynch(ByVal Max As Int64) As Collection

        Dim dbAccess As DataIO.EkUserRW
        Dim adUser As EkADUser

        Dim CMSUsrCollection As Collection
        Dim CMSUserRow As New Collection
        Dim GroupRows As Collection
        Dim UserToGroups As New Collection
        Dim CMSUsrGroups As New Collection
        Dim _memberof As New Collection
        Dim retEntry As New Collection
        Dim retSetFinal As New Collection
        Dim CMSUserEntry As Collection
        Dim CMSGroupRow As Collection
        Dim CMSUserGroupCollection As New Collection
        Dim ADUsrGroupCol As New Collection
        Dim _groupPath As String
        Dim foundGroup As Boolean
        Dim index As Int64
        Dim UserID As Int64 = m_iCallerId
        Dim getall As Boolean

        Try
            ' getall really means "capped": it is True for any nonzero Max.
            If Max = 0 Then
                getall = False
            Else
                getall = True
            End If

            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse _
                      Me.IsARoleMember_UserAdmin OrElse _
                       Me.IsARoleMember_MemberAdmin) Then

                dbAccess = New DataIO.EkUserRW(Me.m_RequestInfo)
                adUser = New EkADUser(Me.m_RequestInfo)

                ' Only users who belong to group 1 are considered, read with a page size of 3000.
                ' The later DoesKeyExist lookup needs this Collection to be keyed by the user id
                ' as a string.
                CMSUsrCollection = dbAccess.GetAllUsersV4_0("user_id IN (SELECT user_id FROM user_to_group_tbl WHERE usergroup_id = 1)", "", 3000)

                'retrieve the user membership Groups information before the for loop
                index = 0
                ' Directory memberships are fetched only when Max is 0 or above 1. With Max = 1 no
                ' row gets a MemberOf key, so each matching link falls into the unconditional
                ' branch below.
                If Max = 0 OrElse Max > 1 Then
                    For Each CMSUserRow In CMSUsrCollection
                        ' Each row is changed in place: it gains a "MemberOf" Collection, which
                        ' the loop below reads back through CMSUsrCollection.
                        If (CMSUserRow("Domain") <> "") Then
                            Try
                                ' A lookup failure is caught and treated as having no memberships,
                                ' so one bad account does not stop the scan.
                                ADUsrGroupCol = adUser.GetUsrGrpMembership(CStr(CMSUserRow("Username")), CStr(CMSUserRow("Domain")))
                                CMSUserRow.Add(ADUsrGroupCol, "MemberOf")
                                ADUsrGroupCol = Nothing
                            Catch ex As Exception
                                'Local user in the AD provider has no group membership
                                CMSUserRow.Add(CMSUserGroupCollection, "MemberOf")
                            End Try
                        Else
                            ' Users without a domain share the same empty CMSUserGroupCollection
                            ' instance as their MemberOf value.
                            CMSUserRow.Add(CMSUserGroupCollection, "MemberOf")
                        End If
                        index += 1
                    Next
                End If

                ' All visible groups, with no filter and no cap. The GroupRows(CStr(GroupID))
                ' lookup below expects this to be keyed by group id, and it throws if a link names
                ' a group missing from it.
                GroupRows = dbAccess.GetAllVisibleUserGroupsV4(3000, "", True, "", 0, Nothing)
                UserToGroups = dbAccess.GetAllUserToVisibleGroups()
                ' For a probe with more than one link, a single placeholder entry is enough to
                ' make Count nonzero, so the real comparison is skipped. GetADStatus looks only at
                ' Count.
                If Max = 1 AndAlso UserToGroups.Count > 1 Then
                    retEntry.Add(CLng(1), "UserID")
                    retEntry.Add("placeholder@placeholder", "UserName")
                    retEntry.Add(CLng(1), "GroupID")
                    retEntry.Add("placeholder@placeholder", "GroupName")
                    retSetFinal.Add(retEntry)
                    retEntry = Nothing
                Else

                    For Each CMSUsrGroups In UserToGroups
                        ' The check runs before each link is processed, so the result never grows
                        ' past Max. For example, with Max = 5 the loop exits once five entries
                        ' exist.
                        If getall And (Max = retSetFinal.Count) Then  ' when getall and retSetFinal contains Max entries exit for loop
                            Exit For
                        End If
                        ' Links whose user is not among the group-1 users are skipped entirely.
                        If EkFunctions.DoesKeyExist(CMSUsrCollection, CStr(CMSUsrGroups("UserID"))) Then
                            retEntry = New Collection
                            CMSUserEntry = CType(CMSUsrCollection(CStr(CMSUsrGroups("UserID"))), Collection)
                            CMSGroupRow = CType(GroupRows(CStr(CMSUsrGroups("GroupID"))), Collection)
                            'If the user and the group both have a domain and a path and the user has group memberships
                            If CMSUserEntry("Domain") <> "" And CMSUserEntry("UserPath") <> "" And (EkFunctions.DoesKeyExist(CMSUserEntry, "MemberOf") AndAlso (CMSUserEntry("MemberOf").Count > 0)) _
                                    And CMSGroupRow("GroupDomain") <> "" And CMSGroupRow("GroupPath") <> "" Then
                                _groupPath = CStr(CMSGroupRow("GroupPath"))
                                _memberof = CType(CMSUserEntry("MemberOf"), Collection)
                                foundGroup = False
                                index = 0
                                ' Linear scan over the 1-based membership list that stops at the
                                ' first match. LCase on both sides means paths differing only in
                                ' letter case count as the same group.
                                While Not (foundGroup Or index = _memberof.Count)
                                    index = index + 1
                                    If LCase(_memberof(index)("GroupPath")) = LCase(_groupPath) Then
                                        foundGroup = True
                                    End If
                                End While
                                ' The link exists in the CMS but the directory does not list that
                                ' group for the user, so it is reported.
                                If Not foundGroup Then
                                    retEntry.Add(CLng(CMSUserEntry("UserID")), "UserID")
                                    retEntry.Add(FormatDisplayName(CStr(CMSUserEntry("UserName")), CStr(CMSUserEntry("Domain")), eUserType.user), "UserName")
                                    retEntry.Add(CLng(CMSGroupRow("GroupID")), "GroupID")
                                    retEntry.Add(FormatDisplayName(CStr(CMSGroupRow("GroupName")), CStr(CMSGroupRow("GroupDomain")), eUserType.Group), "GroupName")
                                    retSetFinal.Add(retEntry)
                                    retEntry = Nothing
                                End If
                                _memberof = Nothing
                                ' Resetting index and foundGroup keeps the next link's search
                                ' starting from the first membership.
                                index = 0
                                foundGroup = False
                            Else
                                retEntry.Add(CLng(CMSUserEntry("UserID")), "UserID")
                                retEntry.Add(FormatDisplayName(CStr(CMSUserEntry("UserName")), CStr(CMSUserEntry("Domain")), eUserType.user), "UserName")
                                retEntry.Add(CLng(CMSGroupRow("GroupID")), "GroupID")
                                retEntry.Add(FormatDisplayName(CStr(CMSGroupRow("GroupName")), CStr(CMSGroupRow("GroupDomain")), eUserType.Group), "GroupName")
                                retSetFinal.Add(retEntry)
                                retEntry = Nothing
                            End If
                            CMSUserEntry = Nothing
                            CMSGroupRow = Nothing
                        End If

                    Next


                End If


            Else

                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If

                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))



            End If
            ' Finally sets retSetFinal to Nothing only after this value has been taken, so the
            ' caller still receives the list.
            Return (retSetFinal)


        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

            dbAccess = Nothing
            adUser = Nothing
            CMSUsrCollection = Nothing
            CMSUserRow = Nothing
            GroupRows = Nothing
            UserToGroups = Nothing
            CMSUsrGroups = Nothing
            _memberof = Nothing
            retEntry = Nothing
            retSetFinal = Nothing
            CMSUserEntry = Nothing
            CMSGroupRow = Nothing
            CMSUserGroupCollection = Nothing
            ADUsrGroupCol = Nothing
        End Try

        ' Reached only if ThrowException returns without throwing.
        Return New Collection

    End Function

    ''' <summary>
    ''' UserIDs, GroupIDs and actions are parallel 1-based Collections, indexed by position up to
    ''' UserIDs.Count. Only "delete" does anything, removing the user from the group, and every
    ''' other action string is ignored.
    ''' </summary>
    Public Function SynchCMSRelationshipsToAD(ByVal UserIDs As Collection, ByVal GroupIDs As Collection, ByVal actions As Collection) As Boolean
        Dim index As Integer
        Dim memberUserId As Int64
        Dim groupid As Int64
        Dim action As String
        Dim ids As Collection
        Dim gids As Collection
        Dim acts As Collection
        Dim UserID As Int64 = m_iCallerId

        Try

            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse _
                         Me.IsARoleMember_UserAdmin OrElse _
                        Me.IsARoleMember_MemberAdmin) Then

                ids = UserIDs
                gids = GroupIDs
                acts = actions

                For index = 1 To UserIDs.Count
                    memberUserId = CLng(ids(index))
                    groupid = CLng(gids(index))
                    action = CStr(acts(index))
                    If (action = "delete") Then
                        ' A True result from DeleteUserFromGroupv2_0 is treated as an error. The
                        ' resulting throw stops the loop, and removals already made for earlier
                        ' items stay in place.
                        If DeleteUserFromGroupv2_0(memberUserId, groupid, False) Then
                            If (Me.m_refMsg Is Nothing) Then
                                Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                            End If

                            Throw New Exception(Me.m_refMsg.GetMessage("com: delete user from group error "))
                        End If
                    End If
                Next

            Else

                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If

                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))

            End If
            ' Returns False after every item is processed without an exception.
            Return (False)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds five Boolean flags, NeedToSynchUsers, NeedToSynchGroups, NeedToSynchRelationships,
    ''' NeedToDeSynchUsers and NeedToDeSynchGroups, and each branch below adds all five. Their
    ''' values depend on the ADAuthentication and ADIntegration site settings.
    ''' </summary>
    Public Function GetADStatus() As Collection

        Dim retSet As New Collection
        Dim UserToGroups As Collection
        Dim GroupRows As Collection
        Dim dbAccess As DataIO.EkUserRW
        Dim SiteVariables As Hashtable
        Dim UserID As Int64 = m_iCallerId
        Dim site As New EkSite(Me.m_RequestInfo)

        Try
            If (IsAllowed(UserID, 0, "users", "IsAdmin", 0) OrElse _
                         Me.IsARoleMember_UserAdmin OrElse _
                        Me.IsARoleMember_MemberAdmin) Then

                dbAccess = New DataIO.EkUserRW(Me.m_RequestInfo)
                SiteVariables = site.GetSiteVariables()
                ' An empty settings table means the AD flags below cannot be read, so the method
                ' throws instead of guessing.
                If SiteVariables.Count = 0 Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If

                    Throw New Exception(Me.m_refMsg.GetMessage("com: Could not retrieve CMS settings"))
                End If

                ' With authentication set to 1 and integration on, only the three synchronize
                ' checks can be True. Both sides of And are evaluated even when the first is
                ' False.
                If (CLng(SiteVariables("ADAuthentication")) = 1) And CBool(SiteVariables("ADIntegration")) = True Then
                    'Retrieve users and groups where they have been integrated into the provider.
                    'And does not have an entry in the Memebership Tables
                    UserToGroups = Me.GetCMSUsersToSynch(1)
                    ' Max = 1 keeps each probe cheap, since only whether Count is zero matters.
                    ' For relationships, more than one link produces a single placeholder entry.
                    Dim SynchGroups As Collection = Me.GetCMSGroupsToSynch(1)
                    GroupRows = Me.GetCMSRelationshipsToSynch(1)
                    If UserToGroups.Count <> 0 Then
                        retSet.Add(True, "NeedToSynchUsers")
                    Else
                        retSet.Add(False, "NeedToSynchUsers")
                    End If

                    If SynchGroups.Count <> 0 Then
                        retSet.Add(True, "NeedToSynchGroups")
                    Else
                        retSet.Add(False, "NeedToSynchGroups")
                    End If

                    If GroupRows.Count <> 0 Then
                        retSet.Add(True, "NeedToSynchRelationships")
                    Else
                        retSet.Add(False, "NeedToSynchRelationships")
                    End If

                    retSet.Add(False, "NeedToDeSynchUsers")
                    retSet.Add(False, "NeedToDeSynchGroups")

                ElseIf CLng(SiteVariables("ADAuthentication")) = 1 And CBool(SiteVariables("ADIntegration")) = False Then
                    ''Retrieve users and group where they have been integrated into the provider.
                    ''And does not have an entry in the Memebership Tables
                    UserToGroups = Me.GetCMSUsersToSynch(1)
                    If UserToGroups.Count <> 0 Then
                        retSet.Add(True, "NeedToSynchUsers")
                    Else
                        retSet.Add(False, "NeedToSynchUsers")

                    End If

                    If (Me.DeSynchUserGroups(False).Count > 0) Then
                        retSet.Add(True, "NeedToDeSynchGroups")
                    Else
                        retSet.Add(False, "NeedToDeSynchGroups")
                    End If

                    retSet.Add(False, "NeedToSynchGroups")
                    retSet.Add(False, "NeedToSynchRelationships")
                    retSet.Add(False, "NeedToDeSynchUsers")
                Else
                    retSet.Add(False, "NeedToSynchUsers")
                    retSet.Add(False, "NeedToSynchGroups")
                    retSet.Add(False, "NeedToSynchRelationships")

                    'Retrieve the users and groups that have been previously synchronized but have since been
                    'de-syncronized or have had MappedToDomain (the domain they were synching from) IN the auth_domain_tbl.
                    'And does have an entry in the Memebership Tables.
                    UserToGroups = Me.DeSynchUsers(False)
                    If (UserToGroups.Count > 0) Then
                        retSet.Add(True, "NeedToDeSynchUsers")
                    Else
                        retSet.Add(False, "NeedToDeSynchUsers")
                    End If

                    If (Me.DeSynchUserGroups(False).Count > 0) Then
                        retSet.Add(True, "NeedToDeSynchGroups")
                    Else
                        retSet.Add(False, "NeedToDeSynchGroups")
                    End If
                End If
                ' The Return value is captured before Finally sets retSet to Nothing.
                Return (retSet)

            Else

                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If

                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            retSet = Nothing
            SiteVariables = Nothing
            UserToGroups = Nothing
            GroupRows = Nothing
        End Try

        Return New Collection

    End Function

    ''' <summary>
    ''' Delegates to DisplayUserName; uType receives eUserType values such as eUserType.Group or
    ''' eUserType.user.
    ''' </summary>
    Public Function FormatDisplayName(ByVal [Name] As String, ByVal Domain As String, ByVal uType As Int32) As String
        Dim str As String

        str = DisplayUserName([Name], Domain, uType)
        Return str

    End Function
#End Region

#Region "Add/Update User and User Group"
    ''' <summary>
    ''' Saves display preferences for the given UserId, which can differ from the caller. width,
    ''' height, folderid and template are copied as given. dispborders and disptitletext default to
    ''' "0" and pagesize defaults to "50" when absent. forcesetting is kept only for admin or
    ''' user/member admin callers and is dropped without notice for anyone else.
    ''' </summary>
    Public Function UpdateUserPreferences(ByVal [UserId] As Int64, ByVal cPreferences As Object) As Object
        Dim dbAccess As DataIO.EkUserRW
        Dim cProperties As New Collection
        Dim requestingUserId As Int64 = m_iCallerId

        Try
            ' A caller id of zero is rejected before any data access.
            If requestingUserId = 0 Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("User does not have permissions to carry out the request."))
            End If

            dbAccess = New DataIO.EkUserRW(Me.m_RequestInfo)
            ' cPreferences is late-bound Object; the key reads below rely on this validation
            ' having accepted it as a keyed collection.
            ValidateUserPrefCollection(cPreferences)

            cProperties.Add(cPreferences("width"), "width")
            cProperties.Add(cPreferences("height"), "height")
            cProperties.Add(cPreferences("folderid"), "folderid")
            cProperties.Add(cPreferences("template"), "template")

            If EkFunctions.DoesKeyExist(cPreferences, "dispborders") Then
                cProperties.Add(cPreferences("dispborders"), "dispborders")
            Else
                cProperties.Add("0", "dispborders")
            End If

            If EkFunctions.DoesKeyExist(cPreferences, "disptitletext") Then
                cProperties.Add(cPreferences("disptitletext"), "disptitletext")
            Else
                cProperties.Add("0", "disptitletext")
            End If

            If EkFunctions.DoesKeyExist(cPreferences, "pagesize") Then
                cProperties.Add(cPreferences("pagesize"), "pagesize")
            Else
                cProperties.Add("50", "pagesize")
            End If

            ' A non-admin's forcesetting is dropped rather than raising an error, so the other
            ' preferences are still saved.
            If EkFunctions.DoesKeyExist(cPreferences, "forcesetting") Then
                If (IsAllowed(requestingUserId, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin) Then
                    cProperties.Add(cPreferences("forcesetting"), "forcesetting")
                End If
            End If

            ' Returns whatever the data layer returns for the update.
            Return dbAccess.UpdateUserPreferences([UserId], cProperties)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' Reached only if ThrowException returns without throwing.
        Return True
    End Function
#End Region

End Class
