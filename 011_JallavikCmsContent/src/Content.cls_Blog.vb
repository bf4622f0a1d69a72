' Builds blog objects for display from a blog folder's data. pGetBlog reads the folder's settings,
' the blog's own settings, the blog roll and a page of post teasers. It then adds extra recent
' posts and a specifically requested post, sorts the list, and fills in each post's categories,
' tags, comments and trackbacks. pGetBlogInfoForPost builds the same folder and blog header but
' attaches only one post's data; GetBlogDataForPost finds the folder holding a post and passes
' both IDs to it. The remaining members are thin wrappers over DataIO.EkContentRW. pGetBlog
' changes m_RequestInfo.ContentLanguage while it loads teasers and restores it in a Finally block.
Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Returns Nothing instead of throwing on any failure, including a folder that is missing or is
    ''' not a blog. PostsVisible picks the page size when no postId is given: a positive value is
    ''' used as is, -3 means 250, and anything else falls back to the blog's stored PostsVisible
    ''' setting. A positive postId makes recentPosts the size instead and guarantees that post
    ''' appears in the result even when it falls outside the loaded page.
    ''' </summary>
    Public Function pGetBlog(ByVal id As Int64, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer, ByVal blogRange As Jallavik.Cms.Common.EkEnumeration.BlogStartDateRange, ByVal postId As Int64, ByVal recentPosts As Integer, ByVal includeAnalytics As Boolean, Optional ByVal sCategory As String = "") As BlogData
        Dim blogdata As BlogData = New BlogData
        Dim teasers() As ContentBase
        Dim xmlData() As XmlConfigData = Nothing
        Dim allMetaData As Collection = New Collection
        Dim grabPostRange As Boolean = False
        Dim allFolderData As New Collection
        Dim blogInfo As Collection = New Collection
        Dim categoryList() As String
        Dim blogRollData As BlogRoll
        Dim teasersRequest As Common.TeasersRequest
        Dim postData() As BlogPostData
        Dim blogPostArray As ArrayList
        Dim nFolderId As Int64 = 0
        Dim postArrayloc As Int64 = 0
        Try

            nFolderId = id
            allFolderData = GetFolderInfoWithPath(nFolderId)
            ' The folder must exist and have the Blog folder type; otherwise control jumps to the
            ' Else branch, whose exception is caught at the bottom and turned into a Nothing
            ' result.
            If (Not IsNothing(allFolderData)) AndAlso (allFolderData("FolderType") = Common.EkEnumeration.FolderType.Blog) Then

                If allFolderData.Count > 0 Then
                    blogdata = New BlogData
                    blogdata.Id = allFolderData("FolderId")
                    blogdata.Name = allFolderData("FolderName")
                    blogdata.Description = allFolderData("FolderDescription")
                    blogdata.Inherited = allFolderData("Inherited")
                    blogdata.InheritedFrom = allFolderData("InheritedFrom")
                    blogdata.ParentId = allFolderData("ParentID")
                    blogdata.FolderType = allFolderData("FolderType")
                    blogdata.PrivateContent = allFolderData("PrivateContent")
                    blogdata.XmlInherited = allFolderData("XmlInherited")
                    blogdata.XmlInheritedFrom = allFolderData("XmlInheritedFrom")
                    blogdata.ApprovalMethod = GetValue(allFolderData, "ApprovalMethod", Nothing)
                    blogdata.TemplateFileName = GetValue(allFolderData, "TemplateFileName", Nothing)
                    blogdata.TemplateId = GetValue(allFolderData, "TemplateId", Nothing)
                    blogdata.TemplateInherited = GetValue(allFolderData, "TemplateInherited", Nothing)
                    blogdata.StyleSheet = GetValue(allFolderData, "StyleSheet", Nothing)
                    blogdata.StyleSheetInherited = GetValue(allFolderData, "StyleSheetInherited", Nothing)
                    blogdata.PublishPdfEnabled = allFolderData("PublishPdfEnabled")
                    blogdata.PublishPdfActive = allFolderData("PublishPdfActive")
                    ' A folder that carries its own XML configuration entries has them converted
                    ' directly; otherwise the configurations assigned to the folder are read from
                    ' the data layer.
                    If allFolderData("XmlConfiguration").count > 0 Then
                        xmlData = GetXmlConfigData(allFolderData("XmlConfiguration"), 0)
                    Else
                        xmlData = New DataIO.EkContentRW(m_RequestInfo).GetXmlConfigsForFolder(nFolderId)
                    End If
                    blogdata.XmlConfiguration = xmlData
                    blogdata.TotalContent = allFolderData("TotalContent")
                    blogdata.FlagInherited = allFolderData("InheritFlag")
                    blogdata.FlagInheritedFrom = allFolderData("InheritFlagFrom")
                    blogdata.FolderFlags = allFolderData("FlagDefList")

                End If
                blogInfo = GetBlogData(nFolderId)
                ' Blog-specific settings are applied only when GetBlogData returns a non-empty
                ' collection. Visibility is derived from the folder's PrivateContent flag (private
                ' gives Intranet, otherwise Internet), and the tagline reuses the folder
                ' description.
                If Not blogInfo Is Nothing AndAlso blogInfo.Count > 0 Then
                    If blogdata.PrivateContent Then
                        blogdata.Visibility = Common.EkEnumeration.BlogVisibility.Intranet
                    Else
                        blogdata.Visibility = Common.EkEnumeration.BlogVisibility.Internet
                    End If
                    blogdata.Title = blogInfo("blogtitle")
                    blogdata.Tagline = blogdata.Description
                    blogdata.PostsVisible = blogInfo("postsvisible")
                    blogdata.EnableComments = blogInfo("enablecomments")
                    blogdata.ModerateComments = blogInfo("moderatecomments")
                    blogdata.RequiresAuthentication = blogInfo("requireauthentication")
                    blogdata.NotifyURL = blogInfo("notifyurl")

                    ' Categories are stored as one semicolon-delimited string, so "News;Tech"
                    ' becomes {"News", "Tech"}; a trailing semicolon would add an empty last
                    ' element.
                    categoryList = Split(blogInfo("categories"), ";")

                    blogdata.Categories = categoryList

                End If
                blogRollData = New BlogRoll


                ' The blog roll is read for this folder and replaces the freshly constructed
                ' BlogRoll assigned just above.
                blogRollData = Me.BlogRoll(nFolderId)
                blogdata.BlogRoll = blogRollData

                teasersRequest = New Common.TeasersRequest
                grabPostRange = False
                Dim postAdded As Boolean = False

                ' The request loads only content items directly in this folder, not in subfolders,
                ' newest first by creation date, with summary and HTML included.
                With teasersRequest
                    .ObjectType = Common.EkEnumeration.TeasersObjects.Content
                    .GetAnalyticsData = includeAnalytics
                    .Folder = blogdata.Id
                    .RetrieveSummary = True
                    .OrderBy = Common.EkEnumeration.TeasersOrderBy.DateCreated
                    .OrderByDirection = Common.EkEnumeration.OrderByDirection.DESC
                    .PreviewMode = m_RequestInfo.PreviewMode
                    .GetHtml = True
                    ' Worked example: postId 0 with PostsVisible 0 and a stored setting of 10
                    ' gives MaxNumber 10, while PostsVisible -3 gives 250 whatever the stored
                    ' setting is.
                    If postId > 0 Then
                        .MaxNumber = recentPosts
                    Else
                        If (PostsVisible > 0) Then
                            .MaxNumber = PostsVisible
                        ElseIf (PostsVisible = -3) Then
                            .MaxNumber = 250
                        Else
                            .MaxNumber = blogdata.PostsVisible
                        End If
                    End If
                    .ContentType = Common.EkEnumeration.CMSContentType.Content
                    .Recursive = False
                    ' For a single-post request the range starts at the current UTC time.
                    ' Otherwise the caller's start date is used, and any start date falling on a
                    ' day other than today's UTC date sets grabPostRange, so the newest posts are
                    ' appended after this first load.
                    If postId > 0 Then
                        .StartDate = DateTime.UtcNow
                        grabPostRange = False
                    Else
                        .StartDate = startdate

                        If Not String.IsNullOrEmpty(startdate) Then
                            If (Convert.ToDateTime(startdate).Date <> DateTime.UtcNow.Date) Then
                                grabPostRange = True
                            End If
                        End If
                    End If
                    .BlogRange = blogRange
                End With

                ' The request's content language is switched only for a non-zero languageID and is
                ' put back in Finally, so later calls on m_RequestInfo see the caller's language.
                ' Exceptions from LoadTeasers are swallowed here, leaving teasers as Nothing for
                ' the steps below to handle.
                Dim oldLang As Integer = m_RequestInfo.ContentLanguage
                Try
                    If (languageID <> 0) Then
                        m_RequestInfo.ContentLanguage = languageID
                        teasers = LoadTeasers(teasersRequest, sCategory)
                    Else
                        teasers = LoadTeasers(teasersRequest, sCategory)
                    End If
                    ' postAdded records whether the requested post already came back in the teaser
                    ' page, which decides below whether it must be loaded separately.
                    If postId > 0 Then
                        If Not teasers Is Nothing Then
                            For Each item As ContentBase In teasers
                                If item.Id = postId Then
                                    postAdded = True
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                Finally
                    If (oldLang <> m_RequestInfo.ContentLanguage) Then m_RequestInfo.ContentLanguage = oldLang
                End Try
                ' A second load reuses the same request with recentPosts as the limit, the current
                ' time as the start, and no category filter. Each returned post is appended only
                ' if its Id is not already present. When the first load produced nothing, the
                ' first recent post seeds the array.
                If grabPostRange Then
                    teasersRequest.MaxNumber = recentPosts
                    teasersRequest.StartDate = DateTime.UtcNow

                    Dim teasers2() As ContentBase = LoadTeasers(teasersRequest, "")
                    ' Add all recent posts to the end of the teasers.
                    If Not teasers2 Is Nothing Then

                        For Each upComingPost As ContentBase In teasers2
                            ' Dont Add if the post is already in the list.
                            Dim isinTeaser As Boolean = False
                            If Not teasers Is Nothing Then
                                For ind As Int32 = 0 To teasers.Length - 1
                                    If upComingPost.Id = teasers(ind).Id Then
                                        isinTeaser = True
                                        Exit For
                                    End If
                                Next
                            Else
                                ReDim teasers(0)
                                teasers(0) = upComingPost
                                isinTeaser = True
                            End If
                            If Not isinTeaser Then
                                ' ReDim Preserve with the old length as the new upper bound grows
                                ' the array by exactly one slot, which the next line fills.
                                ReDim Preserve teasers(teasers.Length)
                                teasers(teasers.Length - 1) = upComingPost
                            End If
                        Next
                    End If

                End If
                ' When the requested post was not among the loaded teasers, the array grows by one
                ' (or is created with one slot) and the post is loaded directly, so it is always
                ' present in the result.
                If postId > 0 And Not postAdded Then
                    ' Are we outside of the range for blog posts already?
                    If teasers Is Nothing OrElse teasers.Length = 0 Then
                        ReDim teasers(0)
                    Else
                        ReDim Preserve teasers(teasers.Length)
                    End If

                    teasers(teasers.Length - 1) = LoadContent(postId, RequestInformation.PreviewMode, (-1))
                End If

                ' A Nothing array becomes an empty one so that Array.Sort and the Length checks
                ' below have an object to work on.
                If teasers Is Nothing Then
                    ReDim teasers(-1)
                End If
                ' Sorting after the appends puts the extra recent posts and the requested post
                ' into the comparer's order instead of leaving them at the end.
                Array.Sort(teasers, New contentComparer)
                ' Post dates come from the data layer for the blog id and language, independently
                ' of which teasers were loaded.
                blogdata.PostDates = ContentRW.GetBlogPostDates(id, languageID)
                blogPostArray = New ArrayList

                blogdata.PostDates = ContentRW.GetBlogPostDates(id, languageID)
                ' With the All range and a zero MaxNumber, post data is fetched for the whole
                ' blog. Otherwise it is fetched only for the loaded teaser IDs. MaxNumber may by
                ' now hold recentPosts from the second load. If no teasers exist, postData stays
                ' Nothing, which FindPostID treats as no match.
                If ((blogRange = Common.EkEnumeration.BlogStartDateRange.All) And (teasersRequest.MaxNumber = 0)) Then
                    postData = GetPostDataForBlog(nFolderId, languageID)
                Else
                    If Not IsNothing(teasers) AndAlso teasers.Length > 0 Then
                        Dim teaserIdList As New System.Collections.Generic.List(Of Int64)
                        For Each item As ContentBase In teasers
                            teaserIdList.Add(item.Id)
                        Next
                        postData = GetPostData(teaserIdList, languageID)
                    End If
                End If

                ' Each teaser is copied field by field into a BlogPostData. Analytics data is
                ' copied only when it was requested, because the teaser request fetched it only in
                ' that case.
                If Not IsNothing(teasers) AndAlso teasers.Length > 0 Then
                    For j As Int32 = 0 To teasers.Length - 1
                        Dim blogPostData As BlogPostData = New BlogPostData
                        blogPostData.AssetInfo = teasers(j).AssetInfo

                        If includeAnalytics Then
                            blogPostData.AnalyticsInfo = teasers(j).AnalyticsInfo
                        End If

                        blogPostData.Comment = teasers(j).Comment
                        blogPostData.ContentStatus = teasers(j).ContentStatus
                        blogPostData.ContentType = teasers(j).ContentType
                        blogPostData.DateCreated = teasers(j).DateCreated
                        blogPostData.DateModified = teasers(j).DateModified
                        blogPostData.DefaultXslt = teasers(j).DefaultXslt
                        blogPostData.DisplayDateCreated = teasers(j).DisplayDateCreated
                        blogPostData.DisplayDateModified = teasers(j).DisplayDateModified
                        blogPostData.DisplayEndDate = teasers(j).DisplayEndDate
                        blogPostData.DisplayGoLiveDate = teasers(j).DisplayGoLiveDate
                        blogPostData.DisplayStartDate = teasers(j).DisplayStartDate
                        blogPostData.EndDate = teasers(j).EndDate
                        blogPostData.EndDateAction = teasers(j).EndDateAction
                        blogPostData.FolderId = teasers(j).FolderId
                        blogPostData.GoLiveDate = teasers(j).GoLiveDate
                        blogPostData.Html = teasers(j).Html
                        blogPostData.HyperLink = teasers(j).HyperLink
                        blogPostData.Id = teasers(j).Id
                        blogPostData.Image = teasers(j).Image
                        blogPostData.ImageThumbnail = teasers(j).ImageThumbnail
                        blogPostData.InheritedFrom = teasers(j).InheritedFrom
                        blogPostData.IsInherited = teasers(j).IsInherited
                        blogPostData.IsPrivate = teasers(j).IsPrivate
                        blogPostData.Language = teasers(j).Language
                        blogPostData.LanguageDescription = teasers(j).LanguageDescription
                        blogPostData.LastEditorFname = teasers(j).LastEditorFname
                        blogPostData.LastEditorLname = teasers(j).LastEditorLname
                        blogPostData.PackageDisplayXslt = teasers(j).PackageDisplayXslt
                        blogPostData.FieldList = teasers(j).FieldList
                        blogPostData.ProductionDomain = teasers(j).ProductionDomain
                        blogPostData.QuickLink = teasers(j).QuickLink
                        blogPostData.StagingDomain = teasers(j).StagingDomain
                        blogPostData.StartDate = teasers(j).StartDate
                        blogPostData.Status = teasers(j).Status
                        blogPostData.Teaser = teasers(j).Teaser
                        blogPostData.TemplateLink = teasers(j).TemplateLink
                        blogPostData.Title = teasers(j).Title
                        blogPostData.UserId = teasers(j).UserId
                        blogPostData.XMLCollectionID = teasers(j).XMLCollectionID
                        blogPostData.Xslt1 = teasers(j).Xslt1
                        blogPostData.Xslt2 = teasers(j).Xslt2
                        blogPostData.Xslt3 = teasers(j).Xslt3
                        blogPostData.Xslt4 = teasers(j).Xslt4
                        blogPostData.Xslt5 = teasers(j).Xslt5

                        postArrayloc = -1
                        ' The lookup matches on both post ID and language. A post with no matching
                        ' entry keeps default categories, tags, comments, trackbacks and creator
                        ' names.
                        postArrayloc = FindPostID(blogPostData.Id, blogPostData.Language, postData)

                        If postArrayloc > -1 Then
                            blogPostData.Categories = postData(postArrayloc).Categories
                            blogPostData.CategoryID = postData(postArrayloc).CategoryID
                            blogPostData.Pingback = postData(postArrayloc).Pingback
                            blogPostData.PingBackID = postData(postArrayloc).PingBackID
                            blogPostData.Tags = postData(postArrayloc).Tags
                            blogPostData.TagsID = postData(postArrayloc).TagsID
                            blogPostData.Comments = postData(postArrayloc).Comments
                            blogPostData.TrackBackURLID = postData(postArrayloc).TrackBackURLID
                            blogPostData.TrackBackURL = postData(postArrayloc).TrackBackURL
                            blogPostData.TrackBackURLID = postData(postArrayloc).TrackBackURLID
                            blogPostData.CreatorDisplayName = postData(postArrayloc).CreatorDisplayName
                            blogPostData.CreatorFName = postData(postArrayloc).CreatorFName
                            blogPostData.CreatorLName = postData(postArrayloc).CreatorLName
                        End If

                        blogPostArray.Add(blogPostData)
                    Next j
                End If

                ' On success Content is never Nothing; a blog without posts gets an empty array.
                If blogPostArray.Count > 0 Then
                    blogdata.Content = CType(blogPostArray.ToArray(GetType(BlogPostData)), BlogPostData())
                Else
                    blogdata.Content = CType(Array.CreateInstance(GetType(BlogPostData), 0), BlogPostData())
                End If
            Else
                Throw New Exception(New Jallavik.Cms.Common.EkMessageHelper(Me.m_RequestInfo).GetMessage("blog not found"))
            End If
        Catch ex As Exception
            ' Both branches return Nothing, so every exception, including the blog-not-found one
            ' thrown above, gives the caller Nothing with no indication of the cause.
            If (ex.Message.ToLowerInvariant().IndexOf("getfolderinfowithpath") > -1) Or (ex.Message.ToLower().IndexOf("is not a valid value") > -1) Then
                Return (Nothing)
            End If
            Return (Nothing)
        End Try
        Return (blogdata)
    End Function

    ''' <summary>
    ''' Linear scan that keeps going after a hit, so it returns the index of the last entry matching
    ''' both PostID and language. For example, matches at positions 1 and 3 yield 3. A Nothing or
    ''' empty array yields -1.
    ''' </summary>
    Private Function FindPostID(ByVal iPostID As Int64, ByVal languageId As Integer, ByVal PostArray() As BlogPostData) As Int64
        Dim foundCommentIdx As Int64 = -1
        If PostArray Is Nothing Then
            foundCommentIdx = -1
        ElseIf PostArray.Length > 0 Then
            For i As Int32 = 0 To PostArray.Length - 1
                If ((PostArray(i).PostID = iPostID) AndAlso (PostArray(i).Language = languageId)) Then
                    foundCommentIdx = i
                End If
            Next
        Else
            foundCommentIdx = -1
        End If
        Return (foundCommentIdx)
    End Function

    ' Get a blogpost (or post) info (title, link, date etc) for a given post.
    Public Function pGetBlogInfoForPost(ByVal post_id As Int64, ByVal blogid As Int64) As BlogData
        ' Unlike pGetBlog, this method does not check that the folder is a blog, leaves
        ' XmlConfiguration as Nothing when the folder has no configuration entries of its own, and
        ' sets BlogRoll to Nothing. Content holds only the single post's data. Errors are passed
        ' to EkException.ThrowException instead of being silently swallowed.
        Dim blogdata As BlogData = New BlogData
        Dim xmlData() As XmlConfigData = Nothing
        Dim allMetaData As Collection = New Collection
        Dim allFolderData As Collection = New Collection
        Dim blogPostInfo As DataIO.EkContentRW
        Dim blogInfo As Collection = New Collection
        Dim categoryList() As String
        Dim folderId As Int64 = 0
        Dim blogPostId As Int64 = 0
        Try
            blogPostId = post_id
            folderId = blogid
            blogPostInfo = New DataIO.EkContentRW(m_RequestInfo)
            allFolderData = GetFolderInfoWithPath(folderId)
            ' When no folder data is found, blogdata keeps the default values of the instance
            ' created above, but blog settings and post data are still loaded onto it.
            If (Not IsNothing(allFolderData)) AndAlso allFolderData.Count > 0 Then
                blogdata = New BlogData
                blogdata.Id = allFolderData("FolderId")
                blogdata.Name = allFolderData("FolderName")
                blogdata.Description = allFolderData("FolderDescription")
                blogdata.Inherited = allFolderData("Inherited")
                blogdata.InheritedFrom = allFolderData("InheritedFrom")
                blogdata.ParentId = allFolderData("ParentID")
                blogdata.FolderType = allFolderData("FolderType")
                blogdata.PrivateContent = allFolderData("PrivateContent")
                blogdata.XmlInherited = allFolderData("XmlInherited")
                blogdata.XmlInheritedFrom = allFolderData("XmlInheritedFrom")
                blogdata.ApprovalMethod = GetValue(allFolderData, "ApprovalMethod", Nothing)
                blogdata.TemplateFileName = GetValue(allFolderData, "TemplateFileName", Nothing)
                blogdata.TemplateId = GetValue(allFolderData, "TemplateId", Nothing)
                blogdata.TemplateInherited = GetValue(allFolderData, "TemplateInherited", Nothing)
                blogdata.StyleSheet = GetValue(allFolderData, "StyleSheet", Nothing)
                blogdata.StyleSheetInherited = GetValue(allFolderData, "StyleSheetInherited", Nothing)
                blogdata.PublishPdfEnabled = allFolderData("PublishPdfEnabled")
                blogdata.PublishPdfActive = allFolderData("PublishPdfActive")
                If (allFolderData("XmlConfiguration").count > 0) Then
                    xmlData = GetXmlConfigData(allFolderData("XmlConfiguration"), 0)
                End If
                blogdata.XmlConfiguration = xmlData

            End If

            ' Get information for the blog
            blogInfo = GetBlogData(folderId)
            If Not blogInfo Is Nothing AndAlso blogInfo.Count > 0 Then
                If blogdata.PrivateContent Then
                    blogdata.Visibility = Common.EkEnumeration.BlogVisibility.Intranet
                Else
                    blogdata.Visibility = Common.EkEnumeration.BlogVisibility.Internet
                End If
                blogdata.Title = blogInfo("blogtitle")
                blogdata.Tagline = blogdata.Description
                blogdata.PostsVisible = blogInfo("postsvisible")
                blogdata.EnableComments = blogInfo("enablecomments")
                blogdata.ModerateComments = blogInfo("moderatecomments")
                blogdata.RequiresAuthentication = blogInfo("requireauthentication")
                blogdata.NotifyURL = blogInfo("notifyurl")

                categoryList = Split(blogInfo("categories"), ";")

                blogdata.Categories = categoryList
            End If
            blogdata.BlogRoll = Nothing
            ' Content comes from the data layer's per-post query, so the teaser loading, sorting
            ' and merging done in pGetBlog do not apply here.
            blogdata.Content = blogPostInfo.GetPostDataForBlogPost(blogPostId)

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return (Nothing)
        End Try

        Return (blogdata)
    End Function

    ''' <summary>
    ''' Content IDs of zero or less skip the data-layer lookup and return 0; otherwise the folder ID
    ''' comes straight from EkContentRW.
    ''' </summary>
    Public Function GetFolderIDForContent(ByVal contentID As Int64) As Int64
        Dim folderId As Int64 = 0
        Try
            Dim cd As New DataIO.EkContentRW(m_RequestInfo)
            If contentID > 0 Then
                folderId = cd.GetFolderIDForContent(contentID)
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return folderId
    End Function

    ''' <summary>
    ''' Delegates to the data layer. If the error handler returns instead of throwing, control falls
    ''' off the end of the function and Visual Basic returns the default value, False.
    ''' </summary>
    Public Function IsCommunityFolder(ByVal FolderId As Long) As Boolean
        Try
            Return (New DataIO.EkContentRW(m_RequestInfo).IsCommunityFolder(FolderId))
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the post's folder and builds the header through pGetBlogInfoForPost. A non-positive
    ''' post ID and a folder ID of -1 both raise exceptions, which are then passed to
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function GetBlogDataForPost(ByVal postid As Int64) As BlogData
        Dim blogData As BlogData
        Dim blogId As Int64
        Dim contentReader As DataIO.EkContentRW
        Try
            contentReader = New DataIO.EkContentRW(m_RequestInfo)
            If (postid > 0) Then
                blogId = contentReader.GetFolderIDForContent(postid)
            Else
                Throw New Exception("Invalid post ID")
            End If
            If ((blogId = -1)) Then
                Throw New Exception(GetMessage("blog not found"))
            End If
            blogData = pGetBlogInfoForPost(postid, blogId)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return Nothing
        End Try
        Return (blogData)
    End Function

    ''' <summary>
    ''' Resolves a folder path to its ID and loads post data in the request's current content
    ''' language. A path that resolves to -1 is reported through EkException.ThrowException with the
    ''' path in the message.
    ''' </summary>
    Private Function GetPostDataForBlog(ByVal path As String) As BlogPostData()
        Dim lFolderID As Int64 = 0
        Dim returnPostData() As BlogPostData
        Try
            lFolderID = GetFolderID(path)
            If (lFolderID = -1) Then
                Throw New Exception("com: summary folder not found """ & path & """")
            Else
                returnPostData = pGetPostDataForBlog(lFolderID, RequestInformation.ContentLanguage)
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return Nothing
        End Try

        Return (returnPostData)
    End Function


    ''' <summary>
    ''' Any failure in the data layer yields Nothing instead of an exception, so callers must check
    ''' for Nothing.
    ''' </summary>
    Public Function GetBlogPostCategoryForContent(ByVal contentId As Int64) As String()
        Try
            Return New DataIO.EkContentRW(m_RequestInfo).GetBlogPostCategoryForContent(contentId)
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

End Class
