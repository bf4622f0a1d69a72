Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.User

Namespace Community

    ''' <summary>
    ''' API for Friends
    ''' </summary>
    Public Class FriendsAPI
        Inherits Jallavik.Cms.CommonApi

        ''' <summary>
        ''' Builds a fresh UserAPI and copies the caller id, user id and unique id from this
        ''' request, so user lookups made through it run under the same request identity as this
        ''' FriendsAPI. InviteUsers uses it to read the sender's name.
        ''' </summary>
        Protected Function GetUserApi() As UserAPI
            Dim api As New UserAPI()
            api.RequestInformationRef.CallerId = RequestInformationRef.CallerId
            api.RequestInformationRef.UserId = RequestInformationRef.UserId
            api.RequestInformationRef.UniqueId = RequestInformationRef.UniqueId
            Return api
        End Function

#Region "Directory Methods"
        ''' <summary>
        ''' Gets all un assigned directory users
        ''' </summary>
        ''' <returns>array of directoryUserData</returns>
        Public Function GetAllUnassignedDirectoryUser(ByVal directoryId As Long) As DirectoryUserData()
            ' The directory id is wrapped in a DirectoryBaseRequest because the content layer
            ' takes a request object rather than a bare id.
            Try
                Dim request As New DirectoryBaseRequest
                request.DirectoryId = directoryId
                Return (EkContentRef.GetAllUnAssignedDirectoryUser(request))
            Catch ex As Exception
                ' Errors go to EkException.ThrowException. The Return Nothing after it is reached
                ' only if that call returns instead of raising.
                EkException.ThrowException(ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Loads list of directory items
        ''' </summary>
        ''' <param name="request">Request criteria</param>
        ''' <returns>list of Cms object</returns>
        Public Function GetAllDirectoryUser(ByRef request As DirectoryRequest) As DirectoryUserData()
            Try
                ' The request is passed straight through to the content layer. GetFriendsForUser
                ' reads paging totals back from the same request object after this call, so those
                ' values are set on it.
                Return EkContentRef.GetAllDirectoryUser(request)
            Catch ex As Exception
                EkException.ThrowException(ex)
                Return Nothing
            End Try
        End Function

        Public Function LoadDirectory(ByRef request As DirectoryUserRequest) As DirectoryAdvancedUserData
            Try
                ' Unlike GetFriendsDirectoryForUser, this pass-through runs no Messaging license
                ' check and does not change the request before loading.
                Return EkContentRef.LoadDirectory(request)
            Catch ex As Exception
                EkException.ThrowException(ex)
                Return Nothing
            End Try
        End Function

        'Add selected friend
        Public Sub AddSelectedFriendForUser(ByVal selectedFriendUserId As Long, ByVal userId As Long)
            ' Uses the same AddDirectoryItem call as AddFriendForUser. The SelectedFriend
            ' community type is what keeps these entries apart from ordinary friends.
            EkContentRef.AddDirectoryItem(selectedFriendUserId, userId, EkEnumeration.CommunityType.SelectedFriend)
        End Sub

        Public Sub DeleteSelectedFriendForUser(ByVal selectedFriendUserId As Long, ByVal userId As Long)
            ' Removes only the SelectedFriend entry, through its own content-layer call rather
            ' than DeleteFriendForUser.
            EkContentRef.DeleteSelectedFriendForUser(selectedFriendUserId, userId)
        End Sub

        Public Function GetSelectedFriendsForUser(ByVal userId As Long) As DirectoryUserData()

            'check if user have right license to use 
            If Not Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(Me.RequestInformationRef, Jallavik.Cms.DataIO.LicenseManager.Feature.Messaging, True) Then
                Throw New Exception(New Jallavik.Cms.Common.EkMessageHelper(Me.RequestInformationRef).GetMessage("feature locked error") & Jallavik.Cms.DataIO.LicenseManager.Feature.Messaging.ToString())
            End If

            Dim dirReq As New DirectoryRequest
            Try
                dirReq.UserId = userId
                ' BookMark chooses the community type to list. Here it is SelectedFriend, where
                ' GetFriendsForUser uses Friend. No directory id or paging is set, so the request
                ' keeps its own defaults.
                dirReq.BookMark = EkEnumeration.CommunityType.SelectedFriend
                Return EkContentRef.GetAllDirectoryUser(dirReq)
            Catch ex As Exception
                EkException.ThrowException(ex)
                Return Nothing
            End Try

        End Function

        Public Function IsSelectedFriendForUser(ByVal friendUserId As Long, ByVal userId As Long) As Boolean
            ' The content layer takes the owner first and the friend second, which is the reverse
            ' of this method's parameters. Keep the swap if either signature changes.
            Return EkContentRef.IsSelectedFriendForUser(userId, friendUserId)
        End Function

        Public Sub MoveMyFriend(ByVal friendUserId As Long, ByVal DirectoryId As Long)
            ' Acts for RequestInformationRef.CallerId, whereas DeleteMyFriend and GetMyFriends use
            ' Me.UserId.
            Me.MoveFriendForUser(friendUserId, Me.RequestInformationRef.CallerId, DirectoryId)
        End Sub

        Public Sub MoveFriendForUser(ByVal friendUserId As Long, ByVal userId As Long, ByVal DirectoryId As Long)
            ' The move happens only when friendUserId is already a friend of userId. Otherwise the
            ' call silently does nothing and raises no error.
            If IsFriendForUser(friendUserId, userId) Then
                ' MoveFriend takes the directory first, then the owner, then the friend.
                EkContentRef.MoveFriend(DirectoryId, userId, friendUserId)
            End If
        End Sub

#End Region

        Public Sub AddFriend(ByVal userId As Long)
            ' Adds a friend to the caller's list directly with the Friend type. No invitation is
            ' sent; use AddPendingFriend for that.
            Me.AddFriendForUser(userId, Me.RequestInformationRef.CallerId)
        End Sub

        Public Sub AddFriendForUser(ByVal friendUserId As Long, ByVal userId As Long)
            ' Creates the Friend directory entry at once, with no invitation or approval step.
            ' AddPendingFriendForUser is the route that asks the other user first.
            EkContentRef.AddDirectoryItem(friendUserId, userId, EkEnumeration.CommunityType.Friend)
        End Sub

        ''' <summary>
        ''' Convienence call for the common API function
        ''' </summary>
        ''' <param name="friendUserId"></param>
        ''' <param name="userId"></param>
        Public Sub AddFriendForUser(ByVal friendUserId As Long, ByVal Id As Long, ByVal userId As Long)
            ' Passes Id as the first argument of the four-argument AddDirectoryItem, ahead of the
            ' friend and owner ids, still with the Friend type.
            EkContentRef.AddDirectoryItem(Id, friendUserId, userId, EkEnumeration.CommunityType.Friend)
        End Sub

        Public Sub DeleteFriendForUser(ByVal friendUserId As Long, ByVal userId As Long)
            ' Removes the friendship entry as the content layer defines it. Pending invitations
            ' are separate and are deleted through the Delete...Request methods.
            EkContentRef.DeleteFriendForUser(friendUserId, userId)
        End Sub

        Public Sub DeleteMyFriend(ByVal FriendId As Long)
            ' Uses Me.UserId as the owner, not RequestInformationRef.CallerId as MoveMyFriend and
            ' IsMyFriend do.
            Me.DeleteFriendForUser(FriendId, Me.UserId)
        End Sub

        Public Sub DeleteFriendMappingForTaxonomy(ByVal taxonomyId As Long, ByVal userId As Long)
            EkContentRef.DeleteFriendMappingForTaxonomy(taxonomyId, userId)
        End Sub

        Public Function GetFriendStatus(ByVal friendUserId As Long, ByVal userId As Long) As EkEnumeration.FriendStatus
            ' As with IsSelectedFriendForUser, the owner id goes first and the friend id second,
            ' reversing this method's parameter order.
            Return EkContentRef.GetFriendStatus(userId, friendUserId)
        End Function

        Public Function IsFriendForUser(ByVal friendUserId As Long, ByVal userId As Long) As Boolean
            ' MoveFriendForUser relies on this check. The argument order is swapped the same way
            ' as GetFriendStatus.
            Return EkContentRef.IsFriendForUser(userId, friendUserId)
        End Function

        ''' <summary>
        ''' Convienence call for the common API function
        ''' </summary>
        ''' <param name="userId"></param>
        ''' <returns></returns>
        Public Function IsMyFriend(ByVal userId As Long) As Boolean
            ' Checks against RequestInformationRef.CallerId, the same identity MoveMyFriend uses.
            Return Me.IsFriendForUser(userId, Me.RequestInformationRef.CallerId)
        End Function

        Public Function GetFriendsForUser(ByVal userId As Long) As Jallavik.Cms.DirectoryUserData()
            ' Directory id 0 is passed on to the request unchanged. That is the value the paged
            ' overloads also use when no directory is given.
            Return Me.GetFriendsForUser(userId, 0)
        End Function

        Public Function GetFriendsForUser(ByVal userId As Long, ByVal DirectoryID As Long) As Jallavik.Cms.DirectoryUserData()
            Dim TmpTp As Integer = 0
            Dim TmpTU As Integer = 0
            Dim TmpTPF As Integer = 0
            ' Asks for page 1 with page size 0. Size 0 leaves the request's own page size in
            ' place, and the paging and pending totals are thrown away.
            Return Me.GetFriendsForUser(userId, DirectoryID, 1, 0, TmpTp, TmpTU, TmpTPF)
        End Function

        ''' <summary>
        ''' Convenience call for current user
        ''' </summary>
        ''' <returns></returns>
        Public Function GetMyFriends() As Jallavik.Cms.DirectoryUserData()
            ' The parameterless convenience overload lists friends of Me.UserId in directory 0
            ' through the chain of overloads above.
            Return Me.GetFriendsForUser(Me.UserId)
        End Function

        Public Function GetMyFriends(ByVal DirectoryID As Long) As Jallavik.Cms.DirectoryUserData()
            ' Same as the parameterless form, but passes the given directory on. Paging follows
            ' the same page-1, default-size rule.
            Return Me.GetFriendsForUser(Me.UserId, DirectoryID)
        End Function

        Public Function GetFriendsForUser(ByVal userId As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer, ByRef totalpending As Integer) As Jallavik.Cms.DirectoryUserData()
            ' Fills in directory 0 and forwards every paging argument and output to the full
            ' overload.
            Return Me.GetFriendsForUser(userId, 0, PageIndex, PageSize, TotalPages, TotalUsers, totalpending)
        End Function

        Public Function GetFriendsForUser(ByVal userId As Long, ByVal DirectoryID As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer, ByRef totalpending As Integer) As Jallavik.Cms.DirectoryUserData()
            ' Starts with an empty array so that a failure handled by ThrowException without
            ' raising still returns an empty result rather than Nothing.
            Dim result As Jallavik.Cms.DirectoryUserData() = Array.CreateInstance(GetType(Jallavik.Cms.DirectoryUserData), 0)
            Dim dirReq As New DirectoryRequest
            Try
                dirReq.UserId = userId
                dirReq.DirectoryId = DirectoryID
                dirReq.BookMark = EkEnumeration.CommunityType.Friend
                dirReq.CurrentPage = PageIndex
                ' A page size of zero or less is not copied, so the request keeps its default page
                ' size and cannot be given a non-positive one.
                If PageSize > 0 Then
                    dirReq.PageSize = PageSize
                End If
                result = EkContentRef.GetAllDirectoryUser(dirReq)
                ' TotalPages and RecordsAffected are read back from the request after the query
                ' has filled them in, so these lines must stay after GetAllDirectoryUser.
                TotalPages = dirReq.TotalPages
                TotalUsers = dirReq.RecordsAffected
                ' The pending count comes from the invitation store, not from the directory query,
                ' so it costs a second lookup on every call.
                totalpending = Me.GetPendingFriendsTotalForUser(userId)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Get friend invitations submitted by userId
        ''' </summary>
        ''' <param name="userId"></param>
        ''' <param name="pageIndex"></param>
        ''' <param name="pageSize"></param>
        ''' <param name="totalPages"></param>
        ''' <param name="totalItems"></param>
        ''' <returns>array of FriendInvitation</returns>
        ''' <remarks>These invitations may be invalid, check FriendInvitation.Validate()</remarks>
        Public Function GetSentFriendInvitations(ByVal userId As Long, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByRef totalItems As Integer) As FriendInvitation()
            Dim result As FriendInvitation() = Nothing
            Try
                Dim metResult As Collections.ObjectModel.Collection(Of FriendInvitation) = Nothing
                ' totalItems is filled by GetSentInvitations through ByRef, and the page count
                ' below is derived from it.
                metResult = FriendInvitation.GetSentInvitations(userId, Me.RequestInformationRef, pageIndex, pageSize, totalItems)
                If (pageSize > 0) Then
                    ' The / operator gives a Double, which VB rounds half to even when storing it
                    ' in an Integer. For 25 items of size 10, 2.5 becomes 2, and the next line
                    ' raises it to 3. For 27 items, 2.7 becomes 3 and stays 3.
                    totalPages = totalItems / pageSize
                    ' Adds one page whenever the rounded count leaves items uncovered. This makes
                    ' the result the ceiling of totalItems divided by pageSize, whichever way the
                    ' rounding went.
                    If totalPages * pageSize < totalItems Then totalPages += 1
                Else
                    ' A page size of zero or less reports zero pages rather than dividing by zero.
                    totalPages = 0
                End If
                ' Copies the collection into a typed array of exactly its size, so the result
                ' length matches the number of invitations returned for this page.
                result = Array.CreateInstance(GetType(FriendInvitation), metResult.Count)
                metResult.CopyTo(result, 0)
            Catch ex As Exception
                ' Logs, then rethrows the same exception. When that happens the Finally fallback
                ' below does not reach the caller.
                EkException.LogException(ex)
                Throw
            Finally
                ' Guarantees a non-Nothing array on every normal return.
                If IsNothing(result) Then
                    result = Array.CreateInstance(GetType(FriendInvitation), 0)
                End If
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Get users invited by userId
        ''' </summary>
        ''' <param name="userId"></param>
        ''' <param name="pageIndex"></param>
        ''' <param name="pageSize"></param>
        ''' <param name="totalPages"></param>
        ''' <param name="totalItems"></param>
        ''' <returns>array of DirectoryUserData</returns>
        Public Function GetInvitedUsers(ByVal invitedByUserId As Long, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByRef totalItems As Integer, ByRef totalpending As Integer) As DirectoryUserData()
            Dim result As DirectoryUserData() = Nothing
            Try
                Dim invites As FriendInvitation() = Nothing
                Dim du As DirectoryUserData = Nothing
                'get invites
                'create a DirectoryUserData for each
                invites = Me.GetSentFriendInvitations(invitedByUserId, pageIndex, pageSize, totalPages, totalItems)
                result = Array.CreateInstance(GetType(DirectoryUserData), invites.Length)
                For i As Integer = 0 To invites.Length - 1
                    du = New DirectoryUserData()
                    ' Each invitation's recipient becomes one DirectoryUserData in the same
                    ' position, so result(i) matches invites(i).
                    With invites(i).Recipient
                        du.Email = .Email
                        ' A recipient who is a site user gets their profile fields and user id. A
                        ' recipient who is not gets Id 0 and only an email, so callers can tell
                        ' email-only invitees apart by Id = 0.
                        If .IsUser = True Then
                            du.Avatar = .Avatar
                            du.Id = .UserId
                            du.DisplayName = .DisplayName
                            du.FirstName = .FirstName
                            du.LastName = .LastName
                        Else
                            du.Id = 0
                            du.Email = .Email
                        End If
                    End With
                    result(i) = du
                Next
                ' The pending total counts invitations waiting for invitedByUserId, not ones this
                ' user sent.
                totalpending = Me.GetPendingFriendsTotalForUser(invitedByUserId)

            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            Finally
                If IsNothing(result) Then
                    result = Array.CreateInstance(GetType(DirectoryUserData), 0)
                End If
            End Try
            Return result

        End Function

        Public Function GetPendingFriendsTotalForUser(ByVal ForUserId As Long) As Integer
            ' Both friend listings use this for their totalpending output.
            Return FriendInvitation.GetPendingFriendsTotal(ForUserId, Me.RequestInformationRef)
        End Function

        Public Function GetPendingFriendsForUser(ByVal ForUserId As Long, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByRef totalUsers As Integer) As DirectoryUserData()
            Dim result As DirectoryUserData() = Nothing
            Try
                Dim invites As Collections.ObjectModel.Collection(Of FriendInvitation) = Nothing
                Dim du As DirectoryUserData = Nothing
                'get invites
                'create a DirectoryUserData for each
                invites = FriendInvitation.GetPendingInvitations(ForUserId, Me.RequestInformationRef, pageIndex, pageSize, totalUsers)
                If (pageSize > 0) Then
                    ' Page count uses the same round-then-correct steps as
                    ' GetSentFriendInvitations. For 35 users of size 10, 3.5 rounds to 4, and
                    ' since 40 is not less than 35 it stays 4.
                    totalPages = totalUsers / pageSize
                    If totalPages * pageSize < totalUsers Then totalPages += 1
                Else
                    totalPages = 0
                End If
                result = Array.CreateInstance(GetType(DirectoryUserData), invites.Count)
                For i As Integer = 0 To invites.Count - 1
                    du = New DirectoryUserData()
                    du.Avatar = invites(i).SenderAvatar
                    du.Id = invites(i).SenderId
                    du.Username = invites(i).SenderUserName
                    du.Email = invites(i).SenderEmail
                    du.DisplayName = invites(i).SenderDisplayName
                    du.FirstName = invites(i).SenderFirstName
                    du.LastName = invites(i).SenderLastName
                    ' A blank or whitespace-only display name falls back to first and last names
                    ' joined by a space. First "A" and last "B" give "A B". If both are empty the
                    ' result is a single space.
                    If Trim(du.DisplayName) = "" Then
                        du.DisplayName = du.FirstName & " " & du.LastName
                    End If
                    result(i) = du
                Next
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            Finally
                If IsNothing(result) Then
                    result = Array.CreateInstance(GetType(DirectoryUserData), 0)
                End If
            End Try
            Return result
        End Function

        Public Sub AcceptFriendInvite(ByVal invitationId As Long)
            Try
                ' Looks up the invitation by its own id. An id that matches nothing leaves the
                ' call as a silent no-op.
                Dim friendReq As Invitation = Invitation.GetInvitation(invitationId, Me.RequestInformationRef)
                If friendReq IsNot Nothing Then
                    friendReq.Approve()
                End If
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub

        Public Sub AcceptPendingFriend(ByVal fromUserId As Long)
            ' Accepts for RequestInformationRef.CallerId as the receiving user.
            Me.AcceptPendingFriendForUser(fromUserId, Me.RequestInformationRef.CallerId)
        End Sub

        Public Sub AcceptPendingFriendForUser(ByVal fromUserId As Long, ByVal toUserId As Long)
            Try
                Dim friendReq As Invitation = Nothing
                ' Finds the invitation sent by fromUserId to toUserId. Approving it is left to the
                ' Invitation object, so no directory entry is written here.
                friendReq = FriendInvitation.GetInvitation(fromUserId, toUserId, Me.RequestInformationRef)
                If friendReq IsNot Nothing Then
                    friendReq.Approve()
                End If
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub

        Public Sub AddPendingFriend(ByVal FriendId As Long)
            ' Sends the request from RequestInformationRef.CallerId.
            Me.AddPendingFriendForUser(FriendId, Me.RequestInformationRef.CallerId)
        End Sub

        ''' <summary>
        ''' Send friend request
        ''' </summary>
        ''' <param name="FriendId"></param>
        ''' <param name="ForUserID"></param>
        ''' <remarks>use this</remarks>
        Public Sub AddPendingFriendForUser(ByVal FriendId As Long, ByVal ForUserID As Long)
            Try
                Dim uApi As New Jallavik.Cms.UserAPI
                ' Packs one user id and the sender into an InvitationSendRequestData. Sending goes
                ' through InviteUsers, so message lookup, token filling and the missing-message
                ' error all apply here too.
                Dim invite As New Jallavik.Cms.Common.InvitationSendRequestData
                invite.SenderId = ForUserID
                invite.UserIds.Add(FriendId)
                Me.InviteUsers(invite)
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Delete friend request
        ''' </summary>
        ''' <param name="FromUserId"></param>
        ''' <remarks></remarks>
        Public Sub DeletePendingFriendRequest(ByVal fromUserId As Long)
            ' Treats Me.UserId as the receiver of the request being deleted.
            Me.DeletePendingFriendRequest(fromUserId, Me.UserId)
        End Sub

        Public Sub DeletePendingFriendRequest(ByVal fromUserId As Long, ByVal toUserId As Long)
            Try
                Dim friendReq As Invitation = Nothing
                ' Deletes the invitation that fromUserId sent to toUserId. If none exists, nothing
                ' happens.
                friendReq = FriendInvitation.GetInvitation(fromUserId, toUserId, Me.RequestInformationRef)
                If friendReq IsNot Nothing Then
                    friendReq.Delete()
                End If
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub

        Public Sub DeleteSentFriendRequest(ByVal toUserId As Long)
            ' Treats Me.UserId as the sender.
            Me.DeleteSentFriendRequest(toUserId, Me.UserId)
        End Sub

        Public Sub DeleteSentFriendRequest(ByVal toUserId As Long, ByVal fromUserId As Long)
            Try
                Dim friendReq As Invitation = Nothing
                ' The parameters arrive as (to, from), but the lookup is (from, to). This is the
                ' same lookup DeletePendingFriendRequest makes, only seen from the sender's side.
                friendReq = FriendInvitation.GetInvitation(fromUserId, toUserId, Me.RequestInformationRef)
                If friendReq IsNot Nothing Then
                    friendReq.Delete()
                End If
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub

        Public Sub DeleteSentFriendRequestByEmail(ByVal toEmail As String)
            Me.DeleteSentFriendRequestByEmail(toEmail, Me.UserId)
        End Sub

        Public Sub DeleteSentFriendRequestByEmail(ByVal toEmail As String, ByVal fromUserId As Long)
            Try
                Dim friendReq As Invitation = Nothing
                ' Email-addressed invitations are found through an overload that takes the email
                ' in place of a recipient user id.
                friendReq = FriendInvitation.GetInvitation(fromUserId, toEmail, Me.RequestInformationRef)
                If friendReq IsNot Nothing Then
                    friendReq.Delete()
                End If
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Convienence call for the the default directory
        ''' </summary>
        ''' <param name="PageIndex"></param>
        ''' <param name="PageSize"></param>
        ''' <param name="TotalPages"></param>
        ''' <returns></returns>
        Public Function GetMyFriends(ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer) As Jallavik.Cms.DirectoryUserData()
            Dim TotalUsers As Integer = 0
            Dim totlaPending As Integer = 0
            ' The total users and pending counts are computed but then dropped. Only TotalPages
            ' reaches the caller.
            Return Me.GetFriendsForUser(Me.UserId, PageIndex, PageSize, TotalPages, TotalUsers, totlaPending)
        End Function

        ''' <summary>
        ''' Convienence call for a specified directory
        ''' </summary>
        ''' <param name="DirectoryID"></param>
        ''' <param name="PageIndex"></param>
        ''' <param name="PageSize"></param>
        ''' <param name="TotalPages"></param>
        ''' <returns></returns>
        Public Function GetMyFriends(ByVal DirectoryID As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer) As Jallavik.Cms.DirectoryUserData()
            Dim TotalUsers As Integer = 0
            Dim totalPending As Integer = 0
            ' Same as the overload above, but for the given directory.
            Return Me.GetFriendsForUser(Me.UserId, DirectoryID, PageIndex, PageSize, TotalPages, TotalUsers, totalPending)
        End Function

        Public Function GetFriendsDirectoryForUser(ByVal ForUserID As Long, ByVal DirectoryID As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer, ByRef totalpending As Integer) As Jallavik.Cms.DirectoryAdvancedUserData

            'check if user have right license to use 
            If Not Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(Me.RequestInformationRef, Jallavik.Cms.DataIO.LicenseManager.Feature.Messaging, True) Then
                Throw New Exception(New Jallavik.Cms.Common.EkMessageHelper(Me.RequestInformationRef).GetMessage("feature locked error") & Jallavik.Cms.DataIO.LicenseManager.Feature.Messaging.ToString())
            End If

            Dim result As Jallavik.Cms.DirectoryAdvancedUserData = Nothing
            Dim dirReq As New DirectoryUserRequest
            Try
                dirReq.UserId = ForUserID
                dirReq.DirectoryId = DirectoryID
                dirReq.BookMark = EkEnumeration.CommunityType.Friend
                ' GetItems asks LoadDirectory to include the directory's users, not just its
                ' description. Paging is set the same way as in GetFriendsForUser.
                dirReq.GetItems = True
                dirReq.CurrentPage = PageIndex
                If PageSize > 0 Then
                    dirReq.PageSize = PageSize
                End If
                result = EkContentRef.LoadDirectory(dirReq)
                TotalPages = dirReq.TotalPages
                ' The user total comes from a separate friend count, not from the paged query. A
                ' non-positive ForUserID skips that call and reports zero.
                If ForUserID > 0 Then
                    TotalUsers = EkContentRef.GetFriendsCount(ForUserID)
                Else
                    TotalUsers = 0
                End If
                totalpending = Me.GetPendingFriendsTotalForUser(ForUserID)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return result
        End Function

#Region " Invite List "

        ''' <summary>
        ''' Convenience method for invite a list of users.
        ''' </summary>
        ''' <param name="userIdList">an array of user ids</param>
        Public Function InviteUsers(ByRef userIdList() As Long, ByVal subject As String, ByVal message As String) As Collections.ObjectModel.Collection(Of Invitation)
            Dim invitations As Collections.ObjectModel.Collection(Of Invitation) = Nothing
            Dim recipients As New ActionRecipientCollection
            Dim userId As Long = 0
            Dim invite As FriendInvitation = Nothing
            Try
                ' Only the user subject and message are set, because every recipient below is a
                ' user id.
                invite = New FriendInvitation(Me.RequestInformationRef)
                invite.UserSubject = subject
                invite.UserMessage = message
                ' Each id becomes one recipient. An empty array sends to an empty recipient
                ' collection.
                For Each userId In userIdList
                    recipients.Add(New ActionRecipient(userId))
                Next
                invitations = invite.Send(recipients)
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            Finally
                ' Assigning to the function name in Finally sets the return value. A successful
                ' Send that gives back Nothing therefore returns an empty collection instead.
                If IsNothing(invitations) Then
                    invitations = New Collections.ObjectModel.Collection(Of Invitation)
                End If

                InviteUsers = invitations
                invite = Nothing
            End Try
        End Function

        Public Function InviteUsers(ByRef emailList() As String, ByVal subject As String, ByVal message As String) As Collections.ObjectModel.Collection(Of Invitation)
            Dim invitations As Collections.ObjectModel.Collection(Of Invitation) = Nothing
            Dim recipients As New ActionRecipientCollection
            Dim email As String = ""
            Dim invite As FriendInvitation = Nothing
            Try
                invite = New FriendInvitation(Me.RequestInformationRef)
                ' Email addresses may belong to site users or not, so the same subject and message
                ' are set for both audiences.
                invite.NonuserSubject = subject
                invite.UserSubject = subject
                invite.UserMessage = message
                invite.NonuserMessage = message
                For Each email In emailList
                    recipients.Add(New ActionRecipient(email))
                Next
                invitations = invite.Send(recipients)
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            Finally
                If IsNothing(invitations) Then
                    invitations = New Collections.ObjectModel.Collection(Of Invitation)
                End If
                InviteUsers = invitations
                invite = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Convenience method for invite a list of users.
        ''' </summary>
        ''' <param name="invitationData">the users, e-mail addresses and messages of the invitation</param>
        Public Function InviteUsers(ByVal invitationData As Jallavik.Cms.Common.InvitationSendRequestData) As Collections.ObjectModel.Collection(Of Invitation)
            Dim invitations As Collections.ObjectModel.Collection(Of Invitation) = Nothing
            Dim recipients As New ActionRecipientCollection
            Dim invite As FriendInvitation = Nothing
            Dim cApi As New Jallavik.Cms.ContentAPI()
            Dim msg As Jallavik.Cms.EmailMessageData = Nothing
            Dim msgs() As Jallavik.Cms.EmailMessageData = Nothing
            Dim usr As Jallavik.Cms.UserData
            Dim sender As String = String.Empty

            Try
                invite = New FriendInvitation(Me.RequestInformationRef)
                'User sender name
                invite.SenderId = IIf(invitationData.SenderId < 0, Me.RequestInformationRef.UserId, invitationData.SenderId)

                'Get sender name
                usr = GetUserApi.GetUserById(invite.SenderId, False, False)
                If (usr.DisplayName = String.Empty) Then
                    sender = usr.FirstName + " " + usr.LastName
                Else
                    sender = usr.DisplayName
                End If

                'Send emails to site users
                If invitationData.UserMessageId > 0 Then
                    msg = cApi.GetSubscriptionMessageById(invitationData.UserMessageId)
                End If
                If msg Is Nothing Then
                    msgs = cApi.GetDefaultSubscriptionMessageForType(Jallavik.Cms.Common.EkEnumeration.EmailMessageTypes.FriendInvite)
                    If msgs IsNot Nothing AndAlso msgs.Length > 0 Then
                        msg = msgs(0)
                    End If
                End If
                ' A missing template is an error only when there are user recipients to send it
                ' to. With no user ids the user message stays unset and sending goes on.
                If msg Is Nothing AndAlso invitationData.UserIds.Count > 0 Then
                    EkException.ThrowException(New Exception("No email message found for Friend Invite. Have an administrator add one in Commmunity Messages."))
                End If
                If msg IsNot Nothing Then
                    invite.UserMessage = ReplaceInviteTokens(msg.Text, invitationData, sender)
                    invite.UserSubject = ReplaceInviteTokens(msg.Subject, invitationData, sender)
                End If

                'Send email to non site users
                msg = Nothing
                If invitationData.NonuserMessageId > 0 Then
                    msg = cApi.GetSubscriptionMessageById(invitationData.NonuserMessageId)
                End If
                If msg Is Nothing Then
                    msgs = cApi.GetDefaultSubscriptionMessageForType(Jallavik.Cms.Common.EkEnumeration.EmailMessageTypes.SiteInvite)
                    If msgs IsNot Nothing AndAlso msgs.Length > 0 Then
                        msg = msgs(0)
                    End If
                End If
                ' Same rule as for users: with no email addresses, a missing SiteInvite template
                ' is not an error.
                If msg Is Nothing AndAlso invitationData.EmailAddresses.Count > 0 Then
                    EkException.ThrowException(New Exception("No message found for Site Invite. Have an administrator add one in Commmunity Messages."))
                End If
                If msg IsNot Nothing Then
                    invite.NonuserMessage = ReplaceInviteTokens(msg.Text, invitationData, sender)
                    invite.NonuserSubject = ReplaceInviteTokens(msg.Subject, invitationData, sender)
                End If

                ' User ids are added before email addresses. All recipients go out in a single
                ' Send.
                For Each uid As Long In invitationData.UserIds
                    recipients.Add(New ActionRecipient(uid))
                Next uid

                For Each email As String In invitationData.EmailAddresses
                    recipients.Add(New ActionRecipient(email))
                Next email
                invitations = invite.Send(recipients)
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            Finally
                If IsNothing(invitations) Then
                    invitations = New Collections.ObjectModel.Collection(Of Invitation)
                End If
                InviteUsers = invitations
                invite = Nothing
            End Try
        End Function

        Private Function ReplaceInviteTokens(ByVal stringToReplace As String, ByVal sendData As Jallavik.Cms.Common.InvitationSendRequestData, ByVal senderName As String) As String
            ' Replaces every occurrence, starting at position 1 with a count of -1.
            ' CompareMethod.Text makes the match case-insensitive, so "@APPOPTIONALTEXT@" is
            ' replaced too.
            ReplaceInviteTokens = Replace(stringToReplace, "@appOptionalText@", sendData.OptionalText, 1, -1, CompareMethod.Text)
            ' The sender name is substituted after the optional text, so a sender-name token that
            ' appears inside OptionalText is also replaced.
            ReplaceInviteTokens = Replace(ReplaceInviteTokens, "@appSenderName@", senderName, 1, -1, CompareMethod.Text)
        End Function

#End Region 'Invite List

    End Class 'FriendsAPI
End Namespace ' Jallavik.Cms.Community
