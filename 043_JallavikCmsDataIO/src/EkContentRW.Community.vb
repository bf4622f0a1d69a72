''' <summary>
''' Community data EkContent reads and writes: friends (user_friends_tbl), favorites and favorite
''' links (favorites_tbl), directory membership (taxonomy_item_tbl), workspace sharing
''' (workspace_share_tbl), watch lists (watch_tbl), distribution links (content_distribution_tbl)
''' and blog ownership (blogs_tbl, content_folder_tbl).
''' </summary>
Partial Public Class EkContentRW

#Region "Friends"
    ''' <summary>
    ''' Removes the user from one directory only; the item-type filter leaves any content or link
    ''' item that shares the same numeric id in that directory untouched.
    ''' </summary>
    Public Sub DeleteFriendMappingForTaxonomy(ByVal taxonomyId As Long, ByVal userId As Long)
        ExecLibrarySql("DELETE FROM taxonomy_item_tbl WHERE taxonomy_id = @taxonomy_id AND taxonomy_item_id = @user_id AND taxonomy_item_type = @type", "@taxonomy_id", taxonomyId, "@user_id", userId, "@type", CInt(EkEnumeration.TaxonomyItemType.User))
    End Sub

    ''' <summary>Ends the friendship both ways and drops the friend from the user's directories.</summary>
    Public Sub DeleteFriendForUser(ByVal userId As Long, ByVal friendId As Long)
        ' The OR clause deletes both the row owned by userId and the mirror row owned by friendId,
        ' so neither side keeps the other in user_friends_tbl; the directory cleanup that follows
        ' covers only userId's directories, not friendId's.
        ExecLibrarySql("DELETE FROM user_friends_tbl WHERE (user_id = @user_id AND friend_id = @friend_id) OR (user_id = @friend_id AND friend_id = @user_id)", "@user_id", userId, "@friend_id", friendId)
        DeleteSelectedFriendForUser(userId, friendId)
    End Sub

    ''' <summary>Drops the friend from the user's friend directories only.</summary>
    Public Sub DeleteSelectedFriendForUser(ByVal userId As Long, ByVal friendId As Long)
        ' The join to taxonomy_tbl restricts the delete to directories whose user_id is userId,
        ' across all of them at once; the same friend filed in another user's directories stays
        ' where it is.
        ExecLibrarySql("DELETE i FROM taxonomy_item_tbl i INNER JOIN taxonomy_tbl t ON t.taxonomy_id = i.taxonomy_id WHERE t.user_id = @user_id AND i.taxonomy_item_id = @friend_id AND i.taxonomy_item_type = @type", "@user_id", userId, "@friend_id", friendId, "@type", CInt(EkEnumeration.TaxonomyItemType.User))
    End Sub

    Public Sub MoveFriend(ByVal directoryId As Long, ByVal userId As Long, ByVal friendId As Long)
        ' Clearing every directory of the user first turns the insert into a move: a friend filed
        ' in two of the user's directories ends up in directoryId alone, and, when directoryId is
        ' one of the user's directories, repeating the call leaves one row rather than two.
        DeleteSelectedFriendForUser(userId, friendId)
        ' Both language columns get the same value, the ContentLanguage of m_objRI, whereas
        ' AddFavoriteLink takes its language from the caller.
        ExecLibrarySql("INSERT INTO taxonomy_item_tbl (taxonomy_id, taxonomy_item_id, taxonomy_item_type, taxonomy_item_language, taxonomy_language_id) VALUES (@taxonomy_id, @friend_id, @type, @language, @language)", "@taxonomy_id", directoryId, "@friend_id", friendId, "@type", CInt(EkEnumeration.TaxonomyItemType.User), "@language", m_objRI.ContentLanguage)
    End Sub

    Public Function IsFriendForUser(ByVal userId As Long, ByVal friendId As Long) As Boolean
        ' Only the row owned by userId is consulted, so a friendship counts only when that
        ' direction's status is Approved; any other status gives False.
        Return GetFriendStatus(userId, friendId) = EkEnumeration.FriendStatus.Approved
    End Function

    Public Function GetFriendStatus(ByVal userId As Long, ByVal friendId As Long) As EkEnumeration.FriendStatus
        ' The status integer is cast straight to FriendStatus; TOP 1 without ORDER BY picks an
        ' arbitrary row if several match the same pair.
        Return CType(ScalarLong("SELECT TOP 1 status FROM user_friends_tbl WHERE user_id = @user_id AND friend_id = @friend_id", "@user_id", userId, "@friend_id", friendId), EkEnumeration.FriendStatus)
    End Function

    Public Function IsSelectedFriendForUser(ByVal userId As Long, ByVal friendId As Long) As Boolean
        ' True when the friend sits in at least one directory owned by the user, whatever the
        ' friendship status in user_friends_tbl says.
        Return ScalarLong("SELECT COUNT(*) FROM taxonomy_item_tbl i INNER JOIN taxonomy_tbl t ON t.taxonomy_id = i.taxonomy_id WHERE t.user_id = @user_id AND i.taxonomy_item_id = @friend_id AND i.taxonomy_item_type = @type", "@user_id", userId, "@friend_id", friendId, "@type", CInt(EkEnumeration.TaxonomyItemType.User)) > 0
    End Function

    Public Function GetFriendsCount(ByVal userId As Long) As Integer
        ' Counts only the rows the user owns with Approved status; mirror rows owned by friends
        ' are not counted.
        Return CInt(ScalarLong("SELECT COUNT(*) FROM user_friends_tbl WHERE user_id = @user_id AND status = @status", "@user_id", userId, "@status", CInt(EkEnumeration.FriendStatus.Approved)))
    End Function
