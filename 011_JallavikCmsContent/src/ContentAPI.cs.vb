Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Exceptions
Imports Jallavik.Cms.Framework.Core
Imports Jallavik.Cms.Framework.Subscription
Imports Jallavik.Cms.Framework.Translation
Imports Jallavik.Cms.Framework.Settings.Drivers
Imports Jallavik.Cms.Framework.Widget
Imports Jallavik.Cms.Workarea.Framework.Services.Folder
Imports Jallavik.Cms.Workarea.Framework.Services.Framework
Imports System.Security

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Member Variables"

#End Region

#Region "Roles"

#Region "Role Members"

    ''' <summary>
    ''' Gets group roles assigned to a role
    ''' </summary>
    Public Function GetAllRoleGroups(ByVal RoleId As Long) As RoleMemberData()
        Try
            Return New DataIO.EkContentRW(m_RequestInfo).GetAllRoleGroups(RoleId)
        Catch ex As Exception
            ' Every failure surfaces as a plain Exception whose message ends with
            ' "[EkContent->GetAllRoleGroups]". The other wrappers in this class follow the same
            ' pattern with their own tag.
            Throw New Exception(ex.Message & "[EkContent->GetAllRoleGroups]")
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Determines if a group is member of a role
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As Long, ByVal UserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Try
            Return New EkContentRW(m_RequestInfo).IsARoleMember(RoleId, UserId, GroupFlag)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->IsARoleMember]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Determines if a group is member of a role, if yes member info collected.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As Long, ByRef memberInfo As RoleMemberData) As Boolean
        Try
            ' memberInfo is passed ByRef, so the data layer can fill it in when membership is
            ' found.
            Return New EkContentRW(m_RequestInfo).IsARoleMember(RoleId, memberInfo)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->IsARoleMember]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Determines if a user/group is member of a role
    ''' </summary>
    '''<param name="GroupFlag">If true, then member is a group. </param>
    Public Function IsARoleMemberForFolder(ByVal RoleId As Long, ByVal FolderId As Long, ByVal UserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Try
            Return New EkContentRW(m_RequestInfo).IsARoleMemberForFolder(RoleId, FolderId, UserId, GroupFlag)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->IsARoleMemberForFolder]")
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Determines if a user/group is member of a role
    ''' </summary>
    Public Function IsARoleMemberForFolder(ByVal RoleId As Long, ByVal FolderId As Long, ByRef memberInfo As RoleMemberData) As Boolean
        Try
            ' memberInfo is passed ByRef, so the data layer can fill it in when membership is
            ' found.
            Return New EkContentRW(m_RequestInfo).IsARoleMemberForFolder(RoleId, FolderId, memberInfo)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->IsARoleMemberForFolder]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Determines if a user/group is member of a role
    ''' </summary>
    '''<param name="GroupFlag">If true, then member is a group. </param>
    Public Function IsARoleMemberForContent(ByVal RoleId As Long, ByVal ContentId As Long, ByVal UserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Try
            Dim contentRw As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Membership for a content item is checked on the folder that holds it, so this gives
            ' the same answer as IsARoleMemberForFolder for that folder.
            Dim folderId As Long = GetJustFolderIdByContentId(ContentId)
            Return contentRw.IsARoleMemberForFolder(RoleId, folderId, UserId, GroupFlag)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->IsARoleMemberForContent]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' adds the member in a role.
    ''' </summary>
    ''' <remarks>Added exception to catch cancel event</remarks>
    Public Function AddRoleMember(ByVal roleId As Long, ByRef roleMemberData As RoleMemberData) As Boolean
        Try
            Dim contentApi As EkContentRW = New EkContentRW(m_RequestInfo)
            ' The before-event runs before anything is written. If it cancels, its
            ' EventCancelledException passes through unchanged and AddRoleMember is never called.
            OnBeforeAddOrUpdateRoleMember(roleId, roleMemberData)
            Dim result As Boolean = contentApi.AddRoleMember(roleId, roleMemberData)
            ' The after-event runs only when the write returned without throwing, and it runs
            ' whether the result is True or False.
            OnAfterAddOrUpdateRoleMember(roleId, roleMemberData)
            Return result
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            ' Only the message is kept, with the method tag appended. The original exception type
            ' and stack are not carried into the new Exception.
            Throw New Exception(ex.Message & "[EkContent->AddRoleMember]")
        End Try
    End Function

    ''' <summary>
    ''' Drops role membership of any user/group from a role
    ''' </summary>
    ''' <remarks>Added exception to catch cancel event</remarks>
    Public Function DropRoleMember(ByVal roleId As Long, ByRef roleMemberData As RoleMemberData) As Boolean
        Try
            Dim contentApi As EkContentRW = New EkContentRW(m_RequestInfo)
            ' The before-event can cancel the drop by throwing EventCancelledException, which is
            ' rethrown below without wrapping.
            OnBeforeDropRoleMember(roleId, roleMemberData)
            Dim result As Boolean = contentApi.DropRoleMember(roleId, roleMemberData)
            ' The after-event fires only after DropRoleMember returned, whatever its result.
            OnAfterDropRoleMember(roleId, roleMemberData)
            Return result
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->DropRoleMember]")
        End Try
    End Function


