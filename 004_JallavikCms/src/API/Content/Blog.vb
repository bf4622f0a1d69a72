' Wraps blog operations as calls on the content API, or on the common API for comments and
' path-based loads: reading blogs, posts and blog rolls; adding and deleting blogs, posts and
' comments; and updating blog properties. Each method sets the inherited contentAPI or commonAPI
' field from its instance property and makes the delegated call. It then calls restoreActualUserID
' with InstanceType.Content in a Finally block. The short GetBlogData overloads fill in defaults
' and chain into a fuller one. A few methods add their own guards: ID checks before deletes, a
' check on the fetched content before loading post details, and a -1 result when looking up a
' user's blog fails.
Imports System
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Interfaces.Context


Namespace API.Content
    Public Class Blog
        Inherits Jallavik.Cms.API.Content.Content


#Region "CONSTRUCTOR"

        ''' <summary>
        ''' The body is empty, but the base Content class's parameterless constructor still runs
        ''' implicitly first.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Methods"

#Region "Public"

        Public Function GetBlogData(ByVal BlogID As Long, ByVal StartDate As DateTime) As BlogData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.BlogObject(BlogID, StartDate)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetBlogData(ByVal BlogID As Long) As BlogData
            ' For example, GetBlogData(5) calls GetBlogData(5, False), which binds to the Boolean
            ' overload below rather than the DateTime one.
            Return GetBlogData(BlogID, False)
        End Function

        Public Function GetBlogData(ByVal BlogID As Long, ByVal IncludeAnalytics As Boolean) As BlogData
            ' That overload fills in DateTime.UtcNow as the start date, so the time is UTC, not
            ' server local time. It also passes -1 for Postsvisible and this instance's
            ' ContentLanguage, then lands on the five-argument overload.
            Return GetBlogData(BlogID, DateTime.UtcNow, -1, Me.ContentLanguage, IncludeAnalytics)
        End Function

        ''' <summary>
        ''' A call with exactly four arguments binds to the next overload, not this one, because
        ''' Visual Basic prefers a candidate that needs no omitted optional argument. This overload
        ''' is reached only when IncludeAnalytics is given explicitly.
        ''' </summary>
        Public Function GetBlogData(ByVal BlogID As Long, ByVal StartDate As DateTime,
                         ByVal Postsvisible As Integer, ByVal ContentLanguage As Integer, Optional ByVal IncludeAnalytics As Boolean = False) As BlogData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.BlogObject(BlogID, StartDate, Postsvisible, ContentLanguage, IncludeAnalytics)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Unlike the overload above, this one passes no analytics flag and calls the four-argument
        ''' BlogObject.
        ''' </summary>
        Public Function GetBlogData(ByVal BlogID As Long, ByVal StartDate As DateTime,
                                ByVal Postsvisible As Integer, ByVal LanguageID As Integer) As BlogData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.BlogObject(BlogID, StartDate, Postsvisible, LanguageID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Takes an already loaded FolderData instead of an ID and hands it to BlogObject
        ''' unchanged.
        ''' </summary>
        Public Function GetBlogData(ByVal folder_data As FolderData) As BlogData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.BlogObject(folder_data)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetBlogRoll(ByVal blog_id As Long) As BlogRoll
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.BlogRoll(blog_id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetBlankBlogPostData() As BlogPostData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetBlankBlogPostData()
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function



        Public Function GetBlogDataForPost(ByVal post_id As Long) As BlogData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetBlogDataForPost(post_id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetBlogPostData(ByVal id As Long) As BlogPostData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetBlogPostData(id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Comments go through the common API, yet the restore step still names
        ''' InstanceType.Content, as in the other common-API methods of this class.
        ''' </summary>
        Public Function AddCommentForPost(ByVal bcComment As BlogComment) As Boolean
            Try
                commonAPI = CommonAPIInstance
                Return commonAPI.AddCommentForPost(bcComment)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Sub DeleteBlogPostComment(ByVal postCommentId As Long)
            Try
                commonAPI = CommonAPIInstance
                commonAPI.DeleteBlogPostComment(postCommentId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub


        ''' <summary>
        ''' StartDate is a String here, unlike the DateTime used by GetBlogData, and LoadBlog
        ''' receives it as given.
        ''' </summary>
        Public Function GetBlog(ByVal path As String,
                                ByVal StartDate As String,
                                ByVal MaxEntries As Integer,
                                ByVal LanguageID As Integer) As BlogData
            Try
                commonAPI = CommonAPIInstance
                Return commonAPI.LoadBlog(path, StartDate, MaxEntries, LanguageID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Same as the path overload, except the blog is selected by its numeric ID.
        ''' </summary>
        Public Function GetBlog(ByVal ID As Long,
                                ByVal StartDate As String,
                                ByVal MaxEntries As Integer,
                                ByVal LanguageID As Integer) As BlogData
            Try
                commonAPI = CommonAPIInstance
                Return commonAPI.LoadBlog(ID, StartDate, MaxEntries, LanguageID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetBlogRoll(ByVal Path As String) As BlogRoll
            Try
                commonAPI = CommonAPIInstance
                Return commonAPI.LoadBlogRoll(Path)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function


        Public Sub DeleteBlog(ByVal BlogID As Long)
            Try
                contentAPI = ContentApiInstance
                ' An ID of zero or below is skipped without any error, so the caller cannot tell a
                ' skipped delete from one that ran.
                If (BlogID > 0) Then
                    ContentApiInstance.DeleteBlog(BlogID)
                End If
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub


        Public Function DeletePost(ByVal post_id As Long) As Boolean
            ' The result starts as True, so a non-positive post_id returns True without deleting
            ' anything; DeletePost(0), for example, reports success. If the delete throws, the
            ' Finally block runs and the exception propagates instead of a value being returned.
            Dim result As Boolean = True
            Try
                contentAPI = ContentApiInstance
                If (post_id > 0) Then
                    result = contentAPI.DeleteContentItemById(post_id)
                End If
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return (result)
        End Function


        Public Function AddPost(ByVal blogID As Long, ByVal PostContent As ContentData, ByVal Categories As String(),
                                ByVal Pingback As Boolean, ByVal Tags As String, ByVal TrackbackURL As String) As Long
            Dim result As Long = 0
            Try
                contentAPI = ContentApiInstance
                ' The ID that AddPost returns is passed back unchanged; a failure reaches the
                ' caller as an exception, not as 0.
                result = ContentApiInstance.AddPost(blogID, PostContent, Categories, Pingback, Tags, TrackbackURL)

            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return (result)
        End Function

        Public Function AddBlog(ByVal ParentFolderID As Long,
                                ByVal BlogName As String,
                                ByVal BlogTitle As String,
                                ByVal BlogDescription As String,
                                ByVal Visibility As Jallavik.Cms.Common.EkEnumeration.BlogVisibility,
                                ByVal EnableComments As Boolean,
                                ByVal ModerateComments As Boolean,
                                ByVal RequireAuthentication As Boolean,
                                ByVal Categories As String(),
                                ByVal RollLinks As BlogRoll) As Long
            Dim result As Long = 0
            Try
                contentAPI = ContentApiInstance
                result = ContentApiInstance.AddBlog(ParentFolderID, BlogName, BlogTitle, BlogDescription,
                                                    Visibility, EnableComments, ModerateComments, RequireAuthentication, Categories, RollLinks)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return (result)
        End Function

        Public Function UpdateBlogProperties(ByVal blog As BlogData) As Boolean
            Dim result As Boolean = True
            Try
                contentAPI = ContentApiInstance
                result = ContentApiInstance.UpdateBlogProperties(blog)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return (result)
        End Function

        Public Function GetPost(ByVal post_id As Long, ByRef PostInfo As BlogPostData) As ContentData
            Dim result As ContentData = Nothing
            Try
                contentAPI = ContentApiInstance
                ' Only the Published result type is requested.
                result = contentAPI.GetContentById(post_id, ContentAPI.ContentResultType.Published)

                ' PostInfo is filled only when a content item with a positive Id comes back;
                ' otherwise the caller's ByRef value is left as it was. For example, a Nothing
                ' result returns Nothing and leaves PostInfo untouched. GetBlogPostData has its
                ' own Try/Finally, so restoreActualUserID runs once inside it and again in this
                ' method's Finally.
                If (result IsNot Nothing AndAlso result.Id > 0) Then
                    PostInfo = Me.GetBlogPostData(post_id)
                End If
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return (result)
        End Function

        Public Function GetPostbyID(ByVal post_id As Long) As BlogPostData
            Dim result As BlogPostData = Nothing
            Try
                contentAPI = ContentApiInstance
                result = contentAPI.GetBlogPostbyId(post_id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return (result)
        End Function

        Public Function GetUserBlog(ByVal UserId As Long) As Long
            Dim result As Long
            Try
                contentAPI = ContentApiInstance
                result = contentAPI.GetUserBlog(UserId)
            Catch ex As Exception
                restoreActualUserID(CmsApi.InstanceType.Content)
                result = -1
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return (result)
        End Function
#End Region

#End Region

    End Class
End Namespace