#End Region

#Region "Favorites"
    Public Sub DeleteFavoritesForUser(ByVal userId As Long, ByVal contentId As Long)
        ' Only Content-type items are removed, from every directory of the user; UriFavorite links
        ' with the same id stay filed.
        ExecLibrarySql("DELETE i FROM taxonomy_item_tbl i INNER JOIN taxonomy_tbl t ON t.taxonomy_id = i.taxonomy_id WHERE t.user_id = @user_id AND i.taxonomy_item_id = @content_id AND i.taxonomy_item_type = @type", "@user_id", userId, "@content_id", contentId, "@type", CInt(EkEnumeration.TaxonomyItemType.Content))
    End Sub

    Public Function IsFavoriteForUser(ByVal userId As Long, ByVal favoriteId As Long) As Boolean
        ' No item-type filter here, so any item of the user's directories with this id counts,
        ' whether it is content, a link or a friend.
        Return ScalarLong("SELECT COUNT(*) FROM taxonomy_item_tbl i INNER JOIN taxonomy_tbl t ON t.taxonomy_id = i.taxonomy_id WHERE t.user_id = @user_id AND i.taxonomy_item_id = @favorite_id", "@user_id", userId, "@favorite_id", favoriteId) > 0
    End Function

    Public Function GetFavoriteId(ByVal favoriteName As String, ByVal favoriteUri As String, ByVal userId As Long) As Long
        ' All three values must match exactly, so renaming a link or changing its URI means it is
        ' no longer found by the old pair.
        Return ScalarLong("SELECT TOP 1 favorite_id FROM favorites_tbl WHERE favorite_name = @name AND favorite_uri = @uri AND user_id = @user_id", "@name", favoriteName, "@uri", favoriteUri, "@user_id", userId)
    End Function

    Public Function GetFavoritesCount(ByVal userId As Long) As Integer
        ' Counts every favorites_tbl row of the user, filed in a directory or not; content
        ' favorites, kept only in taxonomy_item_tbl, are not included.
        Return CInt(ScalarLong("SELECT COUNT(*) FROM favorites_tbl WHERE user_id = @user_id", "@user_id", userId))
    End Function

    ''' <summary>Stores the link under a new id and files it in the directory.</summary>
    Public Function AddFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal directoryLanguage As Integer, ByVal uriName As String, ByVal uri As String, ByVal uriDescription As String) As Long
        ' This one id keys both the favorites_tbl row and its directory item, and is what the
        ' caller receives, so both inserts must use it.
        Dim id As Long = GetTableMaxID("favorites_tbl", 1)
        ' date_created comes from the database server's UTC clock, not from the application.
        ExecLibrarySql("INSERT INTO favorites_tbl (favorite_id, user_id, favorite_name, favorite_uri, favorite_desc, date_created) VALUES (@id, @user_id, @name, @uri, @desc, GETUTCDATE())", "@id", id, "@user_id", userId, "@name", uriName, "@uri", uri, "@desc", uriDescription)
        ' The link is filed with the UriFavorite type, which is what DeleteFavoriteLink,
        ' MoveFavoriteLink and GetAllFavoriteLink filter on; directoryLanguage fills both language
        ' columns.
        ExecLibrarySql("INSERT INTO taxonomy_item_tbl (taxonomy_id, taxonomy_item_id, taxonomy_item_type, taxonomy_item_language, taxonomy_language_id) VALUES (@taxonomy_id, @id, @type, @language, @language)", "@taxonomy_id", directoryId, "@id", id, "@type", CInt(EkEnumeration.TaxonomyItemType.UriFavorite), "@language", directoryLanguage)
        Return id
    End Function

    Public Sub UpdateFavoriteLink(ByVal favoriteId As Long, ByVal userId As Long, ByVal uriName As String, ByVal uri As String, ByVal uriDescription As String)
        ' user_id in the WHERE clause means a favoriteId owned by another user updates nothing.
        ExecLibrarySql("UPDATE favorites_tbl SET favorite_name = @name, favorite_uri = @uri, favorite_desc = @desc WHERE favorite_id = @id AND user_id = @user_id", "@id", favoriteId, "@user_id", userId, "@name", uriName, "@uri", uri, "@desc", uriDescription)
    End Sub

    Public Sub DeleteFavoriteLink(ByVal favoriteId As Long)
        ' One batch removes the link from every directory that holds it and then the link row
        ' itself; no owner check is made.
        ExecLibrarySql("DELETE FROM taxonomy_item_tbl WHERE taxonomy_item_id = @id AND taxonomy_item_type = @type; DELETE FROM favorites_tbl WHERE favorite_id = @id", "@id", favoriteId, "@type", CInt(EkEnumeration.TaxonomyItemType.UriFavorite))
    End Sub

    Public Sub MoveFavoriteLink(ByVal favoriteId As Long, ByVal sourceDir As Long, ByVal destinationDir As Long)
        ' Only the item filed under sourceDir is repointed; if the link is not in sourceDir
        ' nothing changes, and copies in other directories are left alone.
        ExecLibrarySql("UPDATE taxonomy_item_tbl SET taxonomy_id = @destination WHERE taxonomy_id = @source AND taxonomy_item_id = @id AND taxonomy_item_type = @type", "@destination", destinationDir, "@source", sourceDir, "@id", favoriteId, "@type", CInt(EkEnumeration.TaxonomyItemType.UriFavorite))
    End Sub

    Private Shared Function ReadFavorite(ByVal r As IDataRecord) As UriFavorite
        ' The column names read here must appear in the SELECT lists of GetFavoriteLink and
        ' GetAllFavoriteLink.
        Return New UriFavorite With {.FavoriteId = Num(r, "favorite_id"), .UserId = Num(r, "user_id"), .FavoriteName = Text(r, "favorite_name"), .FavoriteUri = Text(r, "favorite_uri"), .FavoriteDesc = Text(r, "favorite_desc")}
    End Function

    Public Function GetFavoriteLink(ByVal favoriteId As Long) As UriFavorite
        ' FirstOrDefault yields Nothing when no row has this id.
        Return ReadList(AddressOf ReadFavorite, "SELECT favorite_id, user_id, favorite_name, favorite_uri, favorite_desc FROM favorites_tbl WHERE favorite_id = @id", "@id", favoriteId).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The user's links (of one directory when directoryId is above 0), newest first; linkCount
    ''' gets how many there are, request.RecordsAffected too, and the page the request names is given.
    ''' </summary>
    Public Function GetAllFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByRef linkCount As Integer, ByRef request As SortRequest) As List(Of UriFavorite)
        ' A directoryId of 0 or less short-circuits the EXISTS test, so every link of the user is
        ' returned; all matching rows are read before any paging is applied.
        Dim links As List(Of UriFavorite) = ReadList(AddressOf ReadFavorite, "SELECT f.favorite_id, f.user_id, f.favorite_name, f.favorite_uri, f.favorite_desc FROM favorites_tbl f WHERE f.user_id = @user_id AND (@directory_id <= 0 OR EXISTS (SELECT 1 FROM taxonomy_item_tbl i WHERE i.taxonomy_id = @directory_id AND i.taxonomy_item_id = f.favorite_id AND i.taxonomy_item_type = @type)) ORDER BY f.favorite_id DESC", "@user_id", userId, "@directory_id", directoryId, "@type", CInt(EkEnumeration.TaxonomyItemType.UriFavorite))
        ' Both counts are taken before paging, so they report the total number of links, not the
        ' size of the page returned.
        linkCount = links.Count
        If request IsNot Nothing Then
            request.RecordsAffected = links.Count
            ' Pages are 1-based: PageSize 10 and CurrentPage 3 skip 20 and return items 21 to 30;
            ' CurrentPage 0 or 1 skips nothing, and a PageSize of 0 or less returns the whole
            ' list.
            If request.PageSize > 0 Then links = links.Skip(Math.Max(0, request.CurrentPage - 1) * request.PageSize).Take(request.PageSize).ToList()
        End If
        Return links
    End Function

    Public Function GetAllFavoriteLink(ByVal userId As Long, ByRef request As SortRequest) As List(Of UriFavorite)
        ' Directory 0 selects all of the user's links; the literal passed for the ByRef count
        ' discards it, leaving request.RecordsAffected as the only total.
        Return GetAllFavoriteLink(userId, 0, 0, request)
    End Function

    Public Function GetAllFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByRef request As SortRequest) As List(Of UriFavorite)
        ' As above, the link count is discarded and only request.RecordsAffected carries the
        ' total.
        Return GetAllFavoriteLink(userId, directoryId, 0, request)
    End Function
#End Region

#Region "Workspace sharing"
    Public Sub SetWorkSpaceShare(ByVal id As Long, ByVal type As EkEnumeration.WorkSpace, ByVal param As List(Of String))
        ' The share list is replaced, not merged: all rows for the object are deleted first, so a
        ' Nothing or empty list clears it, and duplicate values in param become duplicate rows.
        ExecLibrarySql("DELETE FROM workspace_share_tbl WHERE object_id = @id AND object_type = @type", "@id", id, "@type", CInt(type))
        For Each value As String In If(param, New List(Of String))
            ExecLibrarySql("INSERT INTO workspace_share_tbl (object_id, object_type, share_value) VALUES (@id, @type, @value)", "@id", id, "@type", CInt(type), "@value", value)
        Next
    End Sub

    Public Function GetWorkSpaceShare(ByVal id As Long, ByVal type As EkEnumeration.WorkSpace) As List(Of String)
        ' No ORDER BY, so values come back in whatever order the database yields.
        Return ReadList(Function(r) Text(r, "share_value"), "SELECT share_value FROM workspace_share_tbl WHERE object_id = @id AND object_type = @type", "@id", id, "@type", CInt(type))
    End Function
#End Region

#Region "Watching and notification"
    ''' <summary>The email addresses of the users watching the object, less the author.</summary>
    Public Function GetWatcherEmails(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal authorId As Long) As List(Of String)
        ' DISTINCT collapses watchers sharing an address into one entry; the author is excluded
        ' even when watching, and owners are matched through the row's user_id only.
        Return ReadList(Function(r) Text(r, "email_address1"), "SELECT DISTINCT u.email_address1 FROM watch_tbl w INNER JOIN users u ON u.user_id = w.user_id WHERE w.target_id = @target_id AND w.target_type = @target_type AND w.user_id <> @author_id", "@target_id", targetId, "@target_type", CInt(targetType), "@author_id", authorId)
    End Function

    ''' <summary>
    ''' The watch_tbl row of the target for the group (groupId above 0) or else for the user; DoesExist
    ''' stays False when there is none.
    ''' </summary>
    Public Function GetWatch(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal userId As Long, ByVal groupId As Long) As ObjectWatch
        ' The result starts from the caller's keys with DoesExist left at False; only a matching
        ' row changes it.
        Dim watch As New ObjectWatch With {.TargetID = targetId, .TargetType = targetType, .UserID = userId, .GroupID = groupId}
        ' TOP 1 makes the loop run at most once; both owner parameters are always passed, and
        ' WatchOwner decides which one the query uses.
        For Each row As Long() In ReadList(Function(r) New Long() {Num(r, "watch_id"), Num(r, "watch_type")}, "SELECT TOP 1 watch_id, watch_type FROM watch_tbl WHERE target_id = @target_id AND target_type = @target_type AND " & WatchOwner(groupId), "@target_id", targetId, "@target_type", CInt(targetType), "@user_id", userId, "@group_id", groupId)
            watch.SetID(row(0))
            ' The stored integer is cast to ActivityActionType.
            watch.WatchType = CType(row(1), EkEnumeration.ActivityActionType)
            watch.DoesExist = True
        Next
        Return watch
    End Function

    ''' <summary>
    ''' Replaces the group's (groupId above 0) or else the user's watch of the target; the types Never,
    ''' Deleted, IGOff, Unsubscribe and None only remove it.
    ''' </summary>
    Public Sub AddWatch(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal userId As Long, ByVal groupId As Long, ByVal watchType As EkEnumeration.NotificationType)
        ' One parameter array serves both statements; Math.Max stores a negative groupId as 0,
        ' e.g. groupId -5 becomes group_id 0 and WatchOwner picks the user clause.
        Dim parameters() As Object = {"@target_id", targetId, "@target_type", CInt(targetType), "@user_id", userId, "@group_id", Math.Max(groupId, 0), "@watch_type", CInt(watchType)}
        ' Deleting first keeps at most one row per target and owner however often this runs.
        ExecLibrarySql("DELETE FROM watch_tbl WHERE target_id = @target_id AND target_type = @target_type AND " & WatchOwner(groupId), parameters)
        Select Case watchType
            ' The empty Case makes these types stop after the delete, so passing one of them only
            ' removes the existing watch.
            Case EkEnumeration.NotificationType.Never, EkEnumeration.NotificationType.Deleted, EkEnumeration.NotificationType.IGOff, EkEnumeration.NotificationType.Unsubscribe, EkEnumeration.NotificationType.None
            Case Else
                ExecLibrarySql("INSERT INTO watch_tbl (target_id, target_type, user_id, group_id, watch_type) VALUES (@target_id, @target_type, @user_id, @group_id, @watch_type)", parameters)
        End Select
    End Sub

    Private Shared Function WatchOwner(ByVal groupId As Long) As String
        ' groupId 0 with user 7 gives "user_id = @user_id AND group_id < 1", so group watches the
        ' user created are excluded; groupId 12 gives "group_id = @group_id", matching any user.
        Return If(groupId > 0, "group_id = @group_id", "user_id = @user_id AND group_id < 1")
    End Function

    ''' <summary>Queues the content for the subscription notifier (an unprocessed sync_notification_data row).</summary>
    Public Sub QueueSubscriptionNotification(ByVal contentId As Long, ByVal languageId As Integer)
        ' The guard keeps at most one pending row per content and language; a row whose processed
        ' is not 0 does not block a new one.
        ExecLibrarySql("IF NOT EXISTS (SELECT 1 FROM sync_notification_data WHERE object_id = @content_id AND language_id = @language_id AND processed = 0) INSERT INTO sync_notification_data (object_id, language_id, processed) VALUES (@content_id, @language_id, 0)", "@content_id", contentId, "@language_id", languageId)
    End Sub
#End Region

#Region "Distribution"
    Public Sub AddDistributionRelationship(ByVal sourceContentId As Long, ByVal destinationContentId As Long, ByVal languageId As Int32)
        ' Content-to-content link; the SharePoint columns are left out of the insert.
        ExecLibrarySql("INSERT INTO content_distribution_tbl (source_content_id, destination_content_id, content_language) VALUES (@source, @destination, @language)", "@source", sourceContentId, "@destination", destinationContentId, "@language", languageId)
    End Sub

    Public Sub AddDistributionRelationship(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long, ByVal destinationContentId As Long, ByVal languageId As Int32)
        ' SharePoint-sourced link; source_content_id is left out, which is why
        ' GetSourceSharepointId filters on sharepoint_list_id IS NOT NULL.
        ExecLibrarySql("INSERT INTO content_distribution_tbl (sharepoint_list_id, sharepoint_item_id, destination_content_id, content_language) VALUES (@list, @item, @destination, @language)", "@list", sharepointListId, "@item", sharepointItemId, "@destination", destinationContentId, "@language", languageId)
    End Sub

    Public Overloads Sub DeleteDistributionRelationship(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long, ByVal languageId As Int32)
        ' Only the row for this language is removed; content-to-content links cannot be deleted
        ' through this overload.
        ExecLibrarySql("DELETE FROM content_distribution_tbl WHERE sharepoint_list_id = @list AND sharepoint_item_id = @item AND content_language = @language", "@list", sharepointListId, "@item", sharepointItemId, "@language", languageId)
    End Sub

    Public Function GetDestinationContentId(ByVal sourceContentId As Long) As Long
        ' TOP 1 without ORDER BY: when one source has several destinations, the query does not fix
        ' which one is returned.
        Return ScalarLong("SELECT TOP 1 destination_content_id FROM content_distribution_tbl WHERE source_content_id = @source", "@source", sourceContentId)
    End Function

    Public Function GetDestinationContentId(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long) As Long
        Return ScalarLong("SELECT TOP 1 destination_content_id FROM content_distribution_tbl WHERE sharepoint_list_id = @list AND sharepoint_item_id = @item", "@list", sharepointListId, "@item", sharepointItemId)
    End Function

    Public Function GetSourceContentId(ByVal destinationContentId As Long) As Long
        ' Likewise, one destination with several source rows yields an unspecified one of them.
        Return ScalarLong("SELECT TOP 1 source_content_id FROM content_distribution_tbl WHERE destination_content_id = @destination", "@destination", destinationContentId)
    End Function

    Public Function GetSourceSharepointId(ByVal destinationContentId As Long) As Guid
        Dim value As Object = ExecLibraryScalar("SELECT TOP 1 sharepoint_list_id FROM content_distribution_tbl WHERE destination_content_id = @destination AND sharepoint_list_id IS NOT NULL", "@destination", destinationContentId)
        ' A missing row or a NULL column both yield Guid.Empty, so callers test against Guid.Empty
        ' rather than Nothing.
        Return If(value Is Nothing OrElse IsDBNull(value), Guid.Empty, CType(value, Guid))
    End Function

    Public Function GetFolderIdForContentId(ByVal contentId As Long) As Long
        ' Reads the folder straight from the content table, with no language filter, taking the
        ' first matching row.
        Return ScalarLong("SELECT TOP 1 folder_id FROM content WHERE content_id = @content_id", "@content_id", contentId)
    End Function
#End Region

#Region "Blogs"
    ''' <summary>The blog (folder) a user owns, 0 when none.</summary>
    Public Function GetUserBlog(ByVal userId As Long) As Long
        ' Ownership is the user_id of the blog's folder; a user owning several blog folders gets
        ' an unspecified one.
        Return ScalarLong("SELECT TOP 1 b.blog_id FROM blogs_tbl b INNER JOIN content_folder_tbl f ON f.folder_id = b.folder_id WHERE f.user_id = @user_id", "@user_id", userId)
    End Function

    ''' <summary>The user who owns a blog, 0 when none.</summary>
    Public Function GetUserForBlog(ByVal blogId As Long) As Long
        ' The reverse lookup through the same join, returning the folder owner's id.
        Return ScalarLong("SELECT TOP 1 f.user_id FROM blogs_tbl b INNER JOIN content_folder_tbl f ON f.folder_id = b.folder_id WHERE b.blog_id = @blog_id", "@blog_id", blogId)
    End Function
#End Region

End Class
