Option Explicit On

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "EkContent code moved from pvt_BlogGetPostsForBlog"
    'Blogs

    Private Function GetPostDataForBlog(ByVal blogid As Long, ByVal languageId As Integer) As BlogPostData()
        ' Delegates to the public pGetPostDataForBlog with the same arguments, so both entry
        ' points share one data path.
        Return pGetPostDataForBlog(blogid, languageId)
    End Function

    ''' <summary>
    ''' Fetches the posts named in postIdList through a new EkContentRW built from this request's
    ''' info. Any exception is handed to EkException.ThrowException; if that call returns normally,
    ''' the caller gets Nothing instead of an array.
    ''' </summary>
    Private Function GetPostData(ByVal postIdList As List(Of Long), ByVal languageId As Integer) As BlogPostData()
        Try
            Return New EkContentRW(Me.m_RequestInfo).GetBlogPosts(postIdList, languageId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads every post of the blog for the given language through a new EkContentRW. Failures
    ''' follow the same pattern as the other methods: ThrowException first, then Nothing if it
    ''' returns.
    ''' </summary>
    Public Function pGetPostDataForBlog(ByVal id As Long, ByVal languageId As Integer) As BlogPostData()
        Try
            Return New EkContentRW(Me.m_RequestInfo).GetPostDataForBlog(id, languageId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
#End Region

#Region "EkContent code moved from pvt_TallyCommentsForBlogPosts"

    ''' <summary>
    ''' Returns the Hashtable built by EkContentRW unchanged, so its key and value layout is set by
    ''' that data layer. On failure the result is Nothing, not an empty table.
    ''' </summary>
    Public Function TallyCommentsForBlogPosts(ByVal blog_id As Long) As Hashtable

        Dim RetHash As New Hashtable
        Try
            Return New EkContentRW(Me.m_RequestInfo).TallyCommentsForBlogPosts(blog_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function
#End Region

#Region "GetBlogRoll Overloads"
    ''' <summary>
    ''' Stamps the requested blog id onto the returned roll, so callers always see ID equal to the
    ''' blog they asked for. If the data layer returns Nothing, setting ID raises, and that goes to
    ''' ThrowException like any other failure.
    ''' </summary>
    Private Function p_GetBlogRoll(ByVal blog_id As Long) As BlogRoll
        Dim rollResponse As New BlogRoll
        Try
            Dim roll As BlogRoll = New EkContentRW(Me.m_RequestInfo).GetBlogRoll(blog_id)
            roll.ID = blog_id
            Return roll
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The new empty BlogRoll is returned only when p_GetBlogRoll raises out of its own handler.
    ''' When that handler returns Nothing, this method returns Nothing too.
    ''' </summary>
    Public Function BlogRoll(ByVal blog_id As Long) As BlogRoll
        Dim _blogRoll As BlogRoll = New BlogRoll
        Try
            _blogRoll = p_GetBlogRoll(blog_id)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return _blogRoll
    End Function

    ''' <summary>
    ''' Reads the month list already held on the BlogData, so no data access happens here.
    ''' </summary>
    Public Function GetBlogArchiveMonths(ByVal _Blog As Jallavik.Cms.BlogData, Optional ByVal MaxResults As Integer = 0) As Date()
        Return _Blog.PostMonths.ToArray
    End Function
    ''' <summary>
    ''' Like the month overload, this reads the years straight from the loaded BlogData.
    ''' </summary>
    Public Function GetBlogArchiveYears(ByVal _Blog As Jallavik.Cms.BlogData, Optional ByVal MaxResults As Integer = 0) As Date()
        Return _Blog.PostYears.ToArray
    End Function
    ''' <summary>
    ''' Passes language 0 to the two-argument overload; what 0 selects is decided by ContentRW.
    ''' </summary>
    Public Function GetBlogArchiveMonths(ByVal blogID As Long) As Date()
        Return GetBlogArchiveMonths(blogID, 0).ToArray
    End Function
    ''' <summary>
    ''' Goes through GetPostMonths. If the lookup fails and the handler returns, the caller gets an
    ''' empty array rather than Nothing.
    ''' </summary>
    Public Function GetBlogArchiveMonths(ByVal blogID As Long, ByVal LangID As Integer) As Date()
        Return GetPostMonths(blogID, LangID).ToArray
    End Function
    ''' <summary>
    ''' Passes language 0 to the two-argument year overload.
    ''' </summary>
    Public Function GetBlogArchiveYears(ByVal blogID As Long) As Date()
        Return GetBlogArchiveYears(blogID, 0).ToArray
    End Function
    Public Function GetBlogArchiveYears(ByVal blogID As Long, ByVal LangID As Integer) As Date()
        Return GetPostYears(blogID, LangID).ToArray
    End Function

    ''' <summary>
    ''' Copies the post dates already loaded on the BlogData into an array.
    ''' </summary>
    Private Function GetBlogPostDates(ByVal bBlog As BlogData) As Date()
        Return bBlog.PostDates.ToArray
    End Function
    ''' <summary>
    ''' _dates starts as an empty list so that a failed lookup whose handler returns still yields a
    ''' zero-length array.
    ''' </summary>
    Private Function GetBlogPostDates(ByVal blogID As Long, ByVal LangID As Integer) As Date()
        Dim _dates As New List(Of Date)
        Try
            _dates = ContentRW.GetBlogPostDates(blogID, LangID)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return _dates.ToArray
    End Function
    ''' <summary>
    ''' Seeded with an empty list so callers never get Nothing when ContentRW fails and
    ''' ThrowException returns. They get Nothing only if ContentRW itself returns Nothing.
    ''' </summary>
    Public Function GetPostYears(ByVal blogID As Long, ByVal LangID As Integer) As List(Of Date)
        Dim _dates As New List(Of Date)
        Try
            _dates = ContentRW.GetPostYears(blogID, LangID)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return _dates
    End Function
    ''' <summary>
    ''' Same pattern as GetPostYears, but asks ContentRW for the post months.
    ''' </summary>
    Public Function GetPostMonths(ByVal blogID As Long, ByVal LangID As Integer) As List(Of Date)
        Dim _dates As New List(Of Date)
        Try
            _dates = ContentRW.GetPostMonths(blogID, LangID)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return _dates
    End Function

    ' adds a blogroll link to the blog.
    Public Function AddBlogRollLink(ByVal blogId As Long, ByVal linkName As String, ByVal url As String, ByVal shortDescription As String, ByVal relationship As String) As Long
        ' Returns the value EkContentRW.AddBlogRollLink gives back. If the handler returns after a
        ' failure, the result is 0.
        Try
            Return New EkContentRW(Me.m_RequestInfo).AddBlogRollLink(blogId, linkName, url, shortDescription, relationship)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return 0
        End Try
    End Function

    ' adds a subject to the blog
    Public Sub AddBlogSubject(ByVal blogId As Long, ByVal Subject As String)
        ' contRW is constructed outside the Try, so a failure while building it is not routed
        ' through ThrowException.
        Dim contRW As EkContentRW = New EkContentRW(Me.m_RequestInfo)
        Try
            contRW.AddBlogSubject(blogId, Subject)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the blog from its folder path and then loads the roll by folder id. The result is
    ''' the empty BlogRoll whenever a failure's handler returns.
    ''' </summary>
    Public Function BlogRoll(ByVal Blog_Path As String) As BlogRoll
        Dim _blogRoll As BlogRoll = New BlogRoll
        Dim FolderId As Long = 0
        Dim MessageText As String = ""

        Try
            FolderId = Me.GetFolderID(Blog_Path)
            If MessageText <> "" Then
                Throw New System.Exception(MessageText & "->From BlogRoll")
            End If
            ' GetFolderID signals an unknown path with -1. Raising here sends the localized "blog
            ' not found" text, with the path in quotes, through the same handler below.
            If FolderId = -1 Then
                Throw New System.Exception(Me.GetMessage("blog not found") & " """ & Blog_Path & """")
            End If
            _blogRoll = p_GetBlogRoll(FolderId)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return _blogRoll
    End Function
    ''' <summary>
    ''' Stores a blog comment as an EkTask of type BlogPostComment tied to the post's content id.
    ''' The steps are: find the owning blog, check that comments are enabled, check authentication,
    ''' fill in the task, then AddTask. The return value is AddTask's result, or False when comments
    ''' are disabled.
    ''' </summary>
    Public Function AddCommentForPost(ByVal bcComment As BlogComment) As Boolean
        Dim _task As EkTask
        Dim Ret As Boolean = False
        Dim _moderate As Boolean = False
        Dim blg As BlogData = New BlogData

        Try
            'Find the folder
            blg = Me.GetBlogDataForPost(bcComment.PostID)

            ' A disabled blog is not an error: only an informational event-log entry is written,
            ' and False is returned without reaching the handler.
            If (Not blg.EnableComments) Then
                EkException.WriteToEventLog("Blog does not accept comments", EventLogEntryType.Information)
                Return False
            End If

            _moderate = blg.ModerateComments
            ' A CallerId of 0 counts as not logged in. The exception raised here is caught by this
            ' method's own Catch and passed to ThrowException.
            If (blg.RequiresAuthentication And m_RequestInfo.CallerId = 0) Then
                'Need to be logged in
                Throw New Exception("Must be logged in")
            End If
            '_task Assign to blog...
            _task = New EkTask(Me.m_RequestInfo)
            _task.ContentLanguage = Me.m_RequestInfo.ContentLanguage
            _task.ContentID = bcComment.PostID
            ' The task keeps its creation date as the string form of the comment's date.
            _task.DateCreated = CType(bcComment.DateCreated, String)
            _task.TaskTypeID = EkEnumeration.TaskType.BlogPostComment 'Blog comment
            _task.HostURL = m_RequestInfo.HostUrl

            'TFS 29259: Set the comment title as the content title (Subject) otherwise, no subject in the workarea.

            _task.ContentTitle = bcComment.Title

            ' Links the task back to the post page, for example SitePath "/site/" plus template
            ' "blog.aspx" and post 42 gives "/site/blog.aspx?id=42".
            _task.URLpath = m_RequestInfo.SitePath & blg.TemplateFileName & "?id=" & bcComment.PostID
            ' With moderation on, the task is created as PostedToLive with AssignToUserGroupID 0.
            ' Otherwise it starts as ResponseRequired.
            If (_moderate) Then
                _task.State = CType(EkEnumeration.TaskState.PostedToLive, String)
                _task.AssignToUserGroupID = 0
            Else
                _task.State = CType(EkEnumeration.TaskState.ResponseRequired, String)
            End If
            _task.Description = bcComment.Message
            _task.TaskTitle = bcComment.Title
            _task.ImpersonateUser = True

            'Added the below line to fix the issue with the blog comments coming from anonymous user 
            'getting saved with the username instead of displayname. 

            If (bcComment.UserID > 0) AndAlso (bcComment.UserID <> EkConstants.InternalAdmin) Then
                _task.AssignedByUserID = bcComment.UserID.ToString
            Else
                _task.AssignedByUserID = "999999999" ' Anonymous user.
            End If

            _task.CommentDisplayName = bcComment.DisplayName
            _task.CommentEmail = bcComment.Email
            _task.CommentURI = bcComment.URI
            ' Ret carries AddTask's result. The new TaskID is copied back into the BlogComment so
            ' the caller learns the stored comment's id.
            Ret = _task.AddTask()
            bcComment.ID = _task.TaskID
            'ACTUALLY NOT UPDATING A POST NOW, BUT CREATING A TASK, CAlled "COMMENT" REALLY
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Updates the display name, email and URI on an existing comment. If the handler returns after
    ''' a failure, the function falls through and yields Boolean's default, False.
    ''' </summary>
    Private Function UpdatePostComment(ByVal commentID As Long, ByVal DisplayName As String, ByVal Email As String, ByVal URI As String) As Boolean

        Try
            Return New EkContentRW(Me.m_RequestInfo).UpdatePostComment(commentID, DisplayName, Email, URI)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Finds a page's pingback endpoint: the X-Pingback header wins, otherwise the first link
    ''' element with rel="pingback" in the body. It returns "" when neither exists. There is no Try
    ''' here, so network errors reach the caller.
    ''' </summary>
    Private Function GetPingbackServer(ByVal pageURL As String) As String
        Dim pageReq As Net.WebRequest = Net.WebRequest.Create(pageURL)
        Using pageResp As Net.WebResponse = pageReq.GetResponse
            Dim server As String = pageResp.Headers("X-Pingback")
            If Not String.IsNullOrEmpty(server) Then Return server.Trim
            Using pageRead As New IO.StreamReader(pageResp.GetResponseStream)
                ' The pattern needs rel to come before href inside the tag. Group 1 is the href
                ' value with "&amp;" turned back into "&", e.g. "/xmlrpc.php?a=1&amp;b=2" becomes
                ' "/xmlrpc.php?a=1&b=2".
                Dim m As Match = Regex.Match(pageRead.ReadToEnd(), "<link\s[^>]*rel\s*=\s*[""']pingback[""'][^>]*href\s*=\s*[""']([^""']+)[""']", RegexOptions.IgnoreCase)
                If m.Success Then Return m.Groups(1).Value.Replace("&amp;", "&")
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Sends an XML-RPC pingback.ping whose first param is our post (blogURL) and whose second is
    ''' the linked page (pingURL). Every failure is absorbed, so one bad link never stops the
    ''' caller's loop.
    ''' </summary>
    Private Sub PingBack(ByVal pingURL As String, ByVal blogURL As String, ByVal BlogName As String)
        Try
            Dim objReq As System.Net.HttpWebRequest
            Dim objResp As System.Net.HttpWebResponse
            Dim objSP As IO.Stream
            Dim objRead As IO.StreamReader
            Dim objXML As Xml.XmlTextWriter

            ' An empty server means the target advertises no pingback endpoint, so nothing is
            ' posted.
            Dim serverURL As String = GetPingbackServer(pingURL)
            If serverURL = "" Then Exit Sub
            objReq = Net.WebRequest.Create(serverURL)
            objReq.Method = "POST"
            objReq.ContentType = "text/xml"
            objSP = objReq.GetRequestStream
            objXML = New Xml.XmlTextWriter(objSP, Encoding.UTF8)

            objXML.WriteStartDocument()
            objXML.WriteStartElement("methodCall")
            objXML.WriteElementString("methodName", "pingback.ping")
            objXML.WriteStartElement("params")
            objXML.WriteStartElement("param")
            objXML.WriteElementString("value", blogURL)
            objXML.WriteEndElement()
            objXML.WriteStartElement("param")
            objXML.WriteElementString("value", pingURL)
            objXML.WriteEndElement()
            objXML.WriteEndElement()
            objXML.WriteEndElement()
            ' Closing the writer ends the document and the request stream; the body must be
            ' complete before GetResponse sends the request.
            objXML.Close()

            ' The reply body is read fully and ignored. The Finally makes sure the response is
            ' closed even if reading fails.
            objResp = objReq.GetResponse
            Try
                objRead = New IO.StreamReader(objResp.GetResponseStream)
                objRead.ReadToEnd()
                objRead.Close()
            Finally
                objResp.Close()
            End Try
        Catch ex As Net.WebException
            ' A WebException from an HTTP error can still carry a response; closing it releases
            ' the connection. Any other exception is dropped silently.
            If ex.Response IsNot Nothing Then ex.Response.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Posts a form-encoded trackback with title and url fields. ASCII encoding suffices because
    ''' EscapeDataString only emits ASCII, e.g. BlogName "My Blog" becomes "title=My%20Blog".
    ''' </summary>
    Private Sub TrackBack(ByVal trackbackURL As String, ByVal blogURL As String, ByVal BlogName As String)
        Try
            Dim objReq As System.Net.HttpWebRequest
            Dim objResp As System.Net.HttpWebResponse
            Dim objSP As IO.Stream
            Dim objRead As IO.StreamReader
            Dim objEncoder As ASCIIEncoding
            Dim byteArray() As Byte
            Dim postData As String
            Dim postLength As Integer

            objEncoder = New ASCIIEncoding
            postData = "title=" & Uri.EscapeDataString(BlogName)
            postData += "&url=" & Uri.EscapeDataString(blogURL)
            byteArray = objEncoder.GetBytes(postData)
            postLength = byteArray.Length()

            objReq = Net.WebRequest.Create(trackbackURL)
            objReq.Method = "POST"
            objReq.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength must match the byte count written to the request stream below.
            objReq.ContentLength = postLength

            objSP = objReq.GetRequestStream
            objSP.Write(byteArray, 0, postLength)
            objSP.Close()

            objResp = objReq.GetResponse
            objRead = New IO.StreamReader(objResp.GetResponseStream)
            ' The trackback reply is read to the end but its content is not examined.
            Dim returnData As String = objRead.ReadToEnd()
            objRead.Close()
            objResp.Close()
        Catch ex As Net.WebException
            If ex.Response IsNot Nothing Then ex.Response.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Sends weblogUpdates.ping directly to pingURL, with no endpoint discovery. The blog name is
    ''' the first param and the blog URL the second; failures are absorbed as in PingBack.
    ''' </summary>
    Private Sub UpdateBlogSearchEngines(ByVal pingURL As String, ByVal blogURL As String, ByVal BlogName As String)

        Try
            Dim objReq As System.Net.HttpWebRequest
            Dim objResp As System.Net.HttpWebResponse
            Dim objSP As IO.Stream
            Dim objRead As IO.StreamReader
            Dim objXML As Xml.XmlTextWriter

            objReq = Net.WebRequest.Create(pingURL)
            objReq.Method = "POST"
            objReq.ContentType = "text/xml"
            objSP = objReq.GetRequestStream
            objXML = New Xml.XmlTextWriter(objSP, Encoding.UTF8)

            objXML.WriteStartDocument()
            objXML.WriteStartElement("methodCall")
            objXML.WriteElementString("methodName", "weblogUpdates.ping")
            objXML.WriteStartElement("params")
            objXML.WriteStartElement("param")
            objXML.WriteElementString("value", BlogName)
            objXML.WriteEndElement()
            objXML.WriteStartElement("param")
            objXML.WriteElementString("value", blogURL)
            objXML.WriteEndElement()
            objXML.WriteEndElement()
            objXML.WriteEndElement()
            objXML.Close()

            objResp = objReq.GetResponse
            objRead = New IO.StreamReader(objResp.GetResponseStream)
            objRead.ReadToEnd()
            objRead.Close()
            objResp.Close()
        Catch ex As Net.WebException
            If ex.Response IsNot Nothing Then ex.Response.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Scans the HTML for anchor href values, taking either a double-quoted value or an unquoted
    ''' run of non-space characters as group 1. Each link is pinged one after another on the calling
    ''' thread.
    ''' </summary>
    Public Sub PingLinks(ByVal HTML As String, ByVal blogURL As String, ByVal BlogName As String)
        Dim links As New ArrayList()
        Dim objReg As New Regex("<a.*?href\s*?=\s*?(?:""(?<1>[^""]*)""|(?<1>\S+))", RegexOptions.Compiled Or RegexOptions.IgnoreCase)

        Dim mc As Match = objReg.Match(HTML)

        While mc.Success
            Dim link As String = mc.Groups(1).ToString()
            ' IndexOf = 0 means the link starts with "http" in any case, so both http and https
            ' links qualify and relative links are skipped.
            If link.ToLower.IndexOf("http") = 0 Then
                PingBack(link, blogURL, BlogName)
            End If
            mc = mc.NextMatch()
        End While
    End Sub

    ''' <summary>
    ''' Splits the comma list and trims each entry. Only entries starting with "http" after
    ''' lowercasing get a trackback, so blank entries and other schemes are skipped.
    ''' </summary>
    Public Sub TrackLinks(ByVal TrackURLs As String, ByVal blogURL As String, ByVal BlogName As String)
        Dim links As Array = TrackURLs.Split(",")
        For i As Integer = 0 To links.Length - 1
            If links(i).Trim.ToLower.IndexOf("http") = 0 Then
                TrackBack(links(i).Trim, blogURL, BlogName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same filtering as TrackLinks, but each URL gets a weblogUpdates ping instead of a trackback.
    ''' </summary>
    Public Sub NotifyLinks(ByVal NotifyURLs As String, ByVal blogURL As String, ByVal BlogName As String)
        Dim links As Array = NotifyURLs.Split(",")
        For i As Integer = 0 To links.Length - 1
            If links(i).Trim.ToLower.IndexOf("http") = 0 Then
                UpdateBlogSearchEngines(links(i).Trim, blogURL, BlogName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the blog ids from the data layer's Collection into a Long array, reading each item as
    ''' Integer. An empty collection yields a zero-length array, because the upper bound becomes -1.
    ''' </summary>
    Public Function GetAllBlogs() As Long()
        Try
            Dim tmpBlogs As Collection = New EkContentRW(Me.m_RequestInfo).GetAllBlogs
            Dim blogs(tmpBlogs.Count - 1) As Long
            Dim i As Integer = 0
            For Each iId As Integer In tmpBlogs
                blogs(i) = iId
                i += 1
            Next
            Return blogs
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region " Discussions "

    ''' <summary>
    ''' Stores a discussion reply as an EkTask of type DiscussionReply and returns its TaskID. It
    ''' returns 0 when the topic is missing or the caller may not post.
    ''' </summary>
    Public Function AddDiscussionReply(ByVal TopicID As Long, ByVal Message As String, ByVal ForUserID As Long, ByVal ReplyToPost As Long, ByVal PostDate As Date, ByVal Approved As Boolean, ByVal Anonymous As Boolean, ByVal IPAddress As String, ByVal FileAttachments() As FileAttachment) As Long

        Dim topic As DiscussionBoard = Nothing
        Dim taskID As Long = 0
        Dim disc As Collection = Nothing
        Dim task As EkTask = Nothing
        Dim perms As Hashtable = Nothing

        Try
            ' GET THE TOPIC
            topic = Me.GetTopicbyIDForEdit(CStr(TopicID))
            perms = New Jallavik.Cms.Site.EkSite(Me.m_RequestInfo).GetPermissions(CLng(TopicID), CLng(0), "content")
            ' SEE IF CAN ADD REPLY
            disc = CanIv2_0(TopicID, "content")
            ' A reply is added only for an existing topic (Id > 0). Either the topic needs no
            ' authentication, or a positive ForUserID must hold the ReadOnlyLib permission on the
            ' topic.
            If ((topic.RequireAuthentication AndAlso ForUserID > 0 AndAlso CBool(perms("ReadOnlyLib") = True)) OrElse (Not topic.RequireAuthentication)) AndAlso topic.Id > 0 Then
                'ADD A TASK WITH THE Message AS THE DESCRIPTION
                task = New EkTask(Me.m_RequestInfo)
                ' A positive request language is used; otherwise the site's default content
                ' language fills both language fields.
                If (m_RequestInfo.ContentLanguage > 0) Then
                    task.ContentLanguage = m_RequestInfo.ContentLanguage
                    task.LanguageID = m_RequestInfo.ContentLanguage
                Else
                    task.ContentLanguage = m_RequestInfo.DefaultContentLanguage
                    task.LanguageID = m_RequestInfo.DefaultContentLanguage
                End If
                ' The title reads "board : forum : topic title", which relies on the first forum
                ' and its first topic being loaded.
                task.ContentTitle = topic.Name & " : " & topic.Forums(0).Name & " : " & topic.Forums(0).Topics(0).Title
                task.ContentID = TopicID
                task.AssignedByUserID = ForUserID.ToString
                task.CreatedByUserID = ForUserID
                ' The date is stored as long date plus long time text, so its format follows the
                ' current thread's culture.
                task.DateCreated = PostDate.ToLongDateString & " " & PostDate.ToLongTimeString
                task.TaskTypeID = CType(EkEnumeration.TaskType.DiscussionReply, Int32)

                'Set task status
                If (topic.Forums(0).ModerateComments AndAlso (CBool(perms("AddToImageLib") = False) AndAlso CBool(disc("IsAdmin") = False))) Then
                    task.State = CType(EkEnumeration.TaskState.PostedToLive, String)
                    If (ReplyToPost = 0) Then
                        task.ParentID = -1
                    Else
                        task.ParentID = ReplyToPost * -1
                    End If
                Else
                    task.State = CType(EkEnumeration.TaskState.ResponseRequired, String)
                    task.ParentID = ReplyToPost
                End If
                task.URLpath = topic.TemplateFileName
                task.HostURL = m_RequestInfo.HostUrl
                ' The message is first stripped of tags outside topic.AcceptedHTML, then passed
                ' through the board's word replacement.
                task.Description = ReplaceWordsForBoardReplies(RemoveDisallowedTagsFromDiscussionReply(Message, topic.AcceptedHTML), topic.Id)
                task.TaskTitle = "TopicReply"
                task.ImpersonateUser = True
                If (Anonymous) Then
                    task.CommentDisplayName = "Anonymous"
                Else
                    task.CommentDisplayName = ""
                End If
                task.CommentEmail = ""
                ' CommentURI carries the poster's IP address for discussion replies.
                task.CommentURI = IPAddress
                task.FileAttachments = FileAttachments 'TFS 28465 
                task.AddTask()

                taskID = task.TaskID
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return taskID
    End Function

    ''' <summary>
    ''' Removes every tag whose name is not in the comma-separated allowedhtml. Matches are handled
    ''' last to first, so removing one tag never shifts the stored index of an earlier one. The text
    ''' checked starts after "&lt;" and keeps "&gt;", e.g. "&lt;B class=x&gt;" is checked as "b
    ''' class=x&gt;".
    ''' </summary>
    Public Function RemoveDisallowedTagsFromDiscussionReply(ByVal stext As String, ByVal allowedhtml As String) As String
        Dim strAllowedTags() As String = allowedhtml.Split(",")
        'strip tags not in comma delimited string (allowed)
        Dim rop As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Dim mc As MatchCollection = Regex.Matches(stext, "<.*?>", rop)
        Dim tag As String
        For i As Integer = mc.Count - 1 To 0 Step -1
            If (mc(i).Length > 0) Then
                tag = (stext.Substring(mc(i).Index + 1, mc(i).Length - 1)).Trim.ToLower
                If Not (IsValidTag(tag, strAllowedTags)) Then
                    stext = stext.Remove(mc(i).Index, mc(i).Length)
                End If
            End If
        Next
        Return (stext)
    End Function
    ''' <summary>
    ''' Rejects any tag mentioning javascript or vbscript, or carrying an on... event attribute.
    ''' Otherwise it cuts the name at the first space, "&gt;", "/" or tab from index 1 and drops a
    ''' leading "/". For example "/p&gt;" gives "p" and "br/&gt;" gives "br". Allowed entries are
    ''' compared exactly, so they must be lowercase with no surrounding spaces to match.
    ''' </summary>
    Private Function IsValidTag(ByVal tag As String, ByVal AllowedTags() As String) As Boolean

        If (tag.IndexOf("javascript") >= 0) Then Return False
        If (tag.IndexOf("vbscript") >= 0) Then Return False
        ' Catches event handlers such as onclick= or onload = that follow whitespace, a slash, a
        ' quote or a backtick.
        If Regex.IsMatch(tag, "[\s/""'`]on[a-z]+\s*=", RegexOptions.IgnoreCase) Then Return False

        ' Now extract the tag name
        Dim tags() As Char = {" "c, ">"c, "/"c, CType(vbTab, Char)}
        Dim pos As Integer = tag.IndexOfAny(tags, 1)
        Dim tagname As String
        If pos > 0 Then tagname = tag.Substring(0, pos) Else tagname = tag

        ' If the first non-whitespace char is a /
        If tagname(0) = "/"c Then tagname = tagname.Substring(1) ' strip it off

        For Each validTag As String In AllowedTags
            If tagname = validTag Then Return True ' This one is ok!
        Next

        Return False ' Invalid element

    End Function

    ''' <summary>
    ''' Marks the topic's content as status "A", then loads its replies. When exactly two come back,
    ''' the entry at index 2 gets ParentID -2 and state Posted. Forum and topic statistics are then
    ''' rebuilt through UpdateBoardStats.
    ''' </summary>
    Public Sub ApproveTopic(ByVal topicID As Long)
        Dim dParams As Collection = New Collection
        Dim contRW As EkContentRW = New EkContentRW(m_RequestInfo)
        Dim tasks As EkTasks = New EkTasks(RequestInformation)
        Dim task As EkTask = New EkTask(RequestInformation)
        Dim total As Int32 = 0
        Try
            dParams.Add(topicID, "ContentID")
            dParams.Add("", "UserID")
            dParams.Add("A", "ContentStatus")
            contRW.MultiProcessed = False
            contRW.SetContentState(dParams, Nothing)

            tasks = task.GetTopicReplies(topicID, 0, 1, 0, 1, total, True)

            If (tasks.Count = 2) Then
                tasks(2).ParentID = -2
                ' The state is stored as the text of Posted's numeric value.
                tasks(2).State = CType(CType(EkEnumeration.TaskState.Posted, Int32).GetHashCode(), String)
                tasks(2).UpdateTask()
            End If
            UpdateBoardStats(topicID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike most methods here, this logs the exception and rethrows the original with Throw, so
    ''' the caller always sees the failure.
    ''' </summary>
    Public Sub UpdateForumStats(ByVal forumID As Long)
        Dim contRW As EkContentRW = New EkContentRW(Me.m_RequestInfo)
        Try
            contRW.UpdateForumStats(forumID)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds a topic's last-post and reply counts, and for approved topics the forum's counts,
    ''' from GetLatestReplyForTopic. That array holds the reply id, date, user id, user name, reply
    ''' count, forum topic count and forum message count in slots 0 to 6.
    ''' </summary>
    Public Sub UpdateBoardStats(ByVal topicid As Long)
        Dim contRW As EkContentRW
        Dim topic As DiscussionBoard = New DiscussionBoard
        Dim latestReply As EkTask = New EkTask(Me.m_RequestInfo)
        Dim latestReplyInfo() As String = CType(Array.CreateInstance(GetType(String), 0), String())
        Dim replyDelta As Integer
        Try
            contRW = New EkContentRW(Me.m_RequestInfo)
            latestReplyInfo = contRW.GetLatestReplyForTopic(topicid)
            ' The latest-reply fields are filled only when the first slot holds an id; otherwise
            ' latestReply keeps its defaults.
            If (latestReplyInfo(0) IsNot Nothing AndAlso latestReplyInfo(0).Length > 0) Then
                latestReply.TaskID = System.Convert.ToInt64(latestReplyInfo(0))
                latestReply.DateCreated = CType(Convert.ToDateTime(latestReplyInfo(1)), String)

                ' TryParse leaves CreatedByUserID at 0 when the user id text is not a number.
                System.Int64.TryParse(latestReplyInfo(2), latestReply.CreatedByUserID)
                latestReply.CreatedByUser = latestReplyInfo(3)
            End If
            topic = Me.GetTopicbyID(CStr(topicid), True)


            topic.Forums(0).Topics(0).LastMessageID = latestReply.TaskID

            If (latestReplyInfo(0) IsNot Nothing) Then
                topic.Forums(0).Topics(0).LastPostedDate = Convert.ToDateTime(latestReply.DateCreated)
            End If

            replyDelta = topic.Forums(0).Topics(0).Replies - System.Convert.ToInt32(latestReplyInfo(4))
            ' The stored reply count is replaced outright by the count from the data layer rather
            ' than adjusted.
            topic.Forums(0).Topics(0).Replies = System.Convert.ToInt32(latestReplyInfo(4))
            contRW.UpdateDiscussionTopic(topic.Forums(0).Topics(0), True)
            ' Only an approved topic ("A") updates its forum. The forum's last-post fields move to
            ' this topic when its reply is newer, or when this topic already was the forum's last
            ' topic.
            If topic.Forums(0).Topics(0).Status = "A" Then ' Need to update Forum
                If (latestReplyInfo(0) IsNot Nothing AndAlso _
                    ((topic.Forums(0).LastPosted < Convert.ToDateTime(latestReply.DateCreated)) Or (topic.Forums(0).LastTopicID = topicid))) Then
                    'this topic is now  the topic with the last posted message
                    topic.Forums(0).LastTopicID = topicid
                    topic.Forums(0).LastMessageID = latestReply.TaskID
                    topic.Forums(0).LastPosted = Convert.ToDateTime(latestReply.DateCreated)
                    topic.Forums(0).LastUserID = Convert.ToInt64(latestReply.CreatedByUserID)
                    topic.Forums(0).LastUsername = latestReply.CreatedByUser
                End If
                topic.Forums(0).NumberofTopics = Convert.ToInt32(latestReplyInfo(5))
                ' Posts exclude topics, e.g. a message total of 40 with 12 topics gives
                ' NumberofPosts 28.
                topic.Forums(0).NumberofPosts = Convert.ToInt32(latestReplyInfo(6)) - Convert.ToInt32(latestReplyInfo(5))
                contRW.UpdateForum(topic.Forums(0), True)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a board as a content folder. Ids of 0 or below are ignored without error.
    ''' </summary>
    Public Sub DeleteBoard(ByVal boardID As Long)
        Dim contParams As Collection = New Collection

        Try
            If (boardID > 0) Then
                contParams.Add(boardID, "folderID")
                DeleteContentFolderv2_0(contParams)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            contParams = Nothing
        End Try
    End Sub

#End Region

End Class
