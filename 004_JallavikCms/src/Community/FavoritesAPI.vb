' Exposes a user's favorites on top of EkContentRef: content favorites are directory items tagged
' with the Favorites community type, and favorite links are stored URIs with a name and
' description. The "My" methods resolve the current user (RequestInformationRef.CallerId or
' UserId) and delegate to the matching ForUser overload. Paged reads fill a request object, hand
' it to EkContentRef, then read TotalPages and counts back from that same object, so those reads
' must follow the call. Most methods pass failures to EkException.ThrowException; if that returns,
' they hand back a default: an empty array or list, Nothing, or 0.
Imports System.Web

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Settings.Community
Imports Jallavik.Cms.Settings.User
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.BusinessObjects


Namespace Community
    Public Class FavoritesAPI
        Inherits CommonApi


        Public Sub AddContentFavorite(ByVal contentID As Long)
            AddContentFavoriteForUser(contentID, RequestInformationRef.CallerId)
        End Sub

        ''' <summary>
        ''' Adds the content to the user's favorites without naming a directory.
        ''' </summary>
        Public Sub AddContentFavoriteForUser(ByVal contentID As Long, ByVal userID As Long)
            EkContentRef.AddDirectoryItem(contentID, userID, EkEnumeration.CommunityType.Favorites)
        End Sub

        ''' <summary>
        ''' Unlike the two-argument overload, this passes the directory id first so the favorite
        ''' lands in that directory; MoveContentFavoriteForUser depends on this overload.
        ''' </summary>
        Public Sub AddContentFavoriteForUser(ByVal contentID As Long, ByVal userID As Long, ByVal directoryId As Long)
            EkContentRef.AddDirectoryItem(directoryId, contentID, userID, EkEnumeration.CommunityType.Favorites)
        End Sub

        Public Sub DeleteContentFavoriteForUser(ByVal contentid As Long, ByVal userid As Long)
            EkContentRef.DeleteFavoritesForUser(contentid, userid)
        End Sub

        ''' <summary>
        ''' Resolves the user through UserId, whereas the other "My" methods use
        ''' RequestInformationRef.CallerId.
        ''' </summary>
        Public Sub DeleteMyContentFavorite(ByVal contentid As Long)
            DeleteContentFavoriteForUser(contentid, UserId)
        End Sub

        ''' <summary>
        ''' EkContentRef.IsFavoriteForUser takes the user id first and the content id second, the
        ''' reverse of this method's parameters.
        ''' </summary>
        Public Function IsContentFavoriteForUser(ByVal contentID As Long, ByVal ForUserID As Long) As Boolean
            Return EkContentRef.IsFavoriteForUser(ForUserID, contentID)
        End Function

        Public Function IsMyContentFavorite(ByVal ContentID As Long) As Boolean
            Return IsContentFavoriteForUser(ContentID, RequestInformationRef.CallerId)
        End Function

        ''' <summary>
        ''' Unpaged and leaves DirectoryId at the request's default, so it returns whatever the data
        ''' layer yields for the user across that default.
        ''' </summary>
        Public Function GetContentFavoritesForUser(ByVal ForUserID As Long) As DirectoryContentData()
            Dim request As DirectoryRequest = New DirectoryRequest
            request.UserId = ForUserID
            request.BookMark = EkEnumeration.CommunityType.Favorites
            Return EkContentRef.GetAllDirectoryContent(request)
        End Function

        ''' <summary>
        ''' Same as the unpaged overload but narrowed to one favorites directory.
        ''' </summary>
        Public Function GetContentFavoritesForUser(ByVal ForUserID As Long, ByVal id As Long) As DirectoryContentData()
            Dim request As DirectoryRequest = New DirectoryRequest
            request.UserId = ForUserID
            request.DirectoryId = id
            request.BookMark = EkEnumeration.CommunityType.Favorites
            Return EkContentRef.GetAllDirectoryContent(request)
        End Function

        ''' <summary>
        ''' Passes 0 as the directory id, so paging applies to the same default directory scope as
        ''' the unpaged call.
        ''' </summary>
        Public Function GetContentFavoritesForUser(ByVal ForUserID As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer) As DirectoryContentData()
            Return GetContentFavoritesForUser(ForUserID, 0, PageIndex, PageSize, TotalPages, TotalUsers)
        End Function

        ''' <summary>
        ''' Declaring the array with upper bound -1 gives zero elements, so if ThrowException
        ''' returns after a failure the caller gets an empty array rather than Nothing.
        ''' </summary>
        Public Function GetContentFavoritesForUser(ByVal ForUserID As Long, ByVal DirectoryID As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer) As DirectoryContentData()
            Dim retData(-1) As DirectoryContentData
            Dim request As DirectoryRequest = New DirectoryRequest
            Try
                request.UserId = ForUserID
                request.DirectoryId = DirectoryID
                request.BookMark = EkEnumeration.CommunityType.Favorites

                ' The language filter is set only for a positive ContentLanguage; otherwise the
                ' request keeps its default and no language is imposed.
                If (ContentLanguage > 0) Then
                    request.DirectoryLanguage = ContentLanguage
                End If

                request.CurrentPage = PageIndex
                ' A page size of 0 or less leaves the request's default page size in place, e.g.
                ' PageSize = 0 with PageIndex = 2 still asks for page 2 at the default size.
                If 0 < PageSize Then
                    request.PageSize = PageSize
                End If

                retData = EkContentRef.GetAllDirectoryContent(request)

                ' Totals are read from the request after the call, so they hold whatever
                ' GetAllDirectoryContent wrote into it; TotalUsers takes RecordsAffected despite
                ' its name.
                TotalPages = request.TotalPages
                TotalUsers = request.RecordsAffected
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return retData
        End Function

        Public Function GetMyContentFavorites() As DirectoryContentData()
            Return GetContentFavoritesForUser(UserId)
        End Function

        ''' <summary>
        ''' Only DirectoryId is taken from the request; any other fields on it are ignored.
        ''' </summary>
        Public Function GetMyContentFavorites(ByVal request As DirectoryBaseRequest) As DirectoryContentData()
            Return GetContentFavoritesForUser(UserId, request.DirectoryId)
        End Function

        Public Function GetMyContentFavorites(ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer) As DirectoryContentData()
            ' The literal 0 passed for the ByRef TotalUsers becomes a temporary, so the record
            ' count is computed and then discarded.
            Return GetContentFavoritesForUser(UserId, PageIndex, PageSize, TotalPages, 0)
        End Function

        ''' <summary>
        ''' Returns the directory as TaxonomyData with its items loaded (GetItems = True) for one
        ''' page, rather than a flat array of content.
        ''' </summary>
        Public Function GetFavoritesDirectoryForUser(ByVal ForUserID As Long, ByVal DirectoryID As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalFavorites As Integer) As TaxonomyData
            Dim retData As TaxonomyData = Nothing
            Dim request As DirectoryContentRequest = New DirectoryContentRequest
            Try
                request.DirectoryId = DirectoryID
                request.BookMark = EkEnumeration.CommunityType.Favorites
                request.UserId = ForUserID
                request.GetItems = True
                request.CurrentPage = PageIndex
                If (ContentLanguage > 0) Then
                    request.DirectoryLanguage = ContentLanguage
                End If
                If 0 < PageSize Then
                    request.PageSize = PageSize
                End If
                ' LoadTaxonomy fills TotalPages on the request, which is why it is read only after
                ' this call.
                retData = EkContentRef.LoadTaxonomy(request)

                TotalPages = request.TotalPages
                ' The favorites count comes from a separate call that takes only the user id, so
                ' it is not limited to DirectoryID; a user id of 0 or less skips that call and
                ' reports 0.
                If 0 < ForUserID Then
                    TotalFavorites = EkContentRef.GetFavoritesCount(ForUserID)
                Else
                    TotalFavorites = 0
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return retData
        End Function

        Public Sub MoveMyContentFavorite(ByVal ContentId As Long, ByVal DirectoryId As Long)
            MoveContentFavoriteForUser(ContentId, RequestInformationRef.CallerId, DirectoryId)
        End Sub

        ''' <summary>
        ''' Does nothing unless the content is already a favorite of the user; otherwise it removes
        ''' the favorite and adds it back inside directoryId, in that order.
        ''' </summary>
        Public Sub MoveContentFavoriteForUser(ByVal contentId As Long, ByVal userId As Long, ByVal directoryId As Long)
            If IsContentFavoriteForUser(contentId, userId) Then
                DeleteContentFavoriteForUser(contentId, userId)
                AddContentFavoriteForUser(contentId, userId, directoryId)
            End If
        End Sub

        ''' <summary>
        ''' The request is ByRef so the caller keeps the same object passed to EkContentRef,
        ''' including any paging totals it writes; on failure Nothing is returned if ThrowException
        ''' returns.
        ''' </summary>
        Public Function GetAllDirectoryContent(ByRef request As DirectoryRequest) As DirectoryContentData()
            Dim retData As DirectoryContentData()
            Try
                retData = EkContentRef.GetAllDirectoryContent(request)
            Catch ex As Exception
                EkException.ThrowException(ex)
                retData = Nothing
            End Try
            Return (retData)
        End Function

        ''' <summary>
        ''' Wraps the directory id in a base request for the data layer and returns Nothing if
        ''' ThrowException returns after a failure.
        ''' </summary>
        Public Function GetAllUnAssignedDirectoryContent(ByVal DirectoryId As Long) As DirectoryContentData()
            Dim retData As DirectoryContentData()
            Try
                Dim request As DirectoryBaseRequest = New DirectoryBaseRequest
                request.DirectoryId = DirectoryId
                retData = EkContentRef.GetAllUnAssignedDirectoryContent(request)
            Catch ex As Exception
                EkException.ThrowException(ex)
                retData = Nothing
            End Try
            Return (retData)
        End Function

