' Exposes friend, selected-friend and friend-invitation operations by passing each call on to an
' inner friends API object. Every public member follows the same sequence. It stores
' FriendsAPIInstance in the inherited friendsAPI field, makes one call on that field, and calls
' restoreActualUserID with the Friends instance type in a Finally block. That last step runs
' whether the inner call returns or throws. No member catches exceptions, so they reach the caller
' after the Finally step. Paged members unpack a PagingInfo into separate values for the inner
' call.
Imports Jallavik.Cms.BusinessObjects.Community
Imports Jallavik.Cms.BusinessObjects.DirectoryApproval
Imports Jallavik.Cms.Content

Namespace API.Community
''' <summary>
''' Declares no fields of its own. The friendsAPI field, FriendsAPIInstance and restoreActualUserID
''' all come from Common, so every member shares that field and overwrites it before using it.
''' </summary>
Public Class Friends : Inherits Common

    #Region "Public"

    #Region "Add selected friend"
    
    ''' <summary>
    ''' Takes only the invitation id; no user id is passed to the inner AcceptFriendInvite.
    ''' </summary>
    Public Sub AcceptFriendInvite(ByVal invitationId As Int64)
        Try
            ' The field is reassigned on every call rather than once, so it always holds what
            ' FriendsAPIInstance returns for this call.
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.AcceptFriendInvite(invitationId)
        Finally
            ' Placed in Finally so the restore step also runs when the inner call throws. Every
            ' member in this class ends this way, and new members should do the same.
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub
    
    
    ''' <summary>
    ''' The selected-friend members call the inner ...SelectedFriendForUser methods, which are
    ''' separate from the AddFriendForUser and DeleteFriendForUser calls used by AddFriend and
    ''' DeleteFriend.
    ''' </summary>
    Public Sub AddSelectedFriend(ByVal selectedFriendUserId As Int64, ByVal userId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.AddSelectedFriendForUser(selectedFriendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub

    Public Sub DeleteSelectedFriend(ByVal selectedFriendUserId As Int64, ByVal userId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.DeleteSelectedFriendForUser(selectedFriendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub

    Public Function GetSelectedFriends(ByVal userId As Int64) As DirectoryUserData()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetSelectedFriendsForUser(userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    Public Function IsSelectedFriend(ByVal friendUserId As Int64, ByVal userId As Int64) As Boolean
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.IsSelectedFriendForUser(friendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    #End Region
    
    ''' <summary>
    ''' Passes friendUserId, userId and directoryId to the inner call in the same order as this
    ''' signature.
    ''' </summary>
    Public Sub MoveFriend(ByVal friendUserId As Int64, ByVal userId As Int64, ByVal directoryId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.MoveFriendForUser(friendUserId, userId, directoryId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub

    Public Overloads Sub AddFriend(ByVal friendUserId As Int64, ByVal userId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.AddFriendForUser(friendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub
    
    ''' <summary>
    ''' The argument order changes here: the inner AddFriendForUser receives directoryId second and
    ''' userId third, while this signature puts userId before directoryId. For example, AddFriend(5,
    ''' 9, 2) reaches the inner API as (5, 2, 9). Keep this mapping when editing either side.
    ''' </summary>
    Public Overloads Sub AddFriend(ByVal friendUserId As Int64, ByVal userId As Int64, ByVal directoryId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.AddFriendForUser(friendUserId, directoryId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub

    Public Sub DeleteFriend(ByVal friendUserId As Int64, ByVal userId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.DeleteFriendForUser(friendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the FriendStatus enumeration value from the inner API unchanged.
    ''' </summary>
    Public Function GetFriendStatus(ByVal friendUserId As Int64, ByVal userId As Int64) As Jallavik.Cms.Common.EkEnumeration.FriendStatus
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetFriendStatus(friendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    Public Function IsFriend(ByVal friendUserId As Int64, ByVal userId As Int64) As Boolean
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.IsFriendForUser(friendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    Public Overloads Function GetFriends(ByVal userId As Int64) As DirectoryUserData()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetFriendsForUser(userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    Public Overloads Function GetFriends(ByVal userId As Int64, ByVal directoryID As Int64) As DirectoryUserData()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetFriendsForUser(userId, directoryID)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    ''' <summary>
    ''' pagingInfo is read while building the arguments. A Nothing value throws
    ''' NullReferenceException inside the Try, so the Finally step still runs. A literal 0 is
    ''' appended after the four paging values.
    ''' </summary>
    Public Overloads Function GetFriends(ByVal userId As Int64, ByVal pagingInfo As PagingInfo) As DirectoryUserData()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetFriendsForUser(userId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords, 0)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function
    
    ''' <summary>
    ''' Unlike the three-argument paged overload, directoryID goes second, ahead of the paging
    ''' values, and no trailing 0 is passed.
    ''' </summary>
    Public Overloads Function GetFriends(ByVal userId As Int64, ByVal pagingInfo As PagingInfo, ByVal directoryID As Int64) As DirectoryUserData()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetFriendsForUser(userId, directoryID, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    ''' <summary>
    ''' Unpacks the paging values in the same order as GetFriends (CurrentPage, RecordsPerPage,
    ''' TotalPages, TotalRecords) but returns FriendInvitation objects instead of user data.
    ''' </summary>
    Public Function GetSentFriendInvitations(ByVal userId As Int64, ByVal pagingInfo As PagingInfo) As Jallavik.Cms.Community.FriendInvitation()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetSentFriendInvitations(userId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    ''' <summary>
    ''' Appends the same trailing literal 0 as the two-argument paged GetFriends.
    ''' </summary>
    Public Function GetInvitedUsers(ByVal userId As Int64, ByVal pagingInfo As PagingInfo) As DirectoryUserData()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetInvitedUsers(userId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords, 0)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    Public Function GetPendingFriends(ByVal userId As Int64, ByVal pagingInfo As PagingInfo) As DirectoryUserData()
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.GetPendingFriendsForUser(userId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function

    ''' <summary>
    ''' Passes fromUserId and toUserId in this order to AcceptPendingFriendForUser.
    ''' </summary>
    Public Sub AcceptPendingFriend(ByVal fromUserId As Int64, ByVal toUserId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.AcceptPendingFriendForUser(fromUserId, toUserId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub


    Public Sub AddPendingFriend(ByVal friendUserId As Int64, ByVal userId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.AddPendingFriendForUser(friendUserId, userId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub


    ''' <summary>
    ''' Both overloads share a name but call different inner methods. This one calls
    ''' DeletePendingFriendRequest with the two user ids in signature order.
    ''' </summary>
    Public Overloads Sub DeletePendingFriendRequest(ByVal fromUserId As Int64, ByVal toUserId As Int64)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.DeletePendingFriendRequest(fromUserId, toUserId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub
    ''' <summary>
    ''' Calls DeleteSentFriendRequestByEmail and reverses the order: the email address goes first
    ''' and fromUserId second.
    ''' </summary>
    Public Overloads Sub DeletePendingFriendRequest(ByVal fromUserId As Int64, ByVal toEmailAddress As String)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Me.friendsAPI.DeleteSentFriendRequestByEmail(toEmailAddress, fromUserId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a single DirectoryAdvancedUserData rather than an array. The directoryId is passed
    ''' before the paging values and a trailing 0 after them.
    ''' </summary>
    Public Function GetFriendsDirectory(ByVal userId As Int64, _
                                        ByVal directoryId As Int64, _
                                        ByVal pagingInfo As PagingInfo) As DirectoryAdvancedUserData
        Try
            Me.friendsAPI = Me.FriendsAPIInstance

            Return Me.friendsAPI.GetFriendsDirectoryForUser(userId, directoryId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords, 0)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function


    ''' <summary>
    ''' Passes the whole request object through and returns the inner API's Collection of Invitation
    ''' as is.
    ''' </summary>
    Public Function InviteUsers(ByVal invitationData As Jallavik.Cms.Common.InvitationSendRequestData) As Collections.ObjectModel.Collection(Of Jallavik.Cms.Community.Invitation)
        Try
            Me.friendsAPI = Me.FriendsAPIInstance
            Return Me.friendsAPI.InviteUsers(invitationData)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.Friends)
        End Try
    End Function


    #End Region

End Class
End Namespace
