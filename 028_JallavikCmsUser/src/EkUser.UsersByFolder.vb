' Two ways of listing user groups for the current caller. GetAllUserGroups checks the caller's
' rights and returns every group to administrators, or all groups but the one with Id 1 to user or
' member administrator role holders. GetAllUsersByFolderId finds who holds folder edit permission,
' following an inherited folder's source. It builds display names, adding the domain when
' directory integration is on, and copies each row's keyed values into UserGroupData objects.
Option Explicit On

Partial Public NotInheritable Class EkUser
	Implements Jallavik.Cms.DataIO.IPermission

	#Region "Members"

    #Region " Groups"

    ''' <summary>
    ''' Both permitted branches load the same paged list, and paging is passed ByRef so the data
    ''' layer can update it. The Finally block makes sure a non-null array reaches the Return even
    ''' when nothing was added or an error was handled.
    ''' </summary>
    Public Function GetAllUserGroups(ByVal GroupType As Common.EkEnumeration.UserTypes, ByVal OrderBy As String, ByRef paging As PagingInfo) As UserGroupData()
        Dim retData As UserGroupData() = Nothing
        Dim allGroups As UserGroupData()
        Dim loopGroup As UserGroupData = Nothing
        ' The permission check uses the caller id held by this instance, not a parameter.
        Dim tmpCallerID As Long = m_iCallerId
        Dim groupIndex As Integer = 0

        Try
            If (IsAllowed(tmpCallerID, 0, "users", "IsAdmin", 0)) Then
                retData = CType(New DataIO.EkUserRW(m_RequestInfo).GetAllUserGroups(GroupType, OrderBy, paging), UserGroupData())
            ElseIf (IsARoleMember_UserAdmin() Or IsARoleMember_MemberAdmin()) Then
                ' Both role checks run because Or does not short-circuit. Callers with no admin
                ' right and neither role go to the permission exception below.
                allGroups = CType(New DataIO.EkUserRW(m_RequestInfo).GetAllUserGroups(GroupType, OrderBy, paging), UserGroupData())
                ' Surviving groups keep their order and are packed from index 0. For example, Ids
                ' {1, 5, 9} become {5, 9} with groupIndex ending at 2. A list holding only group 1
                ' leaves retData Nothing.
                For Each loopGroup In allGroups
                    ' Don't show the administrators group
                    If (loopGroup.Id <> 1) Then
                        ' Resize the array to add the new group
                        ReDim Preserve retData(groupIndex)
                        ' Assign the current group
                        retData(groupIndex) = loopGroup
                        ' Increment the groupIndex
                        groupIndex = groupIndex + 1
                    End If
                Next
            Else
                ' The exception is caught just below and handed to EkException.ThrowException, the
                ' same as data-layer errors.
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Set retData to an empty array if it is empty. This is required because the C# function checks for retData = Nothing when it should be = 0
            If IsNothing(retData) Then
                retData = New UserGroupData() {}
            End If
        End Try
        Return retData
    End Function


    <Obsolete("Public Function GetAllUsersByFolderId(ByVal CallerID As Long, ByVal FolderId As Long) As UserGroupData()")> _
    Public Function GetAllUsersByFolderId(ByVal CallerID As Long, ByVal FolderId As Long) As UserGroupData()

        ' This collection is only the loop variable for the rows returned below.
        Dim tempData As New Collection
        Dim AllUsersData As UserGroupData() = Nothing
        Dim ContentObj As Content.EkContent
        Dim dataObj As DataIO.EkContentRW
        Dim ADIntegration As Long
        Dim folder As FolderData = Nothing
        ' This defaults to the requested folder and is replaced only when the folder is found and
        ' inherits its permissions.
        Dim permissionFolder As Long = FolderId
        Dim users As Collection
        Dim sortedUsers As Collection
        Dim count As Integer
        Try
            ContentObj = New Content.EkContent(m_RequestInfo)
            ' Unlike GetAllUserGroups, this only requires that the passed CallerID be logged in,
            ' checked through a content object.
            If (Not (ContentObj.IsAllowed(CallerID, 0, "users", "IsLoggedIn", 0))) Then
                ' The message helper is created on first need and kept in the field for later
                ' calls.
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
            dataObj = New DataIO.EkContentRW(m_RequestInfo)
            ' Zero means directory integration is off. Any other value makes the domain part of
            ' each display name.
            ADIntegration = CLng((New Site.EkSite(m_RequestInfo)).GetSiteVariables(CallerID, False).Item("ADIntegration"))

            folder = ContentObj.GetFolderById(FolderId)
            ' For example, folder 42 inheriting from folder 7 makes the lookup use folder 7's edit
            ' permissions.
            If folder IsNot Nothing AndAlso folder.IsPermissionsInherited Then
                permissionFolder = folder.InheritedFrom
            End If
            users = DirectCast(dataObj, DataIO.EkUserRW).GetUsersWithPermission(permissionFolder, "folder", "edit")

            sortedUsers = New Collection

            ' Each row is a Collection keyed by column name. The display entries are added to that
            ' same row object, and Collection.Add raises an error if a row already has the key.
            For Each tempData In users
                '04142010
                If ADIntegration = 0 Or tempData.Item("Domain") = "" Then
                    tempData.Add(CStr(tempData.Item("UserName")), "DisplayUserName")
                Else
                    tempData.Add(CStr(tempData.Item("UserName")) & "@" & CStr(tempData.Item("Domain")), "DisplayUserName")
                End If
                '04142010
                If (ADIntegration = 0 Or tempData.Item("UserGroupDomain") = "") Then
                    tempData.Add(CStr(tempData.Item("UserGroupName")), "DisplayUserGroupName")
                Else
                    tempData.Add(CStr(tempData.Item("UserGroupName")) & "@" & CStr(tempData.Item("UserGroupDomain")), "DisplayUserGroupName")
                End If

                sortedUsers.Add(tempData)
                ' Reassigning the loop variable does not affect iteration, because For Each
                ' assigns the next row on each pass.
                tempData = Nothing
                tempData = New Collection
            Next
            ' With no rows the method returns Nothing rather than an empty array.
            If (sortedUsers.Count > 0) Then
                ReDim AllUsersData(sortedUsers.Count - 1)
                ' The Collection is 1-based and the array is 0-based, so row count goes to slot
                ' count - 1.
                For count = 1 To sortedUsers.Count

                    AllUsersData(count - 1) = New UserGroupData
                    '06292009(7.1-7.5)
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "UserID")) Then
                        ' Under late binding, 0, False and empty strings also compare equal to
                        ' Nothing. Such values are skipped here and in the blocks below, leaving
                        ' whatever the new object holds.
                        If Not (sortedUsers(count).Item("UserID") = Nothing) Then
                            AllUsersData(count - 1).UserId = CType(sortedUsers(count).Item("UserID"), Long)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "Domain")) Then
                        If Not (sortedUsers(count).Item("Domain") = Nothing) Then
                            AllUsersData(count - 1).Domain = CType(sortedUsers(count).Item("Domain"), String)
                        End If
                    End If
                    '06292009(7.1-7.5)
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "UserName")) Then
                        If Not (sortedUsers(count).Item("UserName") = Nothing) Then
                            AllUsersData(count - 1).UserName = CType(sortedUsers(count).Item("UserName"), String)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "DisplayUserName")) Then
                        If Not (sortedUsers(count).Item("DisplayUserName") = Nothing) Then
                            AllUsersData(count - 1).DisplayUserName = CType(sortedUsers(count).Item("DisplayUserName"), String)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "DisplayUserGroupName")) Then
                        If Not (sortedUsers(count).Item("DisplayUserGroupName") = Nothing) Then
                            AllUsersData(count - 1).GroupDisplayName = CType(sortedUsers(count).Item("DisplayUserGroupName"), String)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "UserGroupId")) Then
                        If Not (sortedUsers(count).Item("UserGroupId") = Nothing) Then
                            ' The group id key fills Id, while the user id fills UserId.
                            AllUsersData(count - 1).Id = CType(sortedUsers(count).Item("UserGroupId"), Long)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "UserGroupName")) Then
                        If Not (sortedUsers(count).Item("UserGroupName") = Nothing) Then
                            AllUsersData(count - 1).GroupName = CType(sortedUsers(count).Item("UserGroupName"), String)
                        End If
                    End If
                    '06292009(7.1-7.5)
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "UserGroupDomain")) Then
                        If Not (sortedUsers(count).Item("UserGroupDomain") = Nothing) Then
                            AllUsersData(count - 1).GroupDomain = CType(sortedUsers(count).Item("UserGroupDomain"), String)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "GroupPath")) Then
                        If Not (sortedUsers(count).Item("GroupPath") = Nothing) Then
                            AllUsersData(count - 1).GroupPath = CType(sortedUsers(count).Item("GroupPath"), String)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "MemberShipGroup")) Then
                        If Not (sortedUsers(count).Item("MemberShipGroup") = Nothing) Then
                            AllUsersData(count - 1).IsMemberShipGroup = CType(sortedUsers(count).Item("MemberShipGroup"), Boolean)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "MemberShipUser")) Then
                        If Not (sortedUsers(count).Item("MemberShipUser") = Nothing) Then
                            AllUsersData(count - 1).IsMemberShipUser = CType(sortedUsers(count).Item("MemberShipUser"), Boolean)
                        End If
                    End If
                    If (Common.EkFunctions.DoesKeyExist(sortedUsers(count), "EmailAddr1")) Then
                        If Not (sortedUsers(count).Item("EmailAddr1") = Nothing) Then
                            ' Only the first email column is copied.
                            AllUsersData(count - 1).Email = CType(sortedUsers(count).Item("EmailAddr1"), String)
                        End If
                    End If
                Next
            End If

            ' The array is captured for return before Finally runs, so clearing AllUsersData there
            ' does not empty the result.
            Return AllUsersData
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            dataObj = Nothing
            AllUsersData = Nothing
            sortedUsers = Nothing
            users = Nothing
            tempData = Nothing
        End Try
        ' This is reached only if the exception handler returns normally.
        Return Nothing
    End Function

    #End Region

    #End Region

End Class
