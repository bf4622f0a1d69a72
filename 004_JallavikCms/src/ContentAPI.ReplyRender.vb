#Region "Imports"

Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.IO
Imports System.Text
Imports System.Collections.Specialized
Imports System.Security.Permissions
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Workarea.Framework
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.BusinessObjects.Search.Lucene
Imports System.Linq
Imports Jallavik.Cms.Internal.Common

#End Region

Partial Public Class ContentAPI
    Inherits CommonApi

    ''' <summary>
    ''' Builds one HTML string for a forum thread: a command bar of icons and buttons, a header bar,
    ''' and a block of table rows for each visible reply. In the topic view it also repeats the
    ''' header bar at the bottom. The type argument picks the mode: an empty type is the full topic
    ''' page, "postreply" shows recent posts and "results" shows search hits with links back to
    ''' their topics. Almost every link is built by geturlstring from the dynamic group, forum and
    ''' thread parameter names read out of CustomParams.
    ''' </summary>
    Private Function _ReplyRender(ByVal m_Replies As Jallavik.Cms.Content.EkTasks, _
        ByVal scUniqueID As String, _
        ByVal type As String, _
        ByVal ipage As Integer, _
        ByVal ipagesize As Integer, _
        ByVal iTotalPages As Integer, _
        ByVal _topicID As Int64, _
        ByVal _urlpath As String, _
        ByVal _Board As DiscussionBoard, _
        ByVal security_data As PermissionData, _
        ByVal urlparams As System.Collections.Specialized.NameValueCollection, _
        ByRef CustomParams As CustomAttributeList, ByVal header As System.Web.UI.HtmlControls.HtmlHead) As String

        ' Result collects the page. topicContent holds the header bar with [title] and
        ' [EditTopicToken] markers, so the same markup can be filled in for the top bar and
        ' blanked for the bottom bar.
        Dim Result As New StringBuilder
        Dim topicContent As New StringBuilder
        ' Becomes True when the first forum, the board or the first topic of that forum is locked.
        ' Most reply, edit and post buttons below require it to be False unless the viewer is an
        ' admin.
        Dim callerIsNob As Boolean = False

        ' Starts as the forums the board carries. The first entry supplies the lock flags, the
        ' folder ID and the topics. It is later replaced by the board's full forum list when the
        ' move-thread list is built.
        Dim m_apiforums As DiscussionForum() = _Board.Forums
        Dim folderid As Int64 = 0
        Dim m_Topics As DiscussionTopic() = Nothing
        Dim currentCulture As System.Globalization.CultureInfo
        ' The content language is read as a numeric culture ID. If that conversion or the culture
        ' lookup throws, the fixed culture 1033 is used instead.
        Try
            currentCulture = New System.Globalization.CultureInfo(Convert.ToInt32(Me.ContentLanguage), False)
        Catch
            currentCulture = New System.Globalization.CultureInfo(1033, False)
        End Try
        Dim topicOwnerID As Long
        ' "Use Default" is the fallback value. UseDefaultProfileLink decides from it whether
        ' author names link to the built-in profile view or to a custom format string.
        Dim profileLink As String = "Use Default"
        Dim profileLinkTarget As String = "_self"
        Dim isUseDefaultProfileLink As Boolean = True
        Dim defaultDateTimeFormatinfo As New Globalization.DateTimeFormatInfo
        Dim currentDateTimeFormatinfo As New Globalization.DateTimeFormatInfo
        Dim themePath As String = ""
        ' The theme item is optional. When it is absent, an empty path goes to GetTheme.
        If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
            themePath = CStr(CustomParams.GetItemByName("theme").Value)
        End If

        Dim currentDateTimeInfo As System.Globalization.DateTimeFormatInfo = Globalization.DateTimeFormatInfo.CurrentInfo
        Dim contentDateTimeInfo As System.Globalization.DateTimeFormatInfo = currentCulture.DateTimeFormat

        ' The lookups that follow read m_Topics(0), so the board passed in is expected to carry a
        ' forum with at least one topic. The three lock flags are joined with Or, so all of them
        ' are evaluated.
        If (m_apiforums IsNot Nothing AndAlso m_apiforums.Length > 0) Then
            callerIsNob = m_apiforums(0).LockForum Or _Board.LockBoard Or m_apiforums(0).Topics(0).LockTopic
            folderid = m_apiforums(0).Id
            m_Topics = m_apiforums(0).Topics
        End If
        ' The owner of the first topic is treated as the topic starter. This ID gates edit links
        ' for non-zero member types, the topic delete button, and which reply rows are drawn.
        topicOwnerID = m_Topics(0).UserId

        Dim theme As String
        ' skinpath is read only for the attachment icon further down. It comes from the named
        ' theme when GetTheme returns text, otherwise from the board's style sheet folder,
        ' otherwise from the default themes folder under AppPath.
        theme = Me.GetTheme(themePath)
        Dim skinpath As String
        If (theme.Length > 0) Then
            skinpath = theme
        Else
            If (_Board.StyleSheet <> "") Then
                Try
                    ' Example: a style sheet at threadeddisc\themes\blue\style.css gives the
                    ' folder threadeddisc\themes\blue. That becomes threadeddisc/themes/blue/ and
                    ' is appended to SitePath.
                    theme = Path.GetDirectoryName(_Board.StyleSheet)
                    If theme.Length > 0 Then
                        theme = theme.Replace("\", "/")
                        theme &= "/"
                    End If
                    skinpath = SitePath & theme
                    ' A derived folder without /threadeddisc/themes/ in it is replaced by the
                    ' default folder. An empty folder gives SitePath alone, which also fails this
                    ' test. Any exception from the path call falls back the same way.
                    If (skinpath.IndexOf("/threadeddisc/themes/") = -1) Then
                        skinpath = AppPath & "/threadeddisc/themes/"
                    End If
                Catch ex As Exception
                    skinpath = AppPath & "/threadeddisc/themes/"
                End Try
            Else
                skinpath = AppPath & "/threadeddisc/themes/"
            End If
        End If
        If (CustomParams.GetItemByName("profilelink").DoesAtrributeExist = True) Then
            profileLink = CStr(CustomParams.GetItemByName("profilelink").Value)
        End If
        If (CustomParams.GetItemByName("profilelinktarget").DoesAtrributeExist = True) Then
            profileLinkTarget = CStr(CustomParams.GetItemByName("profilelinktarget").Value)
        End If

        ' Computed once here, this value decides the profile-link branch for every reply row.
        isUseDefaultProfileLink = Me.UseDefaultProfileLink(profileLink)

        ' The ektopheader anchor is the target of each post's back-to-top link in the footer rows.
        Result.Append("<a name=""ektopheader""></a>").Append(Environment.NewLine)
        Result.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
        Result.Append("<tr>").Append(Environment.NewLine)
        Result.Append("	<td align='right'>").Append(Environment.NewLine)
        Result.Append("<div class=""ekForumButtonWrapper"">").Append(Environment.NewLine)
        ' The subscription, feed, print and category icons appear only in the plain topic view,
        ' not for search results or recent posts. The subscription icon also needs a signed-in
        ' user.
        If type <> "results" And type <> "postreply" Then
            If UserId > 0 Then
                ' In the value list, the group parameter gets "notification", the forum parameter
                ' is left empty, objectid gets the topic ID and objecttype gets "topic". The names
                ' page, m and topicstarter are passed with no values.
                Result.Append("<a title=""" & EkMsgRef.GetMessageForLanguage("lbl sub unsub", Me.RequestInformationRef.ContentLanguage) & """ class=""imagelink ekForumIcon"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), "objectid", "objecttype", "page", "m", "topicstarter"}, New String() {"notification", "", _topicID.ToString(), "topic"}, urlparams)).Append("""><img align=""middle"" alt=""" & EkMsgRef.GetMessageForLanguage("lbl sub unsub", Me.RequestInformationRef.ContentLanguage) & """ src='" & Me.AppImgPath & "icon_email.gif'/></a>").Append(Environment.NewLine)
            End If

            Dim rssURL As StringBuilder = New StringBuilder()
            ' The feed URL uses &amp; separators because it is written into HTML attributes. The
            ' page argument carries the current URL path.
            rssURL.Append(AppPath).Append("threadeddisc/threadeddiscussionRSS.aspx?id=").Append(_topicID.ToString()).Append("&amp;type=topic&amp;fp=").Append(CustomParams.GetItemByName("DynamicForumParam").Value).Append("&amp;gp=").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("&amp;tp=").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("&amp;page=").Append(_urlpath)
            Result.Append("<a title=""" & EkMsgRef.GetMessageForLanguage("alt rss img", Me.RequestInformationRef.ContentLanguage) & """ class=""imagelink ekForumIcon"" href=""").Append(rssURL).Append("""><img align=""middle"" alt=""" & EkMsgRef.GetMessageForLanguage("alt rss img", Me.RequestInformationRef.ContentLanguage) & """ src='" & Me.AppImgPath & "feed-icon16x16.gif'/></a>").Append(Environment.NewLine)

            ' The same feed as an alternate link tag. It is written inline only when no page head
            ' is available.
            Dim rssLink As StringBuilder = New StringBuilder()
            rssLink.Append("<link rel=""alternate"" type=""application/atom+xml"" title=""").Append(EkMsgRef.GetMessageForLanguage("alt rss img", Me.RequestInformationRef.ContentLanguage)).Append(""" href=""").Append(rssURL).Append(""" />")

            Dim headLink As Web.UI.Control = New Web.UI.LiteralControl(rssLink.ToString())

            ' With a page head available, a script inserts the feed link into the head when the
            ' page loads. The URL has &amp; turned back into & because it lands in a JavaScript
            ' string, and the topic title is escaped for JavaScript.
            If Not header Is Nothing AndAlso Not header.Controls Is Nothing Then
                Result.Append("<script type=""text/javascript"">").Append(Environment.NewLine)
                Result.Append("var headNode = document.getElementsByTagName('head')[0];").Append(Environment.NewLine)
                Result.Append("var linkNode = document.createElement('link');").Append(Environment.NewLine)
                Result.Append("linkNode.type = 'application/atom+xml';").Append(Environment.NewLine)
                Result.Append("linkNode.rel = 'alternate';").Append(Environment.NewLine)
                Result.Append("linkNode.href = '").Append(rssURL.ToString().Replace("&amp;", "&")).Append("';").Append(Environment.NewLine)
                Result.Append("linkNode.title = '").Append(HttpUtility.JavaScriptStringEncode(m_Topics(0).Title)).Append("';").Append(Environment.NewLine)
                Result.Append("headNode.appendChild(linkNode);").Append(Environment.NewLine)
                Result.Append("</script>").Append(Environment.NewLine)

            Else
                Result.Append(rssLink)
            End If

            ' The print link opens in a window named _n. It passes the board ID, the group
            ' parameter set to "posts" and the thread parameter set to the topic ID.
            Result.Append("<a target=""_n"" title=""" & EkMsgRef.GetMessageForLanguage("lbl print", Me.RequestInformationRef.ContentLanguage) & """ class=""imagelink ekForumIcon"" href=""").Append(AppPath).Append("threadeddisc/print_thread.aspx?id=").Append(_Board.Id.ToString()).Append("&").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("=posts&").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("=").Append(_topicID.ToString()).Append("""><img align=""middle"" alt = """ & EkMsgRef.GetMessageForLanguage("lbl print", Me.RequestInformationRef.ContentLanguage) & """ src='" & Me.AppImgPath & "btn_print-nm.gif'/></a>").Append(Environment.NewLine)

            Dim querySeparator As String
            ' The separator is "&" when the current request URL already has a query string and "?"
            ' otherwise, including outside a request context. It joins category_mode onto the
            ' category-view link.
            If (EkFunctions.IsContextValid AndAlso System.Web.HttpContext.Current.Request.Url.ToString().IndexOf("?") > -1) Then
                querySeparator = "&"
            Else
                querySeparator = "?"
            End If

            ' The category-view icon appears only when the board folder has taxonomy. The first
            ' assigned category with a positive ID, if there is one, is added as __taxonomyid.
            ' With no such category the link carries category_mode alone.
            If (EkContentRef.TaxonomyExistsOnFolder(_Board.Id)) Then

                'Show Category Mode Icon:
                Dim taxonomyItems() As TaxonomyBaseData = Nothing
                taxonomyItems = EkContentRef.ReadAllAssignedCategory(_topicID)
                Dim taxonomyId As Long = 0
                If (Not (taxonomyItems Is Nothing)) AndAlso (taxonomyItems.Length > 0) Then
                    For Each entry As TaxonomyBaseData In taxonomyItems
                        If (entry.TaxonomyId > 0) Then
                            taxonomyId = entry.TaxonomyId
                            Exit For
                        End If
                    Next
                End If
                Dim taxonomyParam As String = ""
                If taxonomyId > 0 Then
                    taxonomyParam = "&__taxonomyid=" & taxonomyId
                End If
                Dim url As String = ""
                If (EkFunctions.IsContextValid) Then
                    url = System.Web.HttpContext.Current.Request.Url.ToString()
                End If
                Dim curTaxId As String = ""
                If (EkFunctions.IsContextValid) Then
                    curTaxId = System.Web.HttpContext.Current.Request.QueryString("__taxonomyid")
                End If
                ' Any __taxonomyid already in the current URL is removed so the link carries a
                ' single one. Example: page.aspx?__taxonomyid=5&x=1 splits into
                ' page.aspx?__taxonomyid=5 and x=1. The first part loses ?__taxonomyid=5, and the
                ' parts rejoin as page.aspx?x=1.
                If (curTaxId IsNot Nothing) Then
                    If curTaxId.Trim.Length > 0 Then
                        If (url.IndexOf("?__taxonomyid") > -1) Then
                            Dim arrURL() As String = System.Text.RegularExpressions.Regex.Split(url, "&")
                            url = ""
                            arrURL(0) = arrURL(0).Replace("?__taxonomyid=" & curTaxId, "")
                            For i As Integer = 0 To arrURL.Length - 1
                                url = url & arrURL(i)
                                If (i = 0) Then
                                    url = url & "?"
                                ElseIf (i < arrURL.Length - 1) Then
                                    url = url & "&"
                                End If
                            Next
                        Else
                            ' When the parameter is not first in the query, &__taxonomyid=5 is cut
                            ' out of the URL directly.
                            url = url.Replace("&__taxonomyid=" & curTaxId, "")
                        End If
                    End If
                End If
                ' Example: after stripping, page.aspx?x=1 with the separator & and category 9
                ' gives page.aspx?x=1&category_mode=1&__taxonomyid=9.
                Result.Append("<a title=""").Append(EkMsgRef.GetMessageForLanguage("lbl category view", Me.RequestInformationRef.ContentLanguage)).Append(""" class=""imagelink ekForumIcon"" href=""").Append(EkFunctions.HtmlEncode(url)).Append(querySeparator & "category_mode=1" & taxonomyParam & """><img align=""middle"" alt=""" & EkMsgRef.GetMessageForLanguage("lbl category view", Me.RequestInformationRef.ContentLanguage) & """ src='" & RequestInformationRef.AppImgPath & "branch_view.png'/></a>").Append(Environment.NewLine)
            End If
        End If

        ' In the topic view, admins always see the post-reply button. Others need the topic, forum
        ' and board unlocked, plus either a board that does not require authentication or
        ' IsReadOnlyLib permission. The values set the group parameter to "postmessage", the forum
        ' parameter to the folder ID and the thread parameter to the topic ID.
        If (type <> "results" And type <> "postreply" And (type <> "postreply" And (Me.IsAdmin Or (callerIsNob = False And (_Board.RequireAuthentication = False Or (security_data IsNot Nothing AndAlso security_data.IsReadOnlyLib)))))) Then
            Result.Append(vbTab).Append(vbTab).Append("<a class=""ekForumButton ekForumButtonPostReply"" title=""" & EkMsgRef.GetMessageForLanguage("btn add reply", Me.RequestInformationRef.ContentLanguage) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "topicstarter"}, New String() {"postmessage", folderid.ToString(), _topicID.ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("btn add reply", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
        End If
        Result.Append("</div>").Append(Environment.NewLine)
        Result.Append("	</td>").Append(Environment.NewLine)
        Result.Append("</tr>").Append(Environment.NewLine)

        Result.Append("<tr>").Append(Environment.NewLine)
        Result.Append("	<td align='right'>").Append(Environment.NewLine)
        Dim moveTreadCode As String = ""
        Result.Append("<div id=""move_thread"" class=""ekMoveThread"">")
        ' The move-thread list is shown to permission admins and to holders of CanAddToImageLib.
        ' It reloads every forum of the board and stores them on _Board, so the caller's board
        ' object now carries the full list. From here on, m_apiforums refers to that list, which
        ' the report-link check reads.
        If security_data.IsAdmin() OrElse security_data.CanAddToImageLib Then
            m_apiforums = Me.EkContentRef.GetForumsforBoard(_Board.Id)
            _Board.Forums = m_apiforums
            ' The dynamic parameter name defaults to boardid when the control sets none. The base
            ' URL lists the group, forum, thread, dynamic, g and t names with an empty value
            ' array.
            moveTreadCode = GetForumListCode("move", scUniqueID, _topicID, folderid, _Board, EkFunctions.HtmlEncode(_urlpath & geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), CStr(IIf(CustomParams.GetItemByName("dynamicparameter").DoesAtrributeExist, CustomParams.GetItemByName("dynamicparameter").Value, "boardid")), "g", "t"}, New String() {}, urlparams)), _Board.Id, CStr(IIf(CustomParams.GetItemByName("dynamicparameter").DoesAtrributeExist, CustomParams.GetItemByName("dynamicparameter").Value, "boardid")))
            ' The "move to" label is written only when GetForumListCode returned markup that is
            ' not blank.
            If (moveTreadCode.Trim.Length > 0) Then
                Result.Append("<span>" & EkMsgRef.GetMessageForLanguage("lbl move to", Me.RequestInformationRef.ContentLanguage)).Append("</span>").Append(moveTreadCode)
            End If
        End If
        Result.Append("</div>").Append(Environment.NewLine)
        Result.Append("	</td>").Append(Environment.NewLine)
        Result.Append("</tr>").Append(Environment.NewLine)

        Result.Append("</table>").Append(Environment.NewLine)

        Result.Append("").Append(Environment.NewLine)
        Result.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"" border=""0"">").Append(Environment.NewLine)

        Result.Append("<tr>").Append(Environment.NewLine)
        Result.Append("	<td colspan=""3"" style=""padding:0px"">").Append(Environment.NewLine)
        Result.Append("		<table border=""0"" cellpadding=""0"" cellspacing=""0"" class=""ekHeader1Reply header1"">").Append(Environment.NewLine)
        Result.Append("			<tr class=""header1"">").Append(Environment.NewLine)
        ' The header bar depends on type. The topic view gets the title, page navigation and the
        ' edit-topic link. "postreply" gets a recent-posts caption, and "results" gets a found or
        ' not-found caption.
        If (type = "") Then
            If Not (m_Topics Is Nothing) Then
                topicContent.Append("				<td class=""header1""><div>")


                ' CR LF pairs separate the lines of this bar. It is kept as text with markers
                ' until the title and edit link are known.
                topicContent.Append("<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=""100%"">" & Chr(13) & Chr(10))
                topicContent.Append("<tr>" & Chr(13) & Chr(10))
                topicContent.Append("	<td>[title]</td>" & Chr(13) & Chr(10))
                topicContent.Append("	<td  align=""right"">" & Chr(13) & Chr(10))
                topicContent.Append("		<div class=""pagenav"" align=""right"">" & Chr(13) & Chr(10))
                ' Page links are written only when the topic spans more than one page.
                If iTotalPages > 1 Then
                    topicContent.Append("			<table class=""tborder"" cellpadding=""3"" cellspacing=""1"" border=""0"">" & Chr(13) & Chr(10))
                    topicContent.Append("			<tr><td class=""alt2"">" & Chr(13) & Chr(10))

                    ' Pages are shown in blocks of five. An ipage of -1 is treated as the last
                    ' page. Example: ipage 7 of 12 gives block 2 (7 \ 5 + 1), covering pages 6 to
                    ' 10. ipage -1 of 12 uses page 12, which is block 3, pages 11 to 15 capped to
                    ' 12. ipage 10 has 10 Mod 5 = 0, so it is block 2, pages 6 to 10.
                    Dim currentPage As Integer = 1
                    Dim recordsPerPage As Integer = 5
                    Dim rangePage As Integer = CInt(IIf(ipage = -1, iTotalPages, ipage))
                    currentPage = CInt(IIf((rangePage Mod recordsPerPage > 0), (rangePage \ recordsPerPage + 1), (rangePage \ recordsPerPage)))
                    Dim pageMathLower As Integer
                    Dim pageMathHigher As Integer
                    pageMathLower = (recordsPerPage * (currentPage - 1)) + 1
                    pageMathHigher = recordsPerPage * currentPage
                    pageMathHigher = CInt(IIf(iTotalPages < pageMathHigher, iTotalPages, pageMathHigher))
                    ' The first-page link needs a block after the first and an ipage above 1, so
                    ' it is not written when ipage is -1.
                    If (pageMathLower > 1 AndAlso (ipage > 1)) Then
                        topicContent.Append("<a class=""ektopicpagelink"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "page", "objectid", "objecttype", "m", "topicstarter"}, New String() {"posts", "", _topicID.ToString(), ""}, urlparams)).Append(""" title=""Show page ").Append("1").Append(""">").Append(EkMsgRef.GetMessageForLanguage("lbl first forum page", Me.RequestInformationRef.ContentLanguage)).Append("</a>&nbsp;")
                    End If


                    ' Both the previous link and the << link point to the last page of the
                    ' preceding block, for example page 5 when pages 6 to 10 are shown. With ipage
                    ' -1 the test ipage > pageMathLower - 1 fails, so neither is written.
                    If (pageMathLower > 1 AndAlso (ipage > (pageMathLower - 1))) Then
                        topicContent.Append("<a class=""ektopicpagelink"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "page", "objectid", "objecttype", "m", "topicstarter"}, New String() {"posts", "", _topicID.ToString(), (pageMathLower - 1).ToString()}, urlparams)).Append(""" title=""Show page ").Append((pageMathLower - 1).ToString()).Append(""">").Append(EkMsgRef.GetMessageForLanguage("previous", Me.RequestInformationRef.ContentLanguage)).Append("</a>&nbsp;")
                    End If

                    If (pageMathLower > 1 AndAlso (ipage > (pageMathLower - 1))) Then
                        topicContent.Append("<a class=""ektopicpagelink"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "page", "objectid", "objecttype", "m", "topicstarter"}, New String() {"posts", "", _topicID.ToString(), (pageMathLower - 1).ToString()}, urlparams)).Append(""" title=""Show page ").Append((pageMathLower - 1).ToString()).Append(""">").Append("<<").Append("</a>&nbsp;")
                    End If

                    ' Each page of the block gets a link, and the one equal to ipage is styled as
                    ' selected. No link is selected when ipage is -1.
                    For pagenumbers = pageMathLower To pageMathHigher
                        topicContent.Append("<a class=""" & CStr(IIf(pagenumbers = ipage, "ektopicselectedpagelink", "ektopicpagelink")) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "page", "objectid", "objecttype", "m", "topicstarter"}, New String() {"posts", "", _topicID.ToString(), pagenumbers.ToString()}, urlparams)).Append(""" title=""Show page ").Append(pagenumbers).Append(""">" & pagenumbers & "</a>&nbsp;")
                    Next

                    ' The >> link and the next link point to the first page of the following
                    ' block, for example page 11 after pages 6 to 10 of 12. They appear only when
                    ' such a block exists.
                    If (iTotalPages > pageMathHigher) Then
                        topicContent.Append("<a class=""ektopicpagelink"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "page", "objectid", "objecttype", "m", "topicstarter"}, New String() {"posts", "", _topicID.ToString(), (pageMathHigher + 1).ToString()}, urlparams)).Append(""" title=""Show page ").Append((pageMathHigher + 1).ToString()).Append(""">").Append(">>").Append("</a>&nbsp;")
                    End If

                    If (iTotalPages > pageMathHigher) Then
                        topicContent.Append("<a class=""ektopicpagelink"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "page", "objectid", "objecttype", "m", "topicstarter"}, New String() {"posts", "", _topicID.ToString(), (pageMathHigher + 1).ToString()}, urlparams)).Append(""" title=""Show page ").Append((pageMathHigher + 1).ToString()).Append(""">").Append(EkMsgRef.GetMessageForLanguage("next", Me.RequestInformationRef.ContentLanguage)).Append("</a>&nbsp;")
                    End If

                    ' The last-page link needs ipage below the total and a later block. For ipage
                    ' -1 the block already ends at the last page, so the link is not written.
                    If (ipage < iTotalPages AndAlso (pageMathHigher < iTotalPages)) Then
                        topicContent.Append("<a class=""ektopicpagelink"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "page", "objectid", "objecttype", "m", "topicstarter"}, New String() {"posts", "", _topicID.ToString(), (iTotalPages).ToString()}, urlparams)).Append(""" title=""Show page ").Append((iTotalPages).ToString()).Append(""">").Append(EkMsgRef.GetMessageForLanguage("lbl last forum page", Me.RequestInformationRef.ContentLanguage)).Append("</a>&nbsp;")
                    End If


                    topicContent.Append("			</td></tr>" & Chr(13) & Chr(10))
                    topicContent.Append("			</table>" & Chr(13) & Chr(10))
                End If

                topicContent.Append("		</div>" & Chr(13) & Chr(10))

                ' Users of member type 0 get the edit-topic marker under the reply-button rules,
                ' except that the permission branch also needs CanEdit. Other member types must
                ' also own the topic. The marker becomes a link in the top bar and &nbsp; in the
                ' bottom bar.
                If Me.MemberType = 0 Then
                    If type <> "results" And type <> "postreply" And (type <> "postreply" And (Me.IsAdmin Or (callerIsNob = False And (_Board.RequireAuthentication = False Or (security_data IsNot Nothing AndAlso security_data.IsReadOnlyLib AndAlso security_data.CanEdit))))) Then
                        topicContent.Append("[EditTopicToken]")
                    End If
                Else
                    If type <> "results" And type <> "postreply" And (type <> "postreply" And (Me.IsAdmin Or (callerIsNob = False And (_Board.RequireAuthentication = False Or (security_data IsNot Nothing AndAlso security_data.IsReadOnlyLib AndAlso security_data.CanEdit)))) AndAlso topicOwnerID = Me.UserId) Then
                        'Edit Link waiting for verification
                        topicContent.Append("[EditTopicToken]")
                    End If
                End If

                topicContent.Append("	</td>" & Chr(13) & Chr(10))
                topicContent.Append("</tr>" & Chr(13) & Chr(10))
                topicContent.Append("</table>" & Chr(13) & Chr(10))
                topicContent.Append("</div>" & Chr(13) & Chr(10))
                topicContent.Append("</td>").Append(Environment.NewLine)


                ' The edit-topic link opens addedittopic.aspx in a 600 by 480 popup named
                ' EditTopicWindow and returns false to cancel the normal navigation. The href
                ' holds the same URL.
                Dim editTopicPath As StringBuilder = New StringBuilder()
                Dim editTopicHtml As StringBuilder = New StringBuilder()

                editTopicPath.Append(AppPath).Append("threadeddisc/addedittopic.aspx?id=").Append(_topicID.ToString()).Append("&action=edit&close=true")
                editTopicHtml.Append("&nbsp;<a class=""ekForumButton ekForumButtonEditPost"" title=""" & EkMsgRef.GetMessageForLanguage("edit topic msg", Me.RequestInformationRef.ContentLanguage) & """ onclick=""window.open('").Append(editTopicPath.ToString()).Append("', 'EditTopicWindow','location=0,status=0,scrollbars=1, width=600,height=480');return false;"" href=""").Append(editTopicPath.ToString()).Append(""">").Append(EkMsgRef.GetMessageForLanguage("edit topic msg", Me.RequestInformationRef.ContentLanguage)).Append("</a>").Append(Environment.NewLine)

                ' The top bar gets the HTML-encoded title of the first topic, and the marker
                ' becomes the edit link when one was allowed.
                Result.Append(Replace(Replace(topicContent.ToString, "[title]", EkFunctions.HtmlEncode(m_Topics(0).Title)), "[EditTopicToken]", editTopicHtml.ToString()))
            Else

                ' Without any topics, the header shows an empty cell and no page navigation.
                Result.Append("				<td class=""header1""><span></span></td>").Append(Environment.NewLine)
            End If

        ElseIf (type = "postreply") Then
            Result.Append("				<td class=""header1""><span>").Append(EkMsgRef.GetMessageForLanguage("ttl forum most recent posts", Me.RequestInformationRef.ContentLanguage)).Append("</span></td>").Append(Environment.NewLine)

        ElseIf (type = "results") Then
            ' The results caption depends only on whether any replies came back.
            If (m_Replies.Count = 0) Then
                Result.Append("				<td class=""header1""><span>").Append(EkMsgRef.GetMessageForLanguage("msg forum no results found", Me.RequestInformationRef.ContentLanguage)).Append("</span></td>").Append(Environment.NewLine)

            Else
                Result.Append("				<td class=""header1""><span>").Append(EkMsgRef.GetMessageForLanguage("generic results", Me.RequestInformationRef.ContentLanguage)).Append("</span></td>").Append(Environment.NewLine)
            End If

        End If

        Result.Append("			</tr>").Append(Environment.NewLine)
        Result.Append("		</table>").Append(Environment.NewLine)
        Result.Append("	</td>").Append(Environment.NewLine)
        Result.Append("</tr>").Append(Environment.NewLine)

        Result.Append("<tr class=""header2"">").Append(Environment.NewLine)
        ' In the topic view, a topic with status "I" shows a pending status line. Holders of
        ' CanAddToImageLib also get an approve button that sets the group parameter to
        ' "approvetopic" and the thread parameter to the topic ID.
        If type = "" And m_Topics(0).Status = "I" Then
            Result.Append("	<td colspan=""3"" class=""header2links ekHeader2Reply"">")
            Result.Append(Environment.NewLine)
            Result.Append(vbTab & vbTab & vbTab & vbTab & EkMsgRef.GetMessageForLanguage("generic status", Me.RequestInformationRef.ContentLanguage) & ": " & EkMsgRef.GetMessageForLanguage("lbl pending", Me.RequestInformationRef.ContentLanguage) & " &nbsp; ")

            If security_data.CanAddToImageLib Then
                Result.Append("<div class=""ekForumButtonWrapperLeft"">").Append(Environment.NewLine)
                Result.Append("<a class=""ekForumButton ekForumButtonApprove"" title=""" & EkMsgRef.GetMessageForLanguage("generic approve title", Me.RequestInformationRef.ContentLanguage) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "topicstarter"}, New String() {"approvetopic", "", m_Topics(0).Id.ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("caption approve post", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                Result.Append("</div>").Append(Environment.NewLine)
            End If
        Else
            Result.Append("	<td colspan=""3"" align=""right"" class=""header2links"">").Append(Environment.NewLine)
        End If
        Result.Append("	</td>").Append(Environment.NewLine)
        Result.Append("</tr>").Append(Environment.NewLine)

        ' m_Replies is read from index 1 through Count. Nothing is drawn when it is Nothing or
        ' empty, and the bottom bar then is not written either.
        If Not m_Replies Is Nothing AndAlso m_Replies.Count() > 0 Then
            For i = 1 To m_Replies.Count()
                ' A reply is drawn when its state is Closed, or when it is item 2 and the viewer
                ' owns the topic. It is also drawn when it awaits approval and the viewer is an
                ' admin, its author, or a holder of CanAddToImageLib. State holds text and is
                ' compared with the text of the enum value's GetHashCode.
                If (m_Replies.Item(i).State = EkEnumeration.TaskState.Closed.GetHashCode().ToString Or (UserId = topicOwnerID And i = 2)) Or (m_Replies.Item(i).State = EkEnumeration.TaskState.Awaiting_Approval.GetHashCode.ToString And (IsAdmin() Or UserId = m_Replies.Item(i).CreatedByUserID Or (security_data IsNot Nothing AndAlso security_data.CanAddToImageLib))) Then
                    ' Rows awaiting approval use the class postheaderpending instead of
                    ' postheader, on both the row and its header cells.
                    Dim statusRowClass As String = "postheader"
                    If (m_Replies.Item(i).State = EkEnumeration.TaskState.Awaiting_Approval.GetHashCode.ToString) Then
                        statusRowClass = "postheaderpending"
                    End If
                    ' In search results, each hit is preceded by a "Go to Topic" row whose link
                    ' sets the thread parameter to the reply's ContentID.
                    If type = "results" Then
                        Result.Append("<tr class=""header2"">").Append(Environment.NewLine)
                        Result.Append(" <td colspan=""3""><a href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "topicstarter"}, New String() {"posts", "", m_Replies.Item(i).ContentID.ToString()}, urlparams)).Append(""">" & "Go to Topic" & "</a></td>" & Environment.NewLine)
                        Result.Append("</tr>").Append(Environment.NewLine)
                    End If
                    Result.Append("<tr class=""").Append(statusRowClass)
                    Dim highLightRole As New UserAPI
                    ' The row gets the highlight class when the author belongs to any role listed
                    ' in HighlightedRoles. The name link below tests the same list again, through
                    ' a UserAPI instance.
                    If CType(CustomParams.GetItemByName("HighlightedRoles").Value, Integer()).Any(Function(r) Me.EkContentRef.IsARoleMember(r, m_Replies.Item(i).CreatedByUserID, False)) Then
                        Result.Append(" highlight")
                    End If
                    Result.Append(""">").Append(Environment.NewLine)

                    Result.Append("	").Append(Environment.NewLine)
                    Result.Append("	<td width=""140px"" colspan=""2"">")
                    ' In the topic view every post gets a post{TaskID} anchor. The last post on
                    ' the page also gets newpost, so a link can land on the newest reply.
                    If type = "" And i = m_Replies.Count Then
                        Result.Append("<a name=""post" & m_Replies.Item(i).TaskID.ToString() & """></a><a name=""newpost""></a>")
                        Result.Append(Environment.NewLine)
                    ElseIf type = "" Then
                        Result.Append("<a name=""post" & m_Replies.Item(i).TaskID.ToString() & """></a>")
                        Result.Append(Environment.NewLine)
                    Else
                        Result.Append(Environment.NewLine)
                    End If
                    ' A display name of anonymous, in any letter case, shows the localized
                    ' anonymous label. An author ID below 1 shows the stored name encoded and
                    ' unlinked. Any other author gets a profile link.
                    If (m_Replies.Item(i).CommentDisplayName.ToLower = "anonymous") Then
                        Result.Append(vbTab & vbTab & "<b>" & EkMsgRef.GetMessageForLanguage("lbl anon", Me.RequestInformationRef.ContentLanguage) & "</b>").Append(Environment.NewLine)
                    ElseIf (m_Replies.Item(i).CreatedByUserID < 1) Then 'anonymous user
                        Result.Append(vbTab & vbTab & "<b>" & EkFunctions.HtmlEncode(m_Replies.Item(i).CommentDisplayName) & "</b>").Append(Environment.NewLine)
                    Else
                        Result.Append(vbTab & vbTab & "<b><a")
                        Dim isRoleMember As Boolean = False
                        For Each roleId As Int32 In CType(CustomParams.GetItemByName("HighlightedRoles").Value, Integer())
                            If (highLightRole.IsARoleMember(roleId, m_Replies.Item(i).CreatedByUserID, False)) Then
                                isRoleMember = True
                                Exit For
                            End If
                        Next
                        If (isRoleMember) Then
                            Result.Append(" class=""highlightedUser""")
                        End If
                        Result.Append(" target=""" & profileLinkTarget & """ href=""") ' User profile link
                        ' With the default profile link, an enabled user alias for the reply's
                        ' language is used, prefixed with SitePath. Otherwise the built-in profile
                        ' view is linked, with the group parameter set to "profile" and u set to
                        ' the author ID.
                        If isUseDefaultProfileLink = True Then
                            Dim aliasSettings As Settings.UrlAliasing.DataObjects.AliasSettings = ObjectFactory.GetAliasSettingsManager(Me.RequestInformationRef).Get()
                            If (aliasSettings.IsAliasingEnabled And aliasSettings.IsUserAliasingEnabled) Then
                                Dim alias_ As Settings.UrlAliasing.DataObjects.AliasData = ObjectFactory.GetAliasManager(Me.RequestInformationRef).GetAlias(m_Replies.Item(i).CreatedByUserID, m_Replies.Item(i).ContentLanguage, EkEnumeration.TargetType.User)
                                If Not (alias_ Is Nothing) AndAlso alias_.Alias <> String.Empty Then
                                    ' profileLink is overwritten with the alias here. Later rows
                                    ' still take this branch because isUseDefaultProfileLink does
                                    ' not change, so the new value is never read as a format
                                    ' string.
                                    profileLink = alias_.Alias
                                    Result.Append(SitePath & profileLink)
                                Else
                                    ' A "?" is appended first and any leading "?" of the
                                    ' geturlstring result is trimmed, which leaves a single
                                    ' separator.
                                    Result.Append(EkFunctions.HtmlEncode(_urlpath)).Append("?").Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "u", CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "topicstarter"}, New String() {"profile", m_Replies.Item(i).CreatedByUserID.ToString()}, urlparams).TrimStart("?"c))
                                End If
                            Else
                                Result.Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "u", CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "page", "m", "topicstarter"}, New String() {"profile", m_Replies.Item(i).CreatedByUserID.ToString()}, urlparams))
                            End If

                        Else
                            ' A custom profile link is a format string whose {0} becomes the
                            ' author's user ID, so a value ending in uid={0} gives uid=42 for user
                            ' 42.
                            Result.Append(String.Format(profileLink, m_Replies.Item(i).CreatedByUserID.ToString()))
                        End If
                        Result.Append(""">" & EkFunctions.HtmlEncode(m_Replies.Item(i).CommentDisplayName) & "</a></b>").Append(Environment.NewLine)
                    End If
                    Result.Append("	</td>").Append(Environment.NewLine)
                    Result.Append("").Append(Environment.NewLine)
                    Result.Append("	<td width=""80%"">").Append(Environment.NewLine)
                    Result.Append("		<table cellspacing=""0"" cellpadding=""0"" width=""100%"">").Append(Environment.NewLine)
                    Result.Append("		<tr>").Append(Environment.NewLine)
                    Result.Append("			<td class=""").Append(statusRowClass).Append(""">").Append(Environment.NewLine)
                    Result.Append("				<b>").Append(EkMsgRef.GetMessageForLanguage("lbl posted", Me.RequestInformationRef.ContentLanguage)).Append(":</b> ").Append(Environment.NewLine)
                    ' The posting date is formatted by GetLongDatePattern.
                    Result.Append("				").Append(Me.GetLongDatePattern(m_Replies.Item(i).DateCreated))
                    Result.Append("			</td>").Append(Environment.NewLine)
                    Result.Append("			<td class=""").Append(statusRowClass).Append(""" align=""right"">").Append(Environment.NewLine)
                    Result.Append("<div class=""ekForumButtonWrapper"">").Append(Environment.NewLine)

                    Result.Append("				").Append(Environment.NewLine)
                    ' The per-post approve button needs a post awaiting approval, a position after
                    ' 2, and CanAddToImageLib. It passes "approvemessage", the TaskID as m, and
                    ' the current page when that page is positive.
                    If m_Replies.Item(i).State = EkEnumeration.TaskState.Awaiting_Approval.GetHashCode().ToString AndAlso m_Replies.Item(i).State <> EkEnumeration.TaskState.Closed AndAlso i > 2 AndAlso security_data.CanAddToImageLib Then
                        Result.Append("				<a class=""ekForumButton ekForumButtonApprove"" title=""" & EkMsgRef.GetMessageForLanguage("alt approve post", Me.RequestInformationRef.ContentLanguage) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "m", "page", CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype", "topicstarter"}, New String() {"approvemessage", m_Replies.Item(i).TaskID.ToString(), CStr(IIf(ipage > 0, ipage.ToString(), ""))}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("caption approve post", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                    End If

                    ' Outside recent posts, the edit button is shown to admins. When nothing is
                    ' locked, it is also shown to the signed-in author and to holders of
                    ' CanAddToImageLib. topicstarter is "true" only for item 2 on page 1, and tid
                    ' carries the topic ID.
                    If type <> "postreply" And (Me.IsAdmin Or (callerIsNob = False And ((Me.UserId = m_Replies.Item(i).CreatedByUserID And Me.UserId > 0) Or (security_data IsNot Nothing AndAlso security_data.CanAddToImageLib)))) Then
                        Result.Append("				<a class=""ekForumButton ekForumButtonEditPost"" title=""" & EkMsgRef.GetMessageForLanguage("alt edit post", Me.RequestInformationRef.ContentLanguage) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "m", "page", "topicstarter", "tid", CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "objectid", "objecttype"}, New String() {"postmessage", m_Replies.Item(i).TaskID.ToString(), CStr(IIf(ipage > 0, ipage.ToString(), "")), CStr(IIf(ipage = 1 And i = 2, "true", "")), _topicID.ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("generic edit title", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                    End If
                    ' The ordinary delete button is left out for item 2 on page 1, and for item 2
                    ' when ipage is -1 on a single-page topic. Otherwise it is offered in the
                    ' topic view from position 2 on, to the author, admins, or unlocked holders of
                    ' CanAddToImageLib.
                    If Not (i = 2 And ipage = 1) And Not (i = 2 And iTotalPages = 1 And ipage = -1) And (type = "" And (i > 1 And (Me.UserId = m_Replies.Item(i).CreatedByUserID Or Me.IsAdmin() Or (type <> "postreply" And callerIsNob = False And (security_data IsNot Nothing AndAlso security_data.CanAddToImageLib))))) Then 'Do not allow delete of Owner's post.
                        ' retPage is the page passed along with the delete. ipage -1 with 3 pages
                        ' gives 2 for item 2 and 3 for other items. Page 4 of 4 with exactly 2
                        ' replies, on item 2, gives 3. Any other page above 1 stays the same, and
                        ' page 1 gives an empty value.
                        Dim retPage As String = ""
                        If (iTotalPages > 1 And ipage = -1) Then
                            If (i = 2) Then
                                retPage = (iTotalPages - 1).ToString & ""
                            Else
                                retPage = iTotalPages.ToString & ""
                            End If
                        ElseIf ((ipage = iTotalPages) And (i = 2) And (m_Replies.Count = 2)) Then
                            retPage = (ipage - 1).ToString & ""
                        ElseIf ipage > 1 Then
                            retPage = ipage.ToString & ""
                        Else
                            retPage = ""
                        End If
                        ' A second check is made before the link is written. A signed-in user
                        ' passes as the post's author, as a holder of CanAddToImageLib together
                        ' with CanDelete, as a permission admin, or as the topic owner. Me.IsAdmin
                        ' passes whatever the user ID.
                        If Not Me.RequestInformationRef.UserId = 0 AndAlso ((Me.RequestInformationRef.UserId = m_Replies.Item(i).CreatedByUserID) OrElse ((security_data IsNot Nothing) AndAlso ((security_data.CanAddToImageLib AndAlso security_data.CanDelete) Or security_data.IsAdmin)) Or (topicOwnerID = UserId)) OrElse Me.IsAdmin() Then
                            Result.Append("	<a class=""ekForumButton ekForumButtonDeletePost"" title=""" & EkMsgRef.GetMessageForLanguage("alt del post", Me.RequestInformationRef.ContentLanguage) & """ onclick=""return confirm('").Append(EkMsgRef.GetMessageForLanguage("js del message", Me.RequestInformationRef.ContentLanguage)).Append("')"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "m", "page", CStr(CustomParams.GetItemByName("DynamicForumParam").Value), "objectid", "objecttype", CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "topicstarter"}, New String() {"postdelete", m_Replies.Item(i).TaskID.ToString(), retPage}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("generic delete title", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                        End If
                    ElseIf (i = 2 And ipage = 1 AndAlso Me.RequestInformationRef.UserId > 0) Then	' only allow the owners topic delete:
                        If (Me.RequestInformationRef.UserId = m_Replies.Item(i).CreatedByUserID) OrElse _
                            ((security_data IsNot Nothing) AndAlso (security_data.CanAddToImageLib Or security_data.IsAdmin)) Or ((Me.UserId = topicOwnerID)) Then
                            Result.Append("	<a class=""ekForumButton ekForumButtonDeleteTopic"" title=""" & EkMsgRef.GetMessageForLanguage("btn delete topic", Me.RequestInformationRef.ContentLanguage) & """ onclick=""return confirm('").Append(EkMsgRef.GetMessageForLanguage("js del topic", Me.RequestInformationRef.ContentLanguage)).Append("')"" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), "m", "page", "objectid", "objecttype", "topicstarter"}, New String() {"deletetopic", _topicID.ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("btn delete topic", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                        End If

                    End If
                    Result.Append("</div>").Append(Environment.NewLine)
                    Result.Append("			</td>").Append(Environment.NewLine)
                    Result.Append("		</tr>").Append(Environment.NewLine)
                    Result.Append("		</table>").Append(Environment.NewLine)
                    Result.Append("	</td>").Append(Environment.NewLine)
                    Result.Append("</tr>").Append(Environment.NewLine)
                    Result.Append("<tr class=""post"">").Append(Environment.NewLine)
                    Result.Append("	<td valign=""top"" class=""UserBox"" colspan='2'>").Append(Environment.NewLine)
                    ' The user box is skipped for search results and for authors who are anonymous
                    ' or have no positive UserInfo ID. Rank name, join date, post count, rank icon
                    ' and avatar each appear only when set.
                    If (type <> "results") Then
                        If (Not (m_Replies.Item(i).UserInfo Is Nothing) AndAlso (m_Replies.Item(i).UserInfo.Id > 0) And (m_Replies.Item(i).CommentDisplayName.ToLower() <> "anonymous")) Then
                            Result.Append("		")
                            If (Not (m_Replies.Item(i).UserInfo.Rank Is Nothing) AndAlso m_Replies.Item(i).UserInfo.Rank.Name.Trim.Length > 0) Then
                                Result.Append("").Append(EkMsgRef.GetMessageForLanguage("lbl user rank", Me.RequestInformationRef.ContentLanguage)).Append(": ").Append(m_Replies.Item(i).UserInfo.Rank.Name & "<br/>")
                            End If
                            If m_Replies.Item(i).UserInfo.DateCreated.Trim.Length > 0 Then
                                ' The join date is parsed in the content language. If parsing
                                ' gives no value, the stored text is shown as it is; otherwise
                                ' GetDatePattern formats the date.
                                Dim joinDate As Nullable(Of DateTime) = EkFunctions.ConvertDateTime(m_Replies.Item(i).UserInfo.DateCreated, Me.RequestInformationRef.ContentLanguage)
                                If (joinDate Is Nothing OrElse joinDate.HasValue = False) Then
                                    Result.Append(EkMsgRef.GetMessageForLanguage("lbl joined", Me.RequestInformationRef.ContentLanguage)).Append(": ").Append(m_Replies.Item(i).UserInfo.DateCreated & "<br/>")
                                Else
                                    Result.Append(EkMsgRef.GetMessageForLanguage("lbl joined", Me.RequestInformationRef.ContentLanguage)).Append(": ").Append(GetDatePattern(EkFunctions.ConvertDateTime(m_Replies.Item(i).UserInfo.DateCreated, Me.RequestInformationRef.ContentLanguage), False) & "<br/>")
                                End If
                            End If
                            ' A post count of 0 or more is shown, and any lower value is hidden.
                            If (Not (m_Replies.Item(i).UserInfo.Rank Is Nothing) AndAlso m_Replies.Item(i).UserInfo.Rank.Posts > -1) Then
                                Result.Append(EkMsgRef.GetMessageForLanguage("lbl posts", Me.RequestInformationRef.ContentLanguage)).Append(": " & m_Replies.Item(i).UserInfo.Rank.Posts.ToString() & "<br/>")
                            End If
                            If m_Replies.Item(i).UserInfo.Rank IsNot Nothing AndAlso m_Replies.Item(i).UserInfo.Rank.IconImage.Length > 0 Then
                                Result.Append("<img src=""" & m_Replies.Item(i).UserInfo.Rank.IconImage & """ border=""0"" />").Append(Environment.NewLine & "<br/><br/>")
                            Else
                                Result.Append("<br/>").Append(Environment.NewLine)
                            End If
                            If m_Replies.Item(i).UserInfo.Avatar.Length > 0 Then
                                Result.Append("<img src=""" & EkFunctions.HtmlEncode(m_Replies.Item(i).UserInfo.Avatar) & """ border=""0"" />").Append(Environment.NewLine & "<br/>")
                            Else
                                Result.Append("<br/>").Append(Environment.NewLine)
                            End If
                        End If
                    End If
                    Result.Append("	</td>").Append(Environment.NewLine)

                    Result.Append("	<td class=""message ekMessage"">").Append(Environment.NewLine)
                    ' The post body is written as stored, so its markup renders inside the message
                    ' cell.
                    Result.Append("		").Append(m_Replies.Item(i).Description).AppendLine("<br />")


                    'render attachments
                    If m_Replies.Item(i).FileAttachments IsNot Nothing AndAlso m_Replies.Item(i).FileAttachments.Length > 0 Then
                        Dim strAttachment As String = ""

                        ' Only attachments whose DoesExist is True are listed, each with the
                        ' skin's file icon, its encoded name and its size in bytes. The heading is
                        ' added only when at least one is listed.
                        For fa As Integer = 0 To (m_Replies.Item(i).FileAttachments.Length - 1)
                            If (m_Replies.Item(i).FileAttachments(fa).DoesExist = True) Then
                                strAttachment += "		<img border='0' src='" & skinpath & "icon_file.gif'> <a href=""" & EkFunctions.HtmlEncode(m_Replies.Item(i).FileAttachments(fa).Filepath) & """ target=""_blank"" class=""ekattachment"">" & EkFunctions.HtmlEncode(m_Replies.Item(i).FileAttachments(fa).Filename) & "</a> <span class='attachinfo'>(" & m_Replies.Item(i).FileAttachments(fa).FileSize.ToString() & " bytes)</span><br/>" & Environment.NewLine
                            End If
                        Next
                        If (strAttachment.Length > 0) Then
                            strAttachment = (Chr(9) & Chr(9) & "<span class=""ekattachments"">" & EkMsgRef.GetMessageForLanguage("lbl forum file attachments", Me.RequestInformationRef.ContentLanguage) & "</span><br/>" & Environment.NewLine & strAttachment) & Chr(9) & Chr(9) & "<br/>" & Environment.NewLine
                            Result.Append(strAttachment)
                        End If
                    End If

                    Result.Append("	</td>").Append(Environment.NewLine)
                    Result.Append("</tr>").Append(Environment.NewLine)
                    Result.Append("<tr class=""postfooter"">").Append(Environment.NewLine)
                    Result.Append("	<td class=""small"" colspan='2'>").Append(Environment.NewLine)
                    ' The back-to-top link puts the ektopheader fragment on the current raw URL,
                    ' or uses a bare fragment outside a request context.
                    If EkFunctions.IsContextValid() Then
                        Result.Append("		<a href=""" & EkFunctions.HtmlEncode(System.Web.HttpContext.Current.Request.RawUrl) & "#ektopheader"">" & EkMsgRef.GetMessageForLanguage("lbl backtotop", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                    Else
                        Result.Append("		<a href=""#ektopheader"">" & EkMsgRef.GetMessageForLanguage("lbl backtotop", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                    End If
                    Result.Append("	</td>").Append(Environment.NewLine)

                    Result.Append("	<td class=""postfooter"">").Append(Environment.NewLine)
                    Result.Append("		<table border=""0"" cellpadding=""0"" cellspacing=""0"" width=""100%"">").Append(Environment.NewLine)
                    Result.Append("		<tr>").Append(Environment.NewLine)
                    Result.Append("			<td>").Append(Environment.NewLine)
                    Result.Append("<div class=""ekForumButtonWrapperLeft"">").Append(Environment.NewLine)

                    ' Reply and quote need a Closed post in the topic view and the top reply
                    ' button's lock and permission test. A configured login redirect URL also lets
                    ' them show on boards that require authentication. Both pass the post's TaskID
                    ' as m.
                    If m_Replies.Item(i).State = EkEnumeration.TaskState.Closed.GetHashCode().ToString And (type <> "results" And type <> "postreply" And (type <> "postreply" And (Me.IsAdmin Or (callerIsNob = False And ((_Board.RequireAuthentication = False OrElse Me.RequestInformationRef.RedirectToLoginURL.Length <> 0) Or (security_data IsNot Nothing AndAlso security_data.IsReadOnlyLib)))))) Then
                        Result.Append("   		<a class=""ekForumButton ekForumButtonPostReply"" title=""" & EkMsgRef.GetMessageForLanguage("lbl post reply", Me.RequestInformationRef.ContentLanguage) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter"}, New String() {"postmessage", "", _topicID.ToString(), m_Replies.Item(i).TaskID.ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("lbl post reply", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                        Result.Append("   		<a class=""ekForumButton ekForumButtonQuotePost"" title=""" & EkMsgRef.GetMessageForLanguage("lbl quote reply", Me.RequestInformationRef.ContentLanguage) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter"}, New String() {"postquote", "", _topicID.ToString(), m_Replies.Item(i).TaskID.ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("caption quote", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                    End If
                    ' The private-message button is for admins or IsReadOnlyLib holders with a
                    ' positive caller ID, on posts by registered authors not named anonymous. It
                    ' passes "pmessage" and the author ID as u.
                    If (type <> "results" And type <> "postreply" And type <> "postreply" And (Me.IsAdmin Or (security_data IsNot Nothing AndAlso security_data.IsReadOnlyLib)) And Me.RequestInformationRef.CallerId > 0 And m_Replies.Item(i).CreatedByUserID > 0 And m_Replies.Item(i).CommentDisplayName.Trim.ToLower <> "anonymous") Then
                        Result.Append("           <a class=""ekForumButton ekForumButtonMessage"" title=""").Append(EkMsgRef.GetMessageForLanguage("btn forum message", Me.RequestInformationRef.ContentLanguage)).Append(""" href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter"}, New String() {"pmessage", "", "", "", CStr(m_Replies.Item(i).CreatedByUserID)}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("btn forum message caption", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                    End If
                    ' The report link needs at least one forum in m_apiforums, a configured SMTP
                    ' server, a logged-in permission set, and a Closed post in the topic view. It
                    ' passes the TaskID as m, and the page only when the page is above 1.
                    If m_apiforums.Length > 0 AndAlso Me.RequestInformationRef.SMTPServerName.Length > 0 Then
                        'Can send mail.
                        If (security_data IsNot Nothing AndAlso security_data.IsLoggedIn) And (type <> "results" And type <> "postreply" And m_Replies.Item(i).State = EkEnumeration.TaskState.Closed.GetHashCode().ToString()) Then
                            Result.Append("		    <a class=""ekForumButton ekForumButtonReport"" title=""" & EkMsgRef.GetMessageForLanguage("lbl report post", Me.RequestInformationRef.ContentLanguage) & """ href=""").Append(EkFunctions.HtmlEncode(_urlpath)).Append(geturlstring(New String() {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter"}, New String() {"reportmessage", "", "", m_Replies.Item(i).TaskID.ToString(), "", "", "", CStr(IIf(ipage > 1, ipage.ToString(), ""))}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("lbl report post", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                        End If
                    End If
                    Result.Append("</div>").Append(Environment.NewLine)
                    Result.Append("			</td>").Append(Environment.NewLine)
                    Result.Append("			<td align=""right""><span class='smallfont'>")
                    ' The poster's address text from CommentURI is shown only to admins and
                    ' holders of CanAddToImageLib.
                    If (Me.IsAdmin Or (security_data IsNot Nothing AndAlso security_data.CanAddToImageLib)) Then
                        Result.Append("<b>").Append(EkMsgRef.GetMessageForLanguage("lbl ip", Me.RequestInformationRef.ContentLanguage)).Append(":</b> ").Append(m_Replies.Item(i).CommentURI)
                    End If
                    Result.Append("</span></td>").Append(Environment.NewLine)
                    Result.Append("").Append(Environment.NewLine)
                    Result.Append("		</tr>").Append(Environment.NewLine)
                    Result.Append("		</table>").Append(Environment.NewLine)
                    Result.Append("	</td>").Append(Environment.NewLine)
                    Result.Append("</tr>").Append(Environment.NewLine)
                    Result.Append("<tr class=""postsep""><td colspan=""3"" style=""height:5px""></td></tr>").Append(Environment.NewLine)

                End If
            Next
            ' end for
            If type = "" Then
                ' In the topic view the header bar is repeated under the posts, after an
                ' ekbottomfooter anchor. Its title and edit markers become &nbsp;, so only the
                ' page navigation shows again.
                Result.Append("<tr>").Append(Environment.NewLine)
                Result.Append("	<td colspan=""3"" style=""padding:0px"">").Append(Environment.NewLine)
                Result.Append("<a name=""ekbottomfooter""></a>").Append(Environment.NewLine)
                Result.Append("		<table border=""0"" cellpadding=""0"" cellspacing=""0"" class=""ekHeader1Reply header1"">").Append(Environment.NewLine)
                Result.Append("			<tr class=""header1"">").Append(Environment.NewLine)
                Result.Append(Replace(Replace(topicContent.ToString, "[title]", "&nbsp;"), "[EditTopicToken]", "&nbsp;"))
                Result.Append("			</tr>").Append(Environment.NewLine)
                Result.Append("		</table>").Append(Environment.NewLine)
                Result.Append("	</td>").Append(Environment.NewLine)
                Result.Append("</tr>").Append(Environment.NewLine)
            End If
        End If
        Result.Append("</table>").Append(Environment.NewLine)

        Return Result.ToString

    End Function

End Class