#Region "Favorite Links"
        ''' <summary>
        ''' Returns the new link's id from EkContentRef, or 0 if a failure is passed to
        ''' ThrowException and it returns.
        ''' </summary>
        Public Function AddFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal directoryLanguage As Integer, ByVal uriName As String, ByVal Uri As String, ByVal uriDescription As String) As Long
            Dim favoriteId As Long = 0
            Try
                favoriteId = EkContentRef.AddFavoriteLink(userId, directoryId, directoryLanguage, uriName, Uri, uriDescription)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return favoriteId
        End Function

        ''' <summary>
        ''' userId is passed along with favoriteId to the data layer's update call.
        ''' </summary>
        Public Sub UpdateFavoriteLink(ByVal favoriteId As Long, ByVal userId As Long, ByVal uriName As String, ByVal Uri As String, ByVal uriDescription As String)
            Try
                EkContentRef.UpdateFavoriteLink(favoriteId, userId, uriName, Uri, uriDescription)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Removes the link by its id alone; no user id is passed.
        ''' </summary>
        Public Sub DeleteFavoriteLink(ByVal favoriteId As Long)
            Try
                EkContentRef.DeleteFavoriteLink(favoriteId)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when the lookup fails and ThrowException returns.
        ''' </summary>
        Public Function GetFavoriteLink(ByVal favoriteId As Long) As UriFavorite
            Dim link As UriFavorite
            Try
                link = EkContentRef.GetFavoriteLink(favoriteId)
            Catch ex As Exception
                EkException.ThrowException(ex)
                link = Nothing
            End Try
            Return link
        End Function

        ''' <summary>
        ''' Uses a SortRequest with no page or size set, so paging and sorting follow its defaults;
        ''' a failure yields an empty list, never Nothing.
        ''' </summary>
        Public Function GetAllFavoriteLink(ByVal userId As Long) As List(Of UriFavorite)
            Dim list As List(Of UriFavorite)
            Try
                Dim sortRequest As New SortRequest
                list = EkContentRef.GetAllFavoriteLink(userId, sortRequest)
            Catch ex As Exception
                EkException.ThrowException(ex)
                list = New List(Of UriFavorite)
            End Try
            Return list
        End Function

        ''' <summary>
        ''' linkCount is ByRef and handed straight to EkContentRef, which is where its value comes
        ''' from; TotalPages is read from sortRequest after the call.
        ''' </summary>
        Public Function GetAllFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef linkCount As Integer) As List(Of UriFavorite)
            Dim list As List(Of UriFavorite)
            Try
                Dim sortRequest As New SortRequest
                Dim uriFavoriteList As List(Of UriFavorite) = New List(Of UriFavorite)
                sortRequest.CurrentPage = PageIndex
                ' As with the directory methods, a non-positive PageSize keeps the SortRequest
                ' default.
                If 0 < PageSize Then
                    sortRequest.PageSize = PageSize
                End If
                list = EkContentRef.GetAllFavoriteLink(userId, directoryId, linkCount, sortRequest)
                TotalPages = sortRequest.TotalPages
            Catch ex As Exception
                EkException.ThrowException(ex)
                list = New List(Of UriFavorite)
            End Try
            Return list
        End Function

        ''' <summary>
        ''' Same paging as the overload above, but the data layer is not asked for a link count.
        ''' </summary>
        Public Function GetAllFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer) As List(Of UriFavorite)
            Dim list As List(Of UriFavorite)
            Try
                Dim sortRequest As New SortRequest
                Dim uriFavoriteList As List(Of UriFavorite) = New List(Of UriFavorite)
                sortRequest.CurrentPage = PageIndex
                If 0 < PageSize Then
                    sortRequest.PageSize = PageSize
                End If
                list = EkContentRef.GetAllFavoriteLink(userId, directoryId, sortRequest)
                TotalPages = sortRequest.TotalPages
            Catch ex As Exception
                EkException.ThrowException(ex)
                list = New List(Of UriFavorite)
            End Try
            Return list
        End Function

        ''' <summary>
        ''' Has no Try block, so exceptions from the data layer reach the caller directly instead of
        ''' going through ThrowException.
        ''' </summary>
        Public Sub MoveFavoriteLink(ByVal favoriteId As Long, ByVal sourceDir As Long, ByVal destinationDir As Long)
            EkContentRef.MoveFavoriteLink(favoriteId, sourceDir, destinationDir)
        End Sub

        ''' <summary>
        ''' Looks up a link's id from its name, URI and owner; like MoveFavoriteLink, failures
        ''' propagate unwrapped.
        ''' </summary>
        Public Function GetFavoriteId(ByVal favoriteName As String, ByVal favoriteUri As String, ByVal userId As Long) As Long
            Return EkContentRef.GetFavoriteId(favoriteName, favoriteUri, userId)
        End Function

#End Region

    End Class


End Namespace
