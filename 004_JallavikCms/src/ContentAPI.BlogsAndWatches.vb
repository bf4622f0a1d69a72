' Exposes blog and watch operations on the content API by passing work to EkContentRef and to the
' Blog class. Blog reads combine a published content item with a list of metadata collections into
' one BlogPostData. Blog writes copy their arguments onto a Blog object built from
' RequestInformationRef, then call its Add, AddPost or UpdateBlogProperties. The watch methods all
' pass through AddWatch, giving a user id or a group id with zero for the other. One
' AddWatchForUser overload also returns a subscription confirmation page as an HTML string. Each
' try block sends caught exceptions to EkException.ThrowException.
Imports System.Text
Imports System.Web.UI.WebControls
Imports Jallavik.Cms.API.Content
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Common.EkEnumeration


Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Blog"

    ''' <summary>
    ''' Get one blog data
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' THIS FUNCTION IS USED FOR WEBSERVICES API.  IT IS NOT INTENDED TO BE USED FOR SERVER API
    ''' </remarks>
    Public Function GetBlogPostData(ByVal id As Long) As Jallavik.Cms.BlogPostData
        ' The result starts as an empty BlogPostData, so any field with no matching metadata or
        ' content keeps its default value.
        Dim retBlogData As BlogPostData = New BlogPostData()
        Dim bloglist As Collection = New Collection()
        Dim objItem As ContentData = New ContentData()

        Try
            Dim cContent As Content.EkContent = Me.EkContentRef
            ' The published version of the content supplies the post's body, dates and status. The
            ' metadata list read on the next line supplies the categories, pingback, tags and
            ' trackback values.
            objItem = GetContentById(id, ContentAPI.ContentResultType.Published)
            bloglist = cContent.GetBlogPostData(id)

            ' Extract out all the blog data
            If bloglist Is Nothing Then
                retBlogData = Nothing
            Else
                ' Each entry is a Collection keyed by "ObjectType", "MetaValue" and "MetaTypeID".
                ' Entries of any other object type are skipped. If two entries share a type, the
                ' later one overwrites the earlier.
                For Each colItem As Collection In bloglist
                    Select Case CInt(colItem("ObjectType"))
                        Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.Categories
                            ' Entities are decoded before splitting because "&#39;" and the others
                            ' end in ";", so splitting first would cut them apart.
                            ' "News;Tom&#39;s" becomes {"News", "Tom's"}, not {"News", "Tom&#39",
                            ' "s"}. Only these four entities are decoded, and "&amp;" stays as it
                            ' is.
                            Dim tmpCats As String() = Split(CStr(colItem("MetaValue")).Replace("&#39;", "'").Replace("&quot;", Chr(34)).Replace("&gt;", ">").Replace("&lt;", "<"), ";")
                            ' Categories holds one string per ";"-separated part, including empty
                            ' strings. For example, "News;" gives {"News", ""}.
                            retBlogData.Categories = tmpCats
                            retBlogData.CategoryID = CLng(colItem("MetaTypeID"))
                        Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.Pingback
                            ' GetBoolFromYesNo turns the stored yes/no text into the Boolean
                            ' Pingback flag, and the matching MetaTypeID is kept next to it.
                            retBlogData.Pingback = Jallavik.Cms.Common.EkFunctions.GetBoolFromYesNo(CStr(colItem("MetaValue")))
                            retBlogData.PingBackID = CLng(colItem("MetaTypeID"))
                        Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.Tags
                            retBlogData.Tags = CStr(colItem("MetaValue"))
                            retBlogData.TagsID = CLng(colItem("MetaTypeID"))
                        Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.TrackBackURL
                            retBlogData.TrackBackURL = CStr(colItem("MetaValue"))
                            retBlogData.TrackBackURLID = CLng(colItem("MetaTypeID"))
                    End Select
                Next
            End If

            ' Content fields are copied only when the content lookup gave a positive Id. Otherwise
            ' the result holds only the metadata fields filled above.
            If (objItem.Id > 0) Then
                retBlogData.Comment = objItem.Comment
                ' Comments come from a separate post-data lookup by the content Id, not from the
                ' content item itself.
                retBlogData.Comments = cContent.GetPostDataForBlogPost(objItem.Id).Comments
                retBlogData.ContentStatus = objItem.Status
                retBlogData.ContentType = CType(objItem.ContType, Common.EkEnumeration.CMSContentType)
                retBlogData.DateCreated = objItem.DateCreated
                retBlogData.DateModified = CDate(objItem.LastEditDate)
                retBlogData.DisplayDateCreated = objItem.DisplayDateCreated
                retBlogData.DisplayDateModified = objItem.DisplayLastEditDate
                retBlogData.DisplayEndDate = objItem.DisplayEndDate
                retBlogData.DisplayGoLiveDate = objItem.DisplayGoLive
                ' The start date mirrors go-live: the display start date and the parsed start date
                ' both come from the same GoLive values.
                retBlogData.DisplayStartDate = objItem.DisplayGoLive
                ' EndDate and GoLive are strings. They are parsed only when non-empty, because
                ' CDate on an empty string throws. When empty, the date fields keep their
                ' defaults.
                If objItem.EndDate <> "" Then
                    retBlogData.EndDate = CDate(objItem.EndDate)
                End If
                retBlogData.EndDateAction = CType(objItem.EndDateAction, Common.EkEnumeration.CMSEndDateAction)
                retBlogData.FolderId = objItem.FolderId
                If objItem.GoLive <> "" Then
                    retBlogData.GoLiveDate = CDate(objItem.GoLive)
                    retBlogData.StartDate = CDate(objItem.GoLive)
                End If
                retBlogData.Html = objItem.Html
                retBlogData.HyperLink = objItem.HyperLink
                retBlogData.Id = objItem.Id
                retBlogData.InheritedFrom = objItem.InheritedFrom
                retBlogData.IsInherited = objItem.IsInherited
                retBlogData.IsPrivate = objItem.IsPrivate
                retBlogData.Language = objItem.LanguageId
                retBlogData.LanguageDescription = objItem.LanguageDescription
                retBlogData.LastEditorFname = objItem.EditorFirstName
                retBlogData.LastEditorLname = objItem.EditorLastName
                retBlogData.QuickLink = objItem.Quicklink
                ' Status codes are compared after ToUpper, so "s" and "S" both map to IsApproved,
                ' and "o" gives IsCO. Any other code, including an empty one, maps to Unknown.
                Select Case objItem.Status.ToUpper()
                    Case "S"
                        retBlogData.Status = Common.EkEnumeration.ItemStatus.IsApproved
                    Case "D"
                        retBlogData.Status = Common.EkEnumeration.ItemStatus.IsCI2
                    Case "O"
                        retBlogData.Status = Common.EkEnumeration.ItemStatus.IsCO
                    Case "I"
                        retBlogData.Status = Common.EkEnumeration.ItemStatus.IsSubmitted
                    Case Else
                        retBlogData.Status = Common.EkEnumeration.ItemStatus.Unknown
                End Select
                retBlogData.Teaser = objItem.Teaser
                retBlogData.Title = objItem.Title
                retBlogData.UserId = objItem.UserId

                ' The XSLT settings and the field list are copied only when the content has an
                ' XmlConfiguration. Otherwise those fields keep their defaults.
                If Not (objItem.XmlConfiguration Is Nothing) Then
                    retBlogData.Xslt1 = objItem.XmlConfiguration.Xslt1
                    retBlogData.Xslt2 = objItem.XmlConfiguration.Xslt2
                    retBlogData.Xslt3 = objItem.XmlConfiguration.Xslt3
                    retBlogData.Xslt4 = objItem.XmlConfiguration.Xslt4
                    retBlogData.Xslt5 = objItem.XmlConfiguration.Xslt5
                    retBlogData.DefaultXslt = CInt(objItem.XmlConfiguration.DefaultXslt)
                    retBlogData.PackageDisplayXslt = objItem.XmlConfiguration.PackageDisplayXslt
                    retBlogData.FieldList = objItem.XmlConfiguration.FieldList
                End If
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return retBlogData
    End Function

    ''' <summary>
    ''' Get blank blogpostdata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' THIS FUNCTION IS USED FOR WEBSERVICES API.  IT IS NOT INTENDED TO BE USED FOR SERVER API
    ''' </remarks>
    Public Function GetBlankBlogPostData() As Jallavik.Cms.BlogPostData
        ' The result carries the metadata type IDs but no values. Categories is Nothing rather
        ' than an empty array, Pingback is False, and Tags and TrackBackURL are empty strings.
        Dim retBlogData As BlogPostData = New BlogPostData()
        Dim bloglist As Collection = New Collection()
        Dim tmpData As Collection

        Try
            bloglist = Me.EkContentRef.GetBlankBlogPostData()


            ' mark all arrays and collections appropriately
            retBlogData.Categories = Nothing
            retBlogData.Pingback = False
            retBlogData.Tags = ""
            retBlogData.TrackBackURL = ""

            ' Extract out all the blog data
            For Each tmpData In bloglist
                Select Case (CInt(tmpData("ObjectType")))
                    Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.Categories
                        retBlogData.CategoryID = CLng(tmpData("MetaTypeID"))
                    Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.Pingback
                        retBlogData.PingBackID = CLng(tmpData("MetaTypeID"))
                    Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.Tags
                        retBlogData.TagsID = CLng(tmpData("MetaTypeID"))
                    Case Jallavik.Cms.Common.EkConstants.MetadataObjectType.TrackBackURL
                        retBlogData.TrackBackURLID = CLng(tmpData("MetaTypeID"))
                End Select
            Next

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try


        Return retBlogData
    End Function

    ''' <summary>
    ''' Get blog roll
    ''' </summary>
    ''' <param name="blog_id"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' THIS FUNCTION IS USED FOR WEBSERVICES API.  IT IS NOT INTENDED TO BE USED FOR SERVER API
    ''' </remarks>
    Public Function BlogRoll(ByVal blog_id As Long) As Jallavik.Cms.BlogRoll
        ' The lookup result replaces this empty BlogRoll. The empty one is returned only if the
        ' lookup throws and ThrowException returns instead of throwing.
        Dim cBlogroll As Jallavik.Cms.BlogRoll = New Jallavik.Cms.BlogRoll()

        Try
            cBlogroll = Me.EkContentRef.BlogRoll(blog_id)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return cBlogroll
    End Function

    ''' <summary>
    ''' Get all blogs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' THIS FUNCTION IS USED FOR WEBSERVICES API.  IT IS NOT INTENDED TO BE USED FOR SERVER API
    ''' </remarks>
    Public Function GetAllBlogs() As Jallavik.Cms.FolderData()
        Try
            Dim idList() As Long
            Dim blogReturn() As FolderData
            Dim i As Integer

            idList = Me.EkContentRef.GetAllBlogs()
            ' ReDim to Length - 1 gives one slot per id, and an empty id list gives ReDim (-1), a
            ' zero-length array. For example, ids {5, 9} give a two-element array filled in the
            ' same order.
            ReDim blogReturn(idList.Length - 1)

            i = 0
            For i = 0 To idList.Length - 1
                ' Each folder is fetched on its own, so the number of folder lookups equals the
                ' number of blog ids.
                blogReturn(i) = Me.GetFolderById(idList(i))
            Next i

            Return blogReturn
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' This line is reached only if ThrowException returns without throwing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Add post
    ''' </summary>
    ''' <param name="blogID"></param>
    ''' <param name="PostContent"></param>
    ''' <param name="Categories"></param>
    ''' <param name="Pingback"></param>
    ''' <param name="Tags"></param>
    ''' <param name="TrackbackURL"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' THIS FUNCTION IS USED FOR WEBSERVICES API.  IT IS NOT INTENDED TO BE USED FOR SERVER API
    ''' </remarks>
    Public Function AddPost(ByVal blogID As Long, ByVal PostContent As ContentData, ByVal Categories() As String, ByVal Pingback As Boolean, ByVal Tags As String, ByVal TrackbackURL As String) As Long
        Dim cBlog As Blog
        Dim AddPostid As Long = 0

        Try
            ' The Blog object is bound to the current request's information, and it gets the
            ' target blog's Id before AddPost receives the post content and its metadata.
            cBlog = New Blog(Me.RequestInformationRef)
            cBlog.Id = blogID
            AddPostid = cBlog.AddPost(PostContent, Categories, Pingback, Tags, TrackbackURL)


        Catch ex As Exception
            EkException.ThrowException(ex)

        End Try

        ' The value stays 0 if AddPost threw and ThrowException returned. Otherwise it is the id
        ' that AddPost returned.
        Return AddPostid
    End Function

    ''' <summary>
    ''' Add blog
    ''' </summary>
    ''' <param name="FolderID"></param>
    ''' <param name="BlogName"></param>
    ''' <param name="BlogTitle"></param>
    ''' <param name="BlogDescription"></param>
    ''' <param name="Visibility"></param>
    ''' <param name="EnableComments"></param>
    ''' <param name="ModerateComments"></param>
    ''' <param name="RequireAuthentication"></param>
    ''' <param name="Categories"></param>
    ''' <param name="RollLinks"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' THIS FUNCTION IS USED FOR WEBSERVICES API.  IT IS NOT INTENDED TO BE USED FOR SERVER API
    ''' </remarks>
    Public Function AddBlog(ByVal FolderID As Long, ByVal BlogName As String, ByVal BlogTitle As String, ByVal BlogDescription As String, ByVal Visibility As Jallavik.Cms.Common.EkEnumeration.BlogVisibility, ByVal EnableComments As Boolean, ByVal ModerateComments As Boolean, ByVal RequireAuthentication As Boolean, ByVal Categories() As String, ByVal RollLinks As BlogRoll) As Long
        ' Passing an empty style sheet makes the full overload skip its style sheet block. The
        ' blog then keeps whatever StyleSheet and StyleSheetInherited values a new Blog starts
        ' with.
        Return Me.AddBlog(FolderID, BlogName, BlogTitle, BlogDescription, Visibility, EnableComments, ModerateComments, RequireAuthentication, Categories, RollLinks, "")
    End Function

    Public Function AddBlog(ByVal FolderID As Long, ByVal BlogName As String, ByVal BlogTitle As String, ByVal BlogDescription As String, ByVal Visibility As Jallavik.Cms.Common.EkEnumeration.BlogVisibility, ByVal EnableComments As Boolean, ByVal ModerateComments As Boolean, ByVal RequireAuthentication As Boolean, ByVal Categories() As String, ByVal RollLinks As BlogRoll, ByVal styleSheet As String) As Long
        Dim cBlog As Blog
        Dim BlogID As Long = 0

        Try
            cBlog = New Blog(Me.RequestInformationRef)
            cBlog.ParentId = FolderID
            cBlog.Name = BlogName
            cBlog.Title = BlogTitle
            cBlog.Description = BlogDescription
            cBlog.Visibility = Visibility
            cBlog.EnableComments = EnableComments
            cBlog.ModerateComments = ModerateComments
            cBlog.RequiresAuthentication = RequireAuthentication
            ' New blogs created here always inherit XML configuration, since neither overload
            ' takes a parameter for it.
            cBlog.XmlInherited = True
            cBlog.Categories = Categories
            cBlog.BlogRoll = RollLinks
            ' A non-empty style sheet is stored and inheritance is switched off together. Nothing
            ' and "" both leave these two properties untouched.
            If Not (String.IsNullOrEmpty(styleSheet)) Then
                cBlog.StyleSheet = styleSheet
                cBlog.StyleSheetInherited = False
            End If
            cBlog.Add()
            ' BlogID is read after Add() has run, and it stays 0 if Add threw and ThrowException
            ' returned.
            BlogID = cBlog.BlogID

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try


        Return BlogID
    End Function

    ''' <summary>
    ''' Update blog
    ''' </summary>
    ''' <param name="blog"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' THIS FUNCTION IS USED FOR WEBSERVICES API.  IT IS NOT INTENDED TO BE USED FOR SERVER API
    ''' </remarks>
    Public Function UpdateBlogProperties(ByVal blog As BlogData) As Boolean
        Dim cBlog As Blog
        Dim cRet As Boolean = True

        Try
            cBlog = New Blog(Me.RequestInformationRef)
            ' Every property is copied from the BlogData, including StyleSheet and
            ' StyleSheetInherited exactly as given, unlike AddBlog, which sets them only for a
            ' non-empty style sheet. The BlogData's BlogID becomes the Blog's Id.
            cBlog.ParentId = blog.ParentId
            cBlog.Id = blog.BlogID
            cBlog.Name = blog.Name
            cBlog.Title = blog.Title
            cBlog.Description = blog.Description
            cBlog.Visibility = blog.Visibility
            cBlog.EnableComments = blog.EnableComments
            cBlog.ModerateComments = blog.ModerateComments
            cBlog.RequiresAuthentication = blog.RequiresAuthentication
            cBlog.XmlInherited = blog.XmlInherited
            cBlog.Categories = blog.Categories
            cBlog.BlogRoll = blog.BlogRoll
            cBlog.TemplateInherited = blog.TemplateInherited
            cBlog.TaxonomyInheritedFrom = blog.TaxonomyInheritedFrom
            cBlog.TemplateFileName = blog.TemplateFileName
            cBlog.TemplateId = blog.TemplateId
            cBlog.FlagInherited = blog.FlagInherited
            cBlog.FlagInheritedFrom = blog.FlagInheritedFrom
            cBlog.FolderFlags = blog.FolderFlags
            cBlog.StyleSheet = blog.StyleSheet
            cBlog.StyleSheetInherited = blog.StyleSheetInherited
            cBlog.UpdateBlogProperties()

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' cRet is never changed after it is set to True, so the return value is True whenever this
        ' line is reached.
        Return cRet
    End Function

#End Region

    ''' <summary>
    ''' Stores the watch, then builds a confirmation block for a discussion board. The block has
    ''' navigation links, a subscribed or unsubscribed message, a link and a button to continue, and
    ''' a script that redirects after 5000 ms. CustomParams must hold DynamicGroupParam,
    ''' DynamicForumParam and DynamicThreadParam for group, forum and post targets, and whenever the
    ''' board is found, because their values are read without a null check.
    ''' </summary>
    Public Function AddWatchForUser(ByVal boardid As Long, ByVal urlpath As String, ByVal user_id As Long, ByVal target_id As Long, ByVal target_type As Common.EkEnumeration.CMSObjectTypes, ByVal watchtype As Common.EkEnumeration.NotificationType, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByVal addLinkTag As Boolean, Optional ByVal CustomParams As CustomAttributeList = Nothing) As String
        Dim watchstring As String = ""
        Dim displayurl As String = ""
        Dim cBoard As DiscussionBoard
        Dim sbHTML As New StringBuilder
        Try
            Dim cContent As Content.EkContent = Me.EkContentRef

            ' The watch is stored before the board lookup, so it is kept even when the board is
            ' not found and an empty string is returned.
            Me.AddWatch(target_id, target_type, user_id, 0, watchtype)
            cBoard = cContent.GetBoardbyID(CStr(boardid))
            Dim sSitePath As String
            ' All three cases pass the same list of names to geturlstring and differ only in the
            ' second array: empty for a group, {"topics", id} for a forum and {"posts", "", id}
            ' for a post. For example, a forum with target_id 42 passes {"topics", "42"}. Other
            ' target types leave watchstring and displayurl empty.
            Select Case target_type
                Case Common.EkEnumeration.CMSObjectTypes.CommunityGroup
                    watchstring = "board"
                    displayurl = geturlstring((New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "u", "tellara"}), (New String() {}), urlparams)
                Case Common.EkEnumeration.CMSObjectTypes.Forum
                    watchstring = "forum"
                    displayurl = geturlstring((New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "u", "tellara"}), (New String() {"topics", target_id.ToString}), urlparams)
                Case Common.EkEnumeration.CMSObjectTypes.Post
                    watchstring = "topic"
                    displayurl = geturlstring((New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "u", "tellara"}), (New String() {"posts", "", target_id.ToString}), urlparams)
            End Select

            sSitePath = Me.SitePath
            Dim sAppPath As String = Me.AppPath

            ' When there is no board, nothing is appended and the method returns an empty string.
            If Not (cBoard Is Nothing) Then
                ' The stylesheet link is added only when requested, and its href is the site path
                ' followed by the board's StyleSheet.
                If (addLinkTag) Then
                    sbHTML.Append("<link href=""" & sSitePath & cBoard.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If
                sbHTML.Append("<p class='navlinks'>").Append(Environment.NewLine)
                ' Decoding before encoding keeps an already-encoded URL from being encoded twice:
                ' both "a&amp;b" and "a&b" come out as "a&amp;b". urlpath is encoded as given,
                ' without that decode step.
                sbHTML.Append("   <a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(EkFunctions.HtmlEncode(EkFunctions.HtmlDecode(geturlstring((New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), "objectid", "objecttype", "page", "u", CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "tellara"}), (New String() {}), urlparams)))).Append(""">" & cBoard.Name & "</a>").Append(Environment.NewLine)
                ' &#187; is the right-pointing double angle quote that separates the board link
                ' from the current page label.
                sbHTML.Append("&#187;").Append(Environment.NewLine)
                ' This label and the table header below use the same "lbl sub unsub" message in
                ' the request's content language.
                sbHTML.Append("<a href='#' onclick='return false;'>" & Me.EkMsgRef.GetMessageForLanguage("lbl sub unsub", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                sbHTML.Append("</p>").Append(Environment.NewLine)
                sbHTML.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                sbHTML.Append("<tr>").Append(Environment.NewLine)
                sbHTML.Append("   <td class=""header1 ekHeader1"" colspan=""2"">" & Me.EkMsgRef.GetMessageForLanguage("lbl sub unsub", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(Environment.NewLine)
                sbHTML.Append("</tr>").Append(Environment.NewLine)
                sbHTML.Append("<tr>").Append(Environment.NewLine)
                sbHTML.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(Environment.NewLine)
                sbHTML.Append("   <td class=""post ekPost"">")
                ' IGOff shows the unsubscribed message, and every other watch type shows the
                ' subscription-added message. Either message is followed by watchstring, for
                ' example "forum".
                If watchtype = Common.EkEnumeration.NotificationType.IGOff Then
                    sbHTML.Append("<div class=""ek_subaddtop"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl you have been unsubscribed to this", Me.RequestInformationRef.ContentLanguage)).Append(" ").Append(watchstring).Append(".</div><br/>")
                    ' Both branches link to urlpath followed by displayurl, using the same
                    ' decode-then-encode handling as the board link above.
                    sbHTML.Append("<div class=""ek_subaddlink""><a href=""" & EkFunctions.HtmlEncode(urlpath) & EkFunctions.HtmlEncode(EkFunctions.HtmlDecode(displayurl)) & """>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl click proceed", Me.RequestInformationRef.ContentLanguage)).Append("</a></div>")
                Else
                    sbHTML.Append("<div class=""ek_subaddtop"">").Append(Me.EkMsgRef.GetMessageForLanguage("msg a subscription for this", Me.RequestInformationRef.ContentLanguage)).Append(" ").Append(watchstring).Append(" ").Append(Me.EkMsgRef.GetMessageForLanguage("msg has been added", Me.RequestInformationRef.ContentLanguage)).Append("</div><br/>")
                    sbHTML.Append("<div class=""ek_subaddlink""><a href=""" & EkFunctions.HtmlEncode(urlpath) & EkFunctions.HtmlEncode(EkFunctions.HtmlDecode(displayurl)) & """>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl click proceed", Me.RequestInformationRef.ContentLanguage)).Append("</a></div>")
                End If
                sbHTML.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                ' The redirect target is HTML-decoded and then passed through
                ' JavaScriptStringEncode, so quotes and backslashes cannot close the single-quoted
                ' script string. The 5000 ms delay gives the reader five seconds before the page
                ' leaves.
                sbHTML.Append("   setTimeout(function(){location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(urlpath & displayurl)) & "';},5000); ").Append(Environment.NewLine)
                sbHTML.Append("</script>").Append(Environment.NewLine)
                sbHTML.Append("</td>").Append(Environment.NewLine)
                sbHTML.Append("</tr>").Append(Environment.NewLine)
                sbHTML.Append("<tr>").Append(Environment.NewLine)
                ' Inside the onclick attribute the URL needs two layers, applied in this order:
                ' JavaScriptStringEncode for the script string, then HtmlEncode for the attribute.
                ' The browser's attribute decoding then gives back the escaped script text.
                sbHTML.Append("   <td class=""header1 ekHeader1"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value=""" & Me.EkMsgRef.GetMessageForLanguage("lbl proceed", Me.RequestInformationRef.ContentLanguage) & """ class=""pbutton"" onclick=""javascript:window.location.href='" & EkFunctions.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(urlpath & displayurl))) & "'; return false;"" /></td>").Append(Environment.NewLine)
                sbHTML.Append("</tr>").Append(Environment.NewLine)
                sbHTML.Append("</table>").Append(Environment.NewLine)
            Else
                sbHTML.Append("")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sbHTML.ToString
    End Function

    ''' <summary>
    ''' Stores a user watch with group id 0. Unlike the overload above, this one builds no HTML.
    ''' </summary>
    Public Sub AddWatchForUser(ByVal user_id As Long, ByVal target_id As Long, ByVal target_type As Common.EkEnumeration.CMSObjectTypes, ByVal watchtype As Common.EkEnumeration.NotificationType)
        Try
            Dim cContent As Content.EkContent = Me.EkContentRef

            Me.AddWatch(target_id, target_type, user_id, 0, watchtype)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up one watch by target, type, user and group. The empty ObjectWatch created here is
    ''' returned only if the lookup throws and ThrowException returns.
    ''' </summary>
    Public Function GetWatch(ByVal target_id As Long, ByVal target_type As Common.EkEnumeration.CMSObjectTypes, ByVal user_id As Long, ByVal group_id As Long) As ObjectWatch
        Dim retWatch As ObjectWatch = New ObjectWatch()

        Try
            retWatch = Me.EkContentRef.GetWatch(target_id, target_type, user_id, group_id)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return retWatch
    End Function

    ''' <summary>
    ''' Mirrors the user shortcut: the group id is passed and the user id is 0.
    ''' </summary>
    Public Sub AddWatchForGroup(ByVal group_id As Long, ByVal target_id As Long, ByVal target_type As Common.EkEnumeration.CMSObjectTypes, ByVal watchtype As Common.EkEnumeration.NotificationType)
        Try
            Dim cContent As Content.EkContent = Me.EkContentRef

            Me.AddWatch(target_id, target_type, 0, group_id, watchtype)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every watch method above reaches EkContentRef.AddWatch through this method. Each of them
    ''' passes either a user id or a group id, with 0 for the other.
    ''' </summary>
    Public Sub AddWatch(ByVal target_id As Long, ByVal target_type As Common.EkEnumeration.CMSObjectTypes, ByVal user_id As Long, ByVal group_id As Long, ByVal watchtype As Common.EkEnumeration.NotificationType)
        Try
            Me.EkContentRef.AddWatch(target_id, target_type, user_id, group_id, watchtype)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

End Class
