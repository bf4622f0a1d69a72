' Wraps a user's favorites as pass-throughs to an inner API from the base class Common. It covers
' content favorites and their directory placement, plus saved link favorites returned as
' UriFavorite. Each method assigns FavoritesAPIInstance to the inherited favoritesAPI field,
' forwards its arguments, and calls restoreActualUserID with CmsApi.InstanceType.Favorites from
' Finally, so that call runs on both return and exception. Only UpdateFavoriteLink catches
' exceptions, routing them through EkException.ThrowException; all other methods let them
' propagate directly.
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common

Namespace API.Community

    ''' <summary>
    ''' Declares no fields; favoritesAPI, FavoritesAPIInstance and restoreActualUserID are inherited
    ''' from Common.
    ''' </summary>
    Public Class Favorites
        Inherits Common

        ''' <summary>
        ''' The two-argument overload omits a directory; the three-argument overload passes
        ''' directoryId as the callee's third argument.
        ''' </summary>
        Public Sub AddContentFavorite(ByVal contentId As Long, ByVal userId As Long)
            Try
                favoritesAPI = FavoritesAPIInstance
                favoritesAPI.AddContentFavoriteForUser(contentId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Sub

        Public Sub AddContentFavorite(ByVal contentId As Long, ByVal userId As Long, ByVal directoryId As Long)
            Try
                favoritesAPI = FavoritesAPIInstance
                favoritesAPI.AddContentFavoriteForUser(contentId, userId, directoryId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Sub

        ''' <summary>
        ''' Removes by the content/user pair only; no directory is given, unlike the three-argument
        ''' add.
        ''' </summary>
        Public Sub DeleteContentFavorite(ByVal contentId As Long, ByVal userId As Long)
            Try
                favoritesAPI = FavoritesAPIInstance
                favoritesAPI.DeleteContentFavoriteForUser(contentId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the callee's Boolean unchanged.
        ''' </summary>
        Public Function IsContentFavorite(ByVal contentId As Long, ByVal userId As Long) As Boolean
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.IsContentFavoriteForUser(contentId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function

        ''' <summary>
        ''' Four GetContentFavorites overloads combine an optional directoryId with an optional
        ''' PagingInfo, and each forwards to the matching GetContentFavoritesForUser form.
        ''' </summary>
        Public Function GetContentFavorites(ByVal userID As Long) As DirectoryContentData()
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetContentFavoritesForUser(userID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function

        Public Function GetContentFavorites(ByVal userId As Long, ByVal directoryId As Long) As DirectoryContentData()
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetContentFavoritesForUser(userId, directoryId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function

        Public Function GetContentFavorites(ByVal userId As Long, ByVal pagingInfo As PagingInfo) As DirectoryContentData()
            Try
                favoritesAPI = FavoritesAPIInstance
                ' PagingInfo is unpacked positionally as CurrentPage, RecordsPerPage, TotalPages,
                ' TotalRecords. A Nothing pagingInfo throws while these are read, and the Finally
                ' step still runs.
                Return favoritesAPI.GetContentFavoritesForUser(userId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function

        Public Function GetContentFavorites(ByVal userId As Long, ByVal directoryId As Long, ByVal pagingInfo As PagingInfo) As DirectoryContentData()
            Try
                favoritesAPI = FavoritesAPIInstance
                ' directoryId is inserted before the paging values. For example, user 7, directory
                ' 3 and pagingInfo (1, 20, …) forward (7, 3, 1, 20, TotalPages, TotalRecords).
                Return favoritesAPI.GetContentFavoritesForUser(userId, directoryId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function

        ''' <summary>
        ''' Returns a TaxonomyData for the directory rather than an array of content, using the same
        ''' positional paging arguments.
        ''' </summary>
        Public Function GetFavoritesDirectory(ByVal userId As Long, ByVal directoryId As Long, ByVal pagingInfo As PagingInfo) As TaxonomyData
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetFavoritesDirectoryForUser(userId, directoryId, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalPages, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function

        ''' <summary>
        ''' Takes the target directoryId only; no source directory is passed, unlike
        ''' MoveFavoriteLink.
        ''' </summary>
        Public Sub MoveContentFavorite(ByVal contentId As Long, ByVal userId As Long, ByVal directoryId As Long)
            Try
                favoritesAPI = FavoritesAPIInstance
                favoritesAPI.MoveContentFavoriteForUser(contentId, userId, directoryId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Sub
        ''' <summary>
        ''' Looks up an id from the name, URI and user together and returns the callee's Long as is.
        ''' </summary>
        Public Function GetFavoriteId(ByVal favoriteName As String, ByVal favoriteUri As String, ByVal userId As Long) As Long
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetFavoriteId(favoriteName, favoriteUri, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function
        ''' <summary>
        ''' Arguments keep this order: user, directory, directory language, name, URI, description.
        ''' The three strings are positional, so swapping them compiles without error.
        ''' </summary>
        Public Function AddFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal directoryLanguage As Integer, ByVal uriName As String, ByVal Uri As String, ByVal uriDescription As String) As Long
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.AddFavoriteLink(userId, directoryId, directoryLanguage, uriName, Uri, uriDescription)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function
        ''' <summary>
        ''' Update takes no directory, so it cannot move the link; MoveFavoriteLink does that.
        ''' </summary>
        Public Sub UpdateFavoriteLink(ByVal favoriteId As Long, ByVal userId As Long, ByVal uriName As String, ByVal Uri As String, ByVal uriDescription As String)
            Try
                favoritesAPI = FavoritesAPIInstance
                favoritesAPI.UpdateFavoriteLink(favoriteId, userId, uriName, Uri, uriDescription)
            Catch ex As Exception
                EkException.ThrowException(ex)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Sub
        ''' <summary>
        ''' Deletes by favoriteId alone, with no user id passed here.
        ''' </summary>
        Public Sub DeleteFavoriteLink(ByVal favoriteId As Long)
            Try
                favoritesAPI = FavoritesAPIInstance
                favoritesAPI.DeleteFavoriteLink(favoriteId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Sub
        Public Function GetFavoriteLink(ByVal favoriteId As Long) As UriFavorite
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetFavoriteLink(favoriteId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function
        ''' <summary>
        ''' Unpaged form: returns the callee's List(Of UriFavorite) for the user unchanged.
        ''' </summary>
        Public Function GetAllFavoriteLink(ByVal userId As Long) As List(Of UriFavorite)
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetAllFavoriteLink(userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function
        ''' <summary>
        ''' TotalPages is ByRef and forwarded, so a value the callee sets reaches the caller's
        ''' variable.
        ''' </summary>
        Public Function GetAllFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer) As List(Of UriFavorite)
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetAllFavoriteLink(userId, directoryId, PageIndex, PageSize, TotalPages)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function
        ''' <summary>
        ''' Same as the overload above, plus a ByRef linkCount that the callee can fill in for the
        ''' caller.
        ''' </summary>
        Public Function GetAllFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef linkCount As Integer) As List(Of UriFavorite)
            Try
                favoritesAPI = FavoritesAPIInstance
                Return favoritesAPI.GetAllFavoriteLink(userId, directoryId, PageIndex, PageSize, TotalPages, linkCount)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Function
        ''' <summary>
        ''' Both sourceDir and destinationDir are passed, in that order.
        ''' </summary>
        Public Sub MoveFavoriteLink(ByVal favoriteId As Long, ByVal sourceDir As Long, ByVal destinationDir As Long)
            Try
                favoritesAPI = FavoritesAPIInstance
                favoritesAPI.MoveFavoriteLink(favoriteId, sourceDir, destinationDir)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Favorites)
            End Try
        End Sub
    End Class

End Namespace