#End Region

#Region "Role permission"


    ''' <summary>
    ''' nUserId defaults to 0 and is passed to the data layer unchanged.
    ''' </summary>
    Public Function GetRolePermissionSystem(ByVal RoleName As String, Optional ByVal nUserId As Long = 0) As Boolean
        Try
            Return New EkContentRW(m_RequestInfo).GetRolePermissionSystem(RoleName, nUserId)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->GetRolePermissionSystem]")
        Finally
        End Try
    End Function
    ''' <summary>
    ''' The folder id and user id are passed through unchanged. nUserId defaults to 0, as in
    ''' GetRolePermissionSystem.
    ''' </summary>
    Public Function GetRolePermissionFolder(ByVal RoleName As String, ByVal nFolderId As Long, Optional ByVal nUserId As Long = 0) As Boolean
        Try
            Return New EkContentRW(m_RequestInfo).GetRolePermissionFolder(RoleName, nFolderId, nUserId)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->GetRolePermissionFolder]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Gets all role permissions on the basis of role of a login user, for a folder.
    ''' </summary>
    ''' <remarks>Does not take the userId as parameter.</remarks>
    Public Function GetAllRolePermissions() As UserRolePermissionData()
        Try
            Return New EkContentRW(m_RequestInfo).GetAllRolePermissions()
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->GetAllRolePermissions]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' returns array of role permission names only.
    ''' </summary>
    ''' <remarks>Added exception to catch cancel event</remarks>
    Public Function GetAllRolePermissionNames() As String()
        Dim names As UserRolePermissionData()
        Dim returnValue As String() = Nothing
        Try
            ' Any failure here already arrives wrapped with the GetAllRolePermissions tag, and
            ' then gets this method's tag appended.
            names = GetAllRolePermissions()
            If (Not names Is Nothing) Then
                Dim ItemCount = names.GetLength(0)
                ' When there are no permissions, the result is Nothing, not an empty array.
                ' Callers must check for Nothing before reading Length.
                If ItemCount <> 0 Then
                    ' The result has exactly one name per permission, in the same order. For
                    ' example, 3 permissions give indexes 0 to 2.
                    ReDim returnValue(ItemCount - 1)
                    For i As Integer = 0 To ItemCount - 1
                        returnValue(i) = names(i).RolePermissionName
                    Next
                End If
            End If
            Return returnValue
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->GetAllRolePermissionNames]")
        Finally
            names = Nothing
        End Try
    End Function

    ''' <summary>
    ''' adds custom role permission
    ''' </summary>
    ''' <remarks>Added exception to catch cancel event</remarks>
    Public Function AddRolePermission(ByVal RoleName As String) As Boolean
        Try
            Dim contentApi As EkContentRW = New EkContentRW(m_RequestInfo)
            ' A cancelling before-event stops the permission from being added and surfaces as
            ' EventCancelledException.
            OnBeforeAddCustomRolePermission(RoleName)
            Dim result As Boolean = contentApi.AddRolePermission(RoleName)
            OnAfterAddCustomRolePermission(RoleName)
            Return result
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->AddRolePermission]")
        End Try
    End Function
    ''' <summary>
    ''' deletes custom role permission
    ''' </summary>
    ''' <remarks>Added exception to catch cancel event</remarks>
    Public Function DeleteRolePermission(ByVal RoleName As String) As Boolean
        Try
            Dim contentApi As EkContentRW = New EkContentRW(m_RequestInfo)
            ' A cancelling before-event stops the delete and surfaces as EventCancelledException.
            ' The after-event runs only once the delete call has returned.
            OnBeforeDeleteCustomRolePermission(RoleName)
            Dim result As Boolean = contentApi.DeleteRolePermission(RoleName)
            OnAfterDeleteCustomRolePermission(RoleName)
            Return result
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkContent->DeleteRolePermission]")
        End Try
    End Function
#End Region

#End Region

#Region "Blog"

    ''' <summary>
    ''' Delete the Blog from the system.
    ''' </summary>
    ''' <param name="blogID">Id of the blog folder</param>
    Public Sub DeleteBlog(ByVal blogID As Long)
        Dim args As New Collection()
        Try
            ' An id of zero or less is silently ignored: nothing is deleted and no error is
            ' raised.
            If (blogID > 0) Then
                ' The blog is removed through folder deletion, with the id passed under the key
                ' "folderID".
                args.Add(blogID, "folderID")
                DeleteContentFolderv2_0(args)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            args = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Blog Collection which contains the Blog ContentMetadata Information.
    ''' </summary>
    ''' <Returns>Collection Object</Returns>
    Public Function GetBlankBlogPostData() As Collection
        Dim blog_collection As New Collection
        Try
            ' The collection created on declaration is replaced by the data layer's result.
            blog_collection = (New DataIO.EkContentRW(m_RequestInfo)).GetBlankBlogPostData()
            Return blog_collection
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the Blog Collection which contains the Blog ContentMetadata Information, only metadata related to the post. 
    ''' No content related data will be retrieved.
    ''' </summary>
    ''' <param name="blog_post_id">ecm_blogPost.id</param>
    ''' <param name="LanguageID">Language id</param>
    ''' <Returns>Collection Object</Returns>
    Public Function GetBlogPostDataOnly(ByVal blog_post_id As Long, ByVal LanguageID As Integer) As BlogPostData
        Dim blog_collection As New Collection
        Dim blogPostData As New BlogPostData
        Dim objType As Integer
        Try
            blog_collection = (New DataIO.EkContentRW(m_RequestInfo)).GetBlogPostData(blog_post_id, LanguageID)
            ' A Nothing or empty collection yields a blank BlogPostData, not Nothing. This differs
            ' from GetPostData.
            If Not (blog_collection Is Nothing) AndAlso blog_collection.Count > 0 Then
                Dim i As Integer
                Dim metaInfoColl As Collection
                ' VB Collections are 1-based, so the loop runs from 1 to Count.
                For i = 1 To blog_collection.Count
                    metaInfoColl = blog_collection(i)
                    objType = CType(metaInfoColl("ObjectType"), Integer)
                    ' If a property type appears more than once, the last row wins. Rows of other
                    ' types are ignored.
                    Select Case objType
                        Case Common.EkEnumeration.CMSContentProperty.Categories
                            Dim caty As String
                            Dim caties() As String
                            caty = CStr(metaInfoColl("MetaValue"))
                            ' These category values are split without any entity decoding, unlike
                            ' GetPostData. A value holding "&#39;" is therefore cut at that
                            ' entity's semicolon.
                            caties = Split(caty, ";")
                            ' Split on an empty value gives a single empty string, not an empty
                            ' array.
                            blogPostData.Categories = caties
                            blogPostData.CategoryID = CType(metaInfoColl("MetaTypeID"), Long)
                        Case Common.EkEnumeration.CMSContentProperty.Pingback
                            blogPostData.Pingback = Common.EkFunctions.GetBoolFromYesNo(CStr(metaInfoColl("MetaValue")))
                            blogPostData.PingBackID = CType(metaInfoColl("MetaTypeID"), Long)
                        Case Common.EkEnumeration.CMSContentProperty.Tags
                            blogPostData.Tags = CType(metaInfoColl("MetaValue"), String)
                            blogPostData.TagsID = CType(metaInfoColl("MetaTypeID"), Long)
                        Case Common.EkEnumeration.CMSContentProperty.Trackback
                            blogPostData.TrackBackURL = CType(metaInfoColl("MetaValue"), String)
                            blogPostData.TrackBackURLID = CType(metaInfoColl("MetaTypeID"), Long)
                    End Select
                Next
            End If
            Return blogPostData
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            blog_collection = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the Blog Collection which contains the Blog ContentMetadata Information, only metadata related to the post. 
    ''' No content related data will be retrieved. This call ignores language settings.
    ''' </summary>
    ''' <param name="blog_post_id">ecm_blog_post.id</param>
    ''' <Returns>Collection Object</Returns>
    Public Function GetBlogPostData(ByVal blog_post_id As Long) As Collection
        Dim blog_collection As New Collection
        Try
            ' A language id of -1 reads the post's metadata regardless of language.
            blog_collection = (New DataIO.EkContentRW(m_RequestInfo)).GetBlogPostData(blog_post_id, -1)
            Return blog_collection
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the Blog Collection which contains the Blog ContentMetadata  Array Information and Content Information.
    ''' </summary>
    ''' <param name="Id">Blog id</param>
    ''' <returns>PostData Object</returns>
    Public Function GetPostDataForBlogPost(ByVal Id As Long) As BlogPostData
        ' This overload never loads the post's content, only its metadata.
        Return GetPostDataForBlogPost(Id, False)
    End Function

    Public Function GetPostDataForBlogPost(ByVal Id As Long, ByVal GetContent As Boolean) As BlogPostData
        Dim tmp As New DataIO.EkContentRW(m_RequestInfo)
        Dim postdata As New BlogPostData
        Try
            ' An empty result array makes index 0 fail, and that error goes to
            ' EkException.ThrowException like any other.
            postdata = tmp.GetPostDataForBlogPost(Id, GetContent)(0)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return postdata

    End Function

    Public Function GetBlogPostbyId(ByVal id As Long) As BlogPostData
        Dim contentData As ContentData
        Dim blogPostData As BlogPostData
        blogPostData = New BlogPostData()
        Dim contentApi As New EkContentRW(m_RequestInfo)
        Try
            ' Only the published version of the content is read. Both lookups finish before any
            ' field is copied, so a failure in either one copies nothing.
            contentData = GetContentById(id, ContentResultType.Published)
            ' Only the first element of the returned array is used. The content fields below then
            ' overwrite the matching post fields.
            blogPostData = contentApi.GetPostDataForBlogPost(id)(0)
            ' Add content specific info
            blogPostData.AssetInfo = contentData.AssetData
            blogPostData.Comment = contentData.Comment
            blogPostData.ContentStatus = contentData.Status
            blogPostData.ContentType = contentData.ContType
            blogPostData.EndDateAction = contentData.EndDateAction
            blogPostData.FolderId = contentData.FolderId
            blogPostData.Html = contentData.Html
            blogPostData.HyperLink = contentData.HyperLink
            blogPostData.Id = contentData.Id
            blogPostData.Image = contentData.Image
            blogPostData.ImageThumbnail = contentData.ImageThumbnail
            blogPostData.InheritedFrom = contentData.InheritedFrom
            blogPostData.IsInherited = contentData.IsInherited
            blogPostData.IsPrivate = contentData.IsPrivate
            blogPostData.Language = contentData.LanguageId
            blogPostData.LanguageDescription = contentData.LanguageDescription
            blogPostData.LastEditorFname = contentData.EditorFirstName
            blogPostData.LastEditorLname = contentData.EditorLastName
            blogPostData.QuickLink = contentData.Quicklink
            If contentData.Status = "A" Then blogPostData.Status = EkEnumeration.ItemStatus.Approved
            If contentData.Status = "I" Then blogPostData.Status = EkEnumeration.ItemStatus.AwaitingApproval
            If contentData.Status = "O" Then blogPostData.Status = EkEnumeration.ItemStatus.Checkedout
            If contentData.Status = "S" Then blogPostData.Status = EkEnumeration.ItemStatus.Submitted
            If contentData.Status = "D" Then blogPostData.Status = EkEnumeration.ItemStatus.MarkedForDeletion
            ' Any status code other than A, I, O, S or D is reported as Approved, so an unknown
            ' code never leaves Status unset. ContentStatus above still carries the raw code.
            If contentData.Status <> "A" AndAlso contentData.Status <> "I" AndAlso contentData.Status <> "O" AndAlso contentData.Status <> "S" AndAlso contentData.Status <> "D" Then blogPostData.Status = EkEnumeration.ItemStatus.Approved
            blogPostData.Teaser = contentData.Teaser
            ' This assumes TemplateConfiguration is set on every published content item returned
            ' by GetContentById.
            blogPostData.TemplateLink = contentData.TemplateConfiguration.FileName
            blogPostData.Title = contentData.Title
            blogPostData.UserId = contentData.UserId
            ' When there is no XML configuration, the XSLT fields and XMLCollectionID keep their
            ' defaults.
            If (contentData.XmlConfiguration IsNot Nothing) Then
                blogPostData.DefaultXslt = contentData.XmlConfiguration.DefaultXslt
                blogPostData.XMLCollectionID = contentData.XmlConfiguration.Id
                blogPostData.Xslt1 = contentData.XmlConfiguration.Xslt1
                blogPostData.Xslt2 = contentData.XmlConfiguration.Xslt2
                blogPostData.Xslt3 = contentData.XmlConfiguration.Xslt3
                blogPostData.Xslt4 = contentData.XmlConfiguration.Xslt4
                blogPostData.Xslt5 = contentData.XmlConfiguration.Xslt5
                blogPostData.PackageDisplayXslt = contentData.XmlConfiguration.PackageDisplayXslt
            End If

            ' Set the display properties
            blogPostData.DateCreated = contentData.DateCreated
            blogPostData.DisplayDateCreated = contentData.DisplayDateCreated
            blogPostData.DisplayEndDate = contentData.DisplayEndDate
            blogPostData.DisplayDateModified = contentData.LastEditDate
            ' DisplayGoLiveDate and DisplayStartDate both come from DisplayGoLive, so they always
            ' match.
            blogPostData.DisplayGoLiveDate = contentData.DisplayGoLive
            blogPostData.DisplayStartDate = contentData.DisplayGoLive
            ' StartDate and GoLiveDate are only assigned when the content has a go-live date.
            ' Otherwise they keep the defaults of a new BlogPostData.
            If contentData.GoLiveDate.HasValue Then
                blogPostData.StartDate = contentData.GoLiveDate.Value
                blogPostData.GoLiveDate = contentData.GoLiveDate.Value
            End If
            blogPostData.EndDate = contentData.ExpireDate
            blogPostData.DateModified = contentData.DateModified

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return blogPostData
    End Function

    Public Function GetPostData(ByVal id As Long) As BlogPostData
        Dim postData As New BlogPostData()
        Dim metaInfoColl As New Collection
        Dim metaInfo As Collection
        Dim objType As Integer
        Try
            ' A language id of -1 ignores language. An empty collection still returns a blank
            ' BlogPostData, but Nothing from the data layer returns Nothing.
            metaInfoColl = (New DataIO.EkContentRW(m_RequestInfo)).GetBlogPostData(id, -1)
            If metaInfoColl Is Nothing Then
                ' Returning Nothing here lets callers tell "no data" apart from "no metadata
                ' rows".
                postData = Nothing
            Else
                For Each metaInfo In metaInfoColl
                    objType = CType(metaInfo("ObjectType"), Integer)
                    Select Case objType
                        Case Common.EkEnumeration.CMSContentProperty.Categories
                            Dim category As String
                            Dim categories() As String
                            ' The entities are decoded before splitting because "&#39;" itself
                            ' contains ";". For example, "Bob&#39;s;News" becomes "Bob's;News" and
                            ' splits into "Bob's" and "News". Splitting first would give
                            ' "Bob&#39", "s" and "News".
                            category = CStr(metaInfo("MetaValue")).Replace("&#39;", "'").Replace("&quot;", """").Replace("&gt;", ">").Replace("&lt;", "<")
                            categories = Split(category, ";")
                            postData.Categories = categories
                            postData.CategoryID = CType(metaInfo("MetaTypeID"), Long)
                        Case Common.EkEnumeration.CMSContentProperty.Pingback
                            ' Pingback is stored as a yes/no string and converted to Boolean here.
                            postData.Pingback = Common.EkFunctions.GetBoolFromYesNo(CStr(metaInfo("MetaValue")))
                            postData.PingBackID = CType(metaInfo("MetaTypeID"), Long)
                        Case Common.EkEnumeration.CMSContentProperty.Tags
                            postData.Tags = CType(metaInfo("MetaValue"), String)
                            postData.TagsID = CType(metaInfo("MetaTypeID"), Long)
                        Case Common.EkEnumeration.CMSContentProperty.Trackback
                            postData.TrackBackURL = CType(metaInfo("MetaValue"), String)
                            postData.TrackBackURLID = CType(metaInfo("MetaTypeID"), Long)
                    End Select
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return postData
    End Function

    ''' <summary>
    ''' ReturnsBlog Collection object, with property blog.
    ''' </summary>
    ''' <param name="blog_id">long</param>
    ''' <Returns>coll Object</Returns>
    Public Function GetBlogData(ByVal blog_id As Long) As Collection
        Dim blog_collection As New Collection
        Try
            blog_collection = New DataIO.EkContentRW(m_RequestInfo).GetBlogData(blog_id)
            Return blog_collection
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the only post within the pblog based date range
    ''' </summary>
    ''' <param name="id">ContentBlockData.ID</param>
    ''' <param name="startdate">Used to determine the time range filter for the returned posts.</param>
    ''' <param name="PostsVisible">How many posts to return</param>
    ''' <param name="languageID">Specifies the language filter</param>
    ''' <param name="blogRange">Enumeration: blogStartDateRange.Day, ...Month, ...Quarter, ...Year filters posts within the start date and the end of start date's period of blogstartdaterange</param>
    ''' <Returns>pblog Object Array</Returns>
    Public Function GetBlog(ByVal id As Long, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer, ByVal blogRange As Common.EkEnumeration.BlogStartDateRange) As BlogData
        ' This is the same as the full overload with no post id, no sidebar posts and no
        ' analytics.
        Return GetBlog(id, startdate, PostsVisible, languageID, blogRange, 0, 0, False)
    End Function

    ''' <summary>
    ''' Returns the only post within the pblog based date range
    ''' </summary>
    ''' <param name="id">ContentBlockData.ID</param>
    ''' <param name="startdate">Used to determine the time range filter for the returned posts.</param>
    ''' <param name="PostsVisible">How many posts to return</param>
    ''' <param name="languageID">Specifies the language filter</param>
    ''' <param name="blogRange">Enumeration: blogStartDateRange.Day, ...Month, ...Quarter, ...Year filters posts within the start date and the end of start date's period of blogstartdaterange</param>
    ''' <param name="postId">A post Id if the function should be tailored to a single post and its
    '''  chronological cohort</param>
    ''' <param name="recentPosts">How many posts to return for the sidebar</param>
    ''' <Returns>pblog Object Array</Returns>
    Public Function GetBlog(ByVal id As Long, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer, ByVal blogRange As Common.EkEnumeration.BlogStartDateRange, ByVal postId As Long, ByVal recentPosts As Integer, ByVal includeAnalytics As Boolean) As BlogData
        ' The last argument of the full pGetBlog is always passed as "" from this overload.
        Return pGetBlog(id, startdate, PostsVisible, languageID, blogRange, postId, recentPosts, includeAnalytics, "")
    End Function

    ''' <summary>
    ''' Returns the posts within the pblog based date range
    ''' </summary>
    ''' <param name="id">ContentBlockData.ID</param>
    ''' <param name="startdate">Used to determine the time range filter for the returned posts.</param>
    ''' <param name="PostsVisible">How many posts to return</param>
    ''' <param name="languageID">Specifies the language filter</param>
    ''' <Returns>pblog Object Array</Returns>
    Public Function GetBlog(ByVal id As Long, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer) As BlogData
        Return pGetBlog(id, startdate, PostsVisible, languageID)
    End Function

    ''' <summary>
    ''' Returns the posts within the pblog based date range
    ''' </summary>
    ''' <param name="path">ContentBlockData.path</param>
    ''' <param name="startdate">Used to determine the time range filter for the returned posts.</param>
    ''' <param name="PostsVisible">How many posts to return</param>
    ''' <param name="languageID">Specifies the language filter</param>
    ''' <Returns>pblog Object Array</Returns>
    Public Function GetBlog(ByVal path As String, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer) As BlogData
        Dim folder_id As Long = 0
        Try
            folder_id = GetFolderID(path)
            ' A folder id of 0 is accepted and passed on. Only a negative id from GetFolderID
            ' returns Nothing.
            If (folder_id >= 0) Then
                Dim contentRw As EkContentRW = New EkContentRW(m_RequestInfo)
                Return pGetBlog(folder_id, startdate, PostsVisible, languageID)
            End If
            Return Nothing
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the (pblog) blog information.
    ''' </summary>
    ''' <param name="id">ContentBlockData.ID</param>
    ''' <param name="startdate">Used to determine the time range filter for the returned posts.</param>
    ''' <param name="PostsVisible">How many posts to return</param>
    ''' <param name="languageID">Specifies the language filter</param>
    ''' <Returns>pblog Object Array</Returns>
    Public Function pGetBlog(ByVal id As Long, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer) As BlogData
        ' The date range defaults to Day when the caller gives none.
        Return pGetBlog(id, startdate, PostsVisible, languageID, Common.EkEnumeration.BlogStartDateRange.Day)
    End Function

    ''' <summary>
    ''' Returns the (pblog) blog information.
    ''' </summary>
    ''' <param name="id">ContentBlockData.ID</param>
    ''' <param name="startdate">Used to determine the time range filter for the returned posts.</param>
    ''' <param name="PostsVisible">How many posts to return</param>
    ''' <param name="languageID">Specifies the language filter</param>
    ''' <param name="blogRange">Enumeration: blogStartDateRange.Day, ...Month, ...Quarter, ...Year filters posts within the start date and the end of start date's period of blogstartdaterange</param>
    ''' <Returns>pblog Object Array</Returns>
    Public Function pGetBlog(ByVal id As Long, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer, ByVal blogRange As Common.EkEnumeration.BlogStartDateRange) As BlogData
        ' No single post is targeted and no recent posts are requested, because both are 0.
        Return pGetBlog(id, startdate, PostsVisible, languageID, blogRange, 0, 0)
    End Function

    ''' <summary>
    ''' Returns the (pblog) blog information.
    ''' </summary>
    ''' <param name="postId">A post Id if the function should be tailored to a single post and its
    '''  chronological cohort</param>
    ''' <param name="recentPosts">How many posts to return for the sidebar</param>
    ''' <Returns>pblog Object Array</Returns>
    Public Function pGetBlog(ByVal id As Long, ByVal startdate As String, ByVal PostsVisible As Integer, ByVal languageID As Integer, ByVal blogRange As Common.EkEnumeration.BlogStartDateRange, ByVal postId As Long, ByVal recentPosts As Integer) As BlogData
        ' Analytics are off and the final argument is "" for every caller that comes through this
        ' overload.
        Return pGetBlog(id, startdate, PostsVisible, languageID, blogRange, postId, recentPosts, False, "")
    End Function
#End Region

End Class
