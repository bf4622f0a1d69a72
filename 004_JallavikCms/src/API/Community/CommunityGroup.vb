' Exposes community-group operations as thin pass-throughs to an inner API object supplied by the
' base class Common. These cover membership, join requests, invitations, group
' create/update/delete, listings, and the ids of a group's blogs, discussion boards and folder.
' Every method follows the same three steps: assign CommunityGroupAPIInstance to the inherited
' communityGroupAPI field, forward its arguments (unpacking PagingInfo where needed), and call
' restoreActualUserID with CmsApi.InstanceType.CommunityGroup from a Finally block. Because that
' call sits in Finally, it runs whether the forwarded call returns or throws. No exception is
' caught here, so failures reach the caller only after it has run.
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common

Namespace API.Community
    ''' <summary>
    ''' Declares no fields of its own; communityGroupAPI, CommunityGroupAPIInstance and
    ''' restoreActualUserID all come from Common.
    ''' </summary>
    Public Class CommunityGroup
        Inherits Common

        Public Sub AcceptGroupInvite(ByVal invitationId As Long)
            Try
                ' The field is reassigned from CommunityGroupAPIInstance at the start of every
                ' method, so each call works with whatever instance the base class returns at that
                ' moment.
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.AcceptGroupInvite(invitationId)
            Finally
                ' With Return inside the Try, the callee's result is evaluated first, then this
                ' Finally step runs, and only then does the value reach the caller; the same
                ' ordering holds in every method below.
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        ''' <summary>
        ''' request is ByRef and is handed straight on. If LoadDirectory also takes it ByRef, any
        ''' object the callee assigns to the parameter replaces the caller's variable.
        ''' </summary>
        Public Function GetDirectory(ByRef request As DirectoryGroupRequest) As DirectoryAdvancedGroupData
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.LoadDirectory(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Passes overridePending through unchanged. The two-argument overload below calls the
        ''' callee's two-argument form, so any default for that case is decided there, not here.
        ''' </summary>
        Public Sub AddUserToCommunityGroup(ByVal groupId As Long, ByVal userId As Long, ByVal overridePending As Boolean)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.AddUserToCommunityGroup(groupId, userId, overridePending)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        Public Sub AddUserToCommunityGroup(ByVal groupId As Long, ByVal userId As Long)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.AddUserToCommunityGroup(groupId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        ''' <summary>
        ''' Argument order is userId then groupId, the reverse of AddUserToCommunityGroup. Both are
        ''' Long, so swapping them compiles silently and queries the wrong pair.
        ''' </summary>
        Public Function IsCommunityGroupAdmin(ByVal userId As Long, ByVal groupId As Long) As Boolean
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.IsCommunityGroupAdmin(userId, groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Takes groupId first and userId second, matching AddUserToCommunityGroup.
        ''' </summary>
        Public Sub CancelJoinRequestForCommunityGroup(ByVal groupId As Long, ByVal userId As Long)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.CancelJoinRequestForCommunityGroup(groupId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        Public Sub RemoveUserFromCommunityGroup(ByVal groupId As Long, ByVal userId As Long)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.RemoveUserFromCommunityGroup(groupId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the Long from the callee unchanged; groupData is not checked for Nothing here.
        ''' </summary>
        Public Function AddCommunityGroup(ByVal groupData As CommunityGroupData) As Long
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.AddCommunityGroup(groupData)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        Public Sub UpdateCommunityGroup(ByVal groupData As CommunityGroupData)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.UpdateCommunityGroup(groupData)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        Public Sub DeleteCommunityGroupByID(ByVal groupId As Long)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.DeleteCommunityGroupByID(groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        ''' <summary>
        ''' Whatever the callee yields for an unknown id, including Nothing, is passed back as is.
        ''' </summary>
        Public Function GetCommunityGroupByID(ByVal groupId As Long) As CommunityGroupData
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetCommunityGroupByID(groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' This overload forwards only the result cap. The PagingInfo overload below maps to a
        ''' different callee signature.
        ''' </summary>
        Public Function GetMostPopularCommunityGroups(ByVal maxResults As Integer) As CommunityGroupData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetMostPopularCommunityGroups(maxResults)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' A Nothing pagingInfo raises NullReferenceException when CurrentPage is read.
        ''' communityGroupAPI has already been assigned by then, and the Finally step still runs.
        ''' </summary>
        Public Function GetMostPopularCommunityGroups(ByVal pagingInfo As PagingInfo) As CommunityGroupData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                ' The four PagingInfo properties are passed positionally: CurrentPage,
                ' RecordsPerPage, TotalPages, TotalRecords. If the callee declares the last two
                ' ByRef, VB copies their new values back into the pagingInfo properties after the
                ' call.
                Return communityGroupAPI.GetMostPopularCommunityGroups(pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        Public Function GetAllCommunityGroups(ByVal request As CommunityGroupRequest) As CommunityGroupData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetAllCommunityGroups(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Returns the callee's EkEnumeration.GroupMemberStatus value without mapping it.
        ''' </summary>
        Public Function GetGroupMemberStatus(ByVal communityGroupId As Long, ByVal userID As Long) As EkEnumeration.GroupMemberStatus
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetGroupMemberStatus(communityGroupId, userID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        Public Function IsUserInCommunityGroup(ByVal communityGroupId As Long, ByVal userId As Long) As Boolean
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.IsUserInCommunityGroup(communityGroupId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' The public name GetCommunityGroups forwards to GetCommunityGroupsForUser, with the same
        ''' positional PagingInfo unpacking as above.
        ''' </summary>
        Public Function GetCommunityGroups(ByVal userId As Long, ByVal pagingInfo As PagingInfo) As CommunityGroupData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetCommunityGroupsForUser(userId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Forwards to GetPendingCommunityGroupsForUser rather than a same-named callee.
        ''' </summary>
        Public Function GetPendingCommunityGroups(ByVal userId As Long, ByVal pagingInfo As PagingInfo) As CommunityGroupData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetPendingCommunityGroupsForUser(userId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' userId comes before groupId here and in DeletePendingGroupUser, the opposite of
        ''' AddUserToCommunityGroup and RemoveUserFromCommunityGroup.
        ''' </summary>
        Public Sub ApprovePendingGroupUser(ByVal userId As Long, ByVal groupId As Long)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.ApprovePendingGroupUser(userId, groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        Public Sub DeletePendingGroupUser(ByVal userId As Long, ByVal groupId As Long)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                communityGroupAPI.DeletePendingGroupUser(userId, groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Sub

        ''' <summary>
        ''' Forwards to GetAllDirectoryGroup. As in GetDirectory, request is ByRef, so a replacement
        ''' object from a ByRef callee reaches the caller.
        ''' </summary>
        Public Function GetAllCommunityGroupsInDirectory(ByRef request As DirectoryRequest) As CommunityGroupData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetAllDirectoryGroup(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        Public Function GetCommunityGroupUsers(ByVal communityGroupId As Long, ByVal pagingInfo As PagingInfo) As DirectoryUserData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                ' Unlike the other paged calls, a literal 0 is appended as a sixth argument, so
                ' callers of this overload cannot choose that value. For example, pagingInfo (2,
                ' 10, …) with group 5 forwards (5, 2, 10, TotalPages, TotalRecords, 0).
                Return communityGroupAPI.GetCommunityGroupUsers(communityGroupId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords, 0)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        Public Function GetPendingCommunityGroupUsers(ByVal communityGroupID As Long, ByVal pagingInfo As PagingInfo) As DirectoryUserData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetPendingCommunityGroupUsers(communityGroupID, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' request is ByRef and forwarded unchanged, following the same pattern as the other
        ''' request-object methods.
        ''' </summary>
        Public Function GetAllUnassignedCommunityGroupUsers(ByRef request As CommunityGroupObjectRequest) As DirectoryUserData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetAllUnassignedCommunityGroupUsers(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Returns bare ids as Long() from GetCommunityGroupBlogs; callers must load each blog
        ''' separately.
        ''' </summary>
        Public Function GetCommunityGroupBlogIds(ByVal communityGroupId As Long) As Long()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetCommunityGroupBlogs(communityGroupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Maps to GetCommunityGroupDiscussionBoards and returns ids only.
        ''' </summary>
        Public Function GetCommunityGroupDiscussionBoardIds(ByVal communityGroupId As Long) As Long()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetCommunityGroupDiscussionBoards(communityGroupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        Public Function GetCommunityGroupUserIDs(ByVal communityGroupId As Long) As Long()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetCommunityGroupUserIDs(communityGroupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Unpaged overload: it forwards only the group id, with no PagingInfo values and no
        ''' trailing 0.
        ''' </summary>
        Public Function GetCommunityGroupUsers(ByVal communityGroupId As Long) As DirectoryUserData()
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetCommunityGroupUsers(communityGroupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Long folder id from the callee as is.
        ''' </summary>
        Public Function GetFolderIdForCommunityGroup(ByVal CommunityGroupID As Long) As Long
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetFolderIdForCommunityGroup(CommunityGroupID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Returns the callee's Collection(Of Invitation) unchanged. groupId is the second
        ''' argument, after invitationData.
        ''' </summary>
        Public Function InviteUsers(ByVal invitationData As InvitationSendRequestData, ByVal groupId As Long) As Collections.ObjectModel.Collection(Of Jallavik.Cms.Community.Invitation)
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.InviteUsers(invitationData, groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Unlike the other paged methods, pagingInfo is passed as a single object rather than
        ''' unpacked into four values.
        ''' </summary>
        Public Function GetInvitedCommunityGroups(ByVal userId As Long, ByVal pagingInfo As PagingInfo) As CommunityGroupData()

            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetInvitedCommunityGroups(userId, pagingInfo)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Returns one blog id, whereas GetCommunityGroupBlogIds returns an array of them.
        ''' </summary>
        Public Function GetCommunityGroupBlog(ByVal groupId As Long) As Long
            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetCommunityGroupBlog(groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

        ''' <summary>
        ''' Forwards a Criteria(Of CommunityGroupProperty) and returns the callee's List(Of
        ''' CommunityGroupData); this is the only method in the class that returns a generic List.
        ''' </summary>
        Public Function GetList(ByVal criteria As Jallavik.Cms.Common.Criteria(Of CommunityGroupProperty)) As System.Collections.Generic.List(Of CommunityGroupData)

            Try
                communityGroupAPI = CommunityGroupAPIInstance
                Return communityGroupAPI.GetList(criteria)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CommunityGroup)
            End Try
        End Function

    End Class

End Namespace
