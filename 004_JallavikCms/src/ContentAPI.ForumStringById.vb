Imports System.Text
Imports Jallavik.Cms.Common

Partial Public Class ContentAPI
    Inherits CommonApi
#Region "ForumsString"
    ''' <summary>
    ''' Renders one forum's topic page as HTML: breadcrumbs, a command bar, a sortable topic table
    ''' for the requested page, and page navigation. The forum and its current page of topics come
    ''' from GetForumbyID, driven by CurrentPage, ipagesize and orderby. A forumid of 0 or less, or
    ''' a null board, returns an empty string.
    ''' </summary>
    Public Function GetForumStringbyID(ByVal forumid As Long, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByVal CurrentPage As Integer, ByVal orderby As String, ByVal ipagesize As Integer, ByRef CustomParams As CustomAttributeList, ByVal EnableThreadRating As Boolean, ByVal header As System.Web.UI.HtmlControls.HtmlHead, ByVal LanguageId As Integer) As String
        Dim board As New Jallavik.Cms.DiscussionBoard
        Dim forums() As Jallavik.Cms.DiscussionForum
        Dim sb As New System.Text.StringBuilder
        Dim permissions As New System.Collections.Hashtable
        Dim IsAdmin = False
        Dim totalPages As Integer = 1
        Dim bAddLinkTag As Boolean = True
        ' Date.MaxValue means "no known last login". No LastPostedDate can be later, so while this
        ' value stays in place no topic is marked new.
        Dim last_post_date As DateTime = Date.MaxValue
        Dim profileLink As String = "Use Default"
        Dim profileLinkTarget As String = "_self"
        Dim bUseDefaultProfileLink As Boolean = True
        Dim isOnGroup As Boolean = False
        Dim hasAccessToGroup As Boolean = False
        Dim eventID As Long = -1
        Dim strTopicIconPath As String
        Dim strTheme As String
        'Get the date this user last logged-in, so we can calculate which post is "new".
        If (((RequestInformationRef.UserId) > 0)) Then
            ' A missing or unparsable last_login_date cookie makes Convert.ToDateTime throw, which
            ' leaves the MaxValue cut-off in place.
            Try
                last_post_date = System.Convert.ToDateTime(Me.GetCookieValue("last_login_date"))
            Catch ex As Exception
                last_post_date = Date.MaxValue
            End Try
        End If
        Try
            If CustomParams.GetItemByName("profilelink").DoesAtrributeExist Then
                profileLink = CType(CustomParams.GetItemByName("profilelink").Value, String)
            End If
            If CustomParams.GetItemByName("profilelinktarget").DoesAtrributeExist Then
                profileLinkTarget = CType(CustomParams.GetItemByName("profilelinktarget").Value, String)
            End If
            ' Group mode needs forumObjectType equal to GroupForum, and group access needs
            ' forumGroupAccess equal to Active. Both compare the attribute text with enumeration
            ' members.
            If CustomParams.GetItemByName("forumObjectType").DoesAtrributeExist AndAlso CustomParams.GetItemByName("forumObjectType").Value = EkEnumeration.CMSForumTypes.GroupForum Then
                isOnGroup = True
            End If
            If CustomParams.GetItemByName("forumGroupAccess").DoesAtrributeExist AndAlso CustomParams.GetItemByName("forumGroupAccess").Value = EkEnumeration.GroupMemberStatus.Active Then
                hasAccessToGroup = True
            End If
            ' The group id is parsed only in group mode; otherwise eventID stays -1. Non-numeric
            ' text throws and ends rendering through the outer Catch.
            If CustomParams.GetItemByName("forumGroupId").DoesAtrributeExist Then
                If isOnGroup = True Then
                    eventID = Convert.ToInt64(CustomParams.GetItemByName("forumGroupId").Value)
                End If
            End If
            bUseDefaultProfileLink = UseDefaultProfileLink(profileLink)
            ' A forumid of 0 or less skips all rendering, and the method returns an empty string.
            If forumid > 0 Then
                Dim contentObj As Jallavik.Cms.Content.EkContent = Me.EkContentRef
                Dim siteObj As Jallavik.Cms.Site.EkSite = New Jallavik.Cms.Site.EkSite(Me.RequestInformationRef)
                ' The permission table is looked up by name. Holding IsAdmin or AddToImageLib
                ' counts as admin here. That flag is passed to GetForumbyID and also gates the
                ' Approve link on pending topics.
                permissions = siteObj.GetPermissions(forumid, 0, "folder")
                If ((permissions.Item("IsAdmin")) = True Or (permissions.Item("AddToImageLib") = True)) Then
                    IsAdmin = True
                End If
                ' totalPages starts at 1 and is passed to GetForumbyID along with the page, sort
                ' order, page size and language. The pager at the bottom reads it afterwards.
                board = contentObj.GetForumbyID(forumid, IsAdmin, CurrentPage, totalPages, (orderby), ipagesize, LanguageId)
                Dim strTopicTitle As String = ""
                Dim strCurTheme As String = ""
                If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                    strCurTheme = CType(CustomParams.GetItemByName("theme").Value, String)
                End If
                If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                    bAddLinkTag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
                End If
                ' A null board also leaves the output empty, since every markup step is inside
                ' this block.
                If Not board Is Nothing Then
                    Dim strDate As String
                    Dim culture As System.Globalization.CultureInfo
                    Try
                        ' An invalid LanguageId makes the constructor throw, and the fixed culture
                        ' 1033 is used instead.
                        culture = New System.Globalization.CultureInfo(LanguageId, False)
                    Catch ex As Exception
                        culture = New System.Globalization.CultureInfo(1033, False)
                    End Try
                    Dim dtfi As System.Globalization.DateTimeFormatInfo
                    dtfi = New System.Globalization.DateTimeFormatInfo
                    Dim dtUser As New UserAPI
                    Dim dtfiUser As New System.Globalization.DateTimeFormatInfo
                    Dim cultureUser As System.Globalization.CultureInfo = New System.Globalization.CultureInfo(dtUser.RequestInformationRef.UserCulture)
                    Dim dtfiApp As System.Globalization.DateTimeFormatInfo = System.Globalization.DateTimeFormatInfo.CurrentInfo
                    Dim dtFormat As System.Globalization.DateTimeFormatInfo = culture.DateTimeFormat
                    forums = board.Forums
                    If forums.Length > 0 Then
                        ' Only the first forum of the returned board is rendered. Its name becomes
                        ' the topic-table title, the Atom link title and the second breadcrumb.
                        strTopicTitle = CType(forums(0), Jallavik.Cms.FolderData).Name
                    End If
                    ' The icon folder is chosen the same way as on the board page. A non-empty
                    ' GetTheme result is used as is. Otherwise the stylesheet's folder, with
                    ' slashes normalised and a trailing slash added, is prefixed with SitePath:
                    ' "themes\red\forum.css" gives SitePath plus "themes/red/". No stylesheet, or
                    ' a GetDirectoryName failure, falls back to threadeddisc/themes/ under
                    ' AppPath.
                    strTheme = GetTheme(strCurTheme)
                    If strTheme.Length <= 0 Then
                        If CType(board, Jallavik.Cms.FolderData).StyleSheet <> "" Then
                            Try
                                strTheme = IO.Path.GetDirectoryName(CType(board, Jallavik.Cms.FolderData).StyleSheet)
                                If strTheme.Length > 0 Then
                                    strTheme = strTheme.Replace("\", "/")
                                    strTheme = strTheme & "/"
                                End If
                                strTopicIconPath = SitePath & strTheme
                            Catch ex As Exception
                                strTopicIconPath = AppPath + "/threadeddisc/themes/"
                            End Try
                        Else
                            strTopicIconPath = AppPath + "/threadeddisc/themes/"
                        End If
                    Else
                        strTopicIconPath = strTheme
                    End If
                    If (bAddLinkTag) Then
                        sb.Append("<link href=""" & SitePath & CType(board, Jallavik.Cms.FolderData).StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                    End If
                    ' After this call the caller's CustomParams carries the board's stylesheet,
                    ' with the entry added first if it was absent.
                    If Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist Then
                        CustomParams.Add("stylesheet")
                    End If
                    CustomParams.GetItemByName("stylesheet").Value = CType(board, Jallavik.Cms.FolderData).StyleSheet
                    sb.Append("<p class='navlinks'>").Append(System.Environment.NewLine)
                    ' The five empty values line up with the group, forum, objectid, objecttype
                    ' and thread parameters, leading back to the board view. The remaining names
                    ' are listed without values.
                    sb.Append("<a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(Me.GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "sortby", "u", "folder", "page"}, New String() {"", "", "", "", ""}, urlparams)).Append(""">" & EkFunctions.HtmlEncode(CType(board, Jallavik.Cms.FolderData).Name) & "</a>").Append(System.Environment.NewLine)
                    If forums.Length > 0 Then
                        sb.Append("&#187;").Append(System.Environment.NewLine)
                        ' The forum breadcrumb puts "topics" in the group parameter and the forum
                        ' id in the forum parameter.
                        sb.Append("<a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "sortby", "u", "folder", "page"}, New String() {"topics", board.Forums(0).Id.ToString(), "", "", ""}, urlparams)).Append(""">" & EkFunctions.HtmlEncode(CType(board.Forums(0), Jallavik.Cms.FolderData).Name) & "</a>").Append(System.Environment.NewLine)
                    End If
                    sb.Append("</p>").Append(System.Environment.NewLine)
                    Dim reps As Integer = 0
                    Dim last_post_date_client As DateTime = Date.UtcNow

                    'navigation
                    sb.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                    sb.Append("<tr>").Append(System.Environment.NewLine)
                    sb.Append("<td align=""right"">").Append(System.Environment.NewLine)
                    sb.Append("<div class=""ekForumButtonWrapper"">").Append(System.Environment.NewLine)
                    ' UserId above zero means a signed-in user; anonymous visitors get no
                    ' subscribe button.
                    If ((((UserId) > 0))) Then
                        ' For forum-level subscription, objectid is this forum's id and objecttype
                        ' is "forum", following "notification" in the group parameter.
                        sb.Append("<a title=""" & EkMsgRef.GetMessageForLanguage("lbl sub unsub", LanguageId) & """ class=""imagelink ekForumIcon"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "sortby"}, New String() {"notification", "", forumid.ToString(), "forum"}, urlparams)).Append(""">").Append("<img alt=""" & EkMsgRef.GetMessageForLanguage("lbl sub unsub", LanguageId) & """ align=""middle"" src='" + AppImgPath + "icon_email.gif'/></a>").Append(System.Environment.NewLine)
                    End If
                    'rss area
                    Dim urlparam As New StringBuilder
                    ' The two feed addresses differ only in the groupid parameter, which is added
                    ' in group mode.
                    If isOnGroup Then
                        urlparam.Append(ApplicationPath).Append("threadeddisc/threadeddiscussionRSS.aspx?id=").Append(forumid.ToString()).Append("&amp;type=forum&amp;fp=").Append(CustomParams.GetItemByName("DynamicForumParam").Value).Append("&amp;gp=").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("&amp;tp=").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("&amp;groupid=").Append(eventID).Append("&amp;page=").Append(EkFunctions.HtmlEncode(urlpath))
                    Else
                        urlparam.Append(ApplicationPath).Append("threadeddisc/threadeddiscussionRSS.aspx?id=").Append(forumid.ToString()).Append("&amp;type=forum&amp;fp=").Append(CustomParams.GetItemByName("DynamicForumParam").Value).Append("&amp;gp=").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("&amp;tp=").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("&amp;page=").Append(EkFunctions.HtmlEncode(urlpath))
                    End If
                    sb.Append("<a title=""" & EkMsgRef.GetMessageForLanguage("alt rss img", LanguageId) & """ class=""imagelink ekForumIcon"" href=""").Append(urlparam).Append("""><img alt=""" & EkMsgRef.GetMessageForLanguage("alt rss img", LanguageId) & """ align=""middle"" src='" + AppImgPath + "feed-icon16x16.gif'/></a>").Append(System.Environment.NewLine)
                    Dim sbControlHdContents As New StringBuilder
                    sbControlHdContents.Append("<link rel=""alternate"" type=""application/atom+xml"" title=""" & EkFunctions.HtmlEncode(strTopicTitle) & """ href=""").Append(urlparam).Append(""" />")
                    Dim opts As New Web.UI.LiteralControl(sbControlHdContents.ToString())
                    ' When a head control is available, a script adds the Atom discovery link to
                    ' the document head, with &amp; restored to & for the JavaScript string.
                    ' Otherwise the link tag is written inline.
                    If Not header Is Nothing AndAlso Not header.Controls Is Nothing Then
                        sb.Append("<script type=""text/javascript"">").Append(System.Environment.NewLine)
                        sb.Append("var headNode = document.getElementsByTagName('head')[0];").Append(System.Environment.NewLine)
                        sb.Append("var linkNode = document.createElement('link');").Append(System.Environment.NewLine)
                        sb.Append("linkNode.type = 'application/atom+xml';").Append(System.Environment.NewLine)
                        sb.Append("linkNode.rel = 'alternate';").Append(System.Environment.NewLine)
                        sb.Append("linkNode.href = '").Append(urlparam.ToString().Replace("&amp;", "&")).Append("';").Append(System.Environment.NewLine)
                        sb.Append("linkNode.title = '").Append(System.Web.HttpUtility.JavaScriptStringEncode(strTopicTitle)).Append("';").Append(System.Environment.NewLine)
                        sb.Append("headNode.appendChild(linkNode);").Append(System.Environment.NewLine)
                        sb.Append("</script>").Append(System.Environment.NewLine)
                    Else
                        sb.Append(sbControlHdContents)
                    End If
                    ' The edit-forum button needs group mode plus either active group membership
                    ' or the IsAdmin permission.
                    If isOnGroup = True AndAlso (hasAccessToGroup = True Or permissions.Item("IsAdmin")) Then
                        sb.Append("<a class=""ekForumButton ekForumButtonProperties"" title=""" & EkMsgRef.GetMessageForLanguage("alt edit forum", LanguageId) & """ href=""#"" onclick=""ektb_show('','" & RequestInformationRef.ApplicationPath & "threadeddisc/addeditforum.aspx?LangType=" & RequestInformationRef.ContentLanguage & "&action=Edit&groupId=" & eventID & "&id=" & forumid & "&thickbox=true&EkTB_iframe=true&height=400&width=650&modal=true', null); return false;"" >" & EkMsgRef.GetMessageForLanguage("caption edit forum", LanguageId) & "</a>").Append(System.Environment.NewLine)
                    End If
                    ' New Topic shows for the IsAdmin permission. Otherwise it needs the first
                    ' forum and the board both unlocked and the Add permission held. With no
                    ' forums, only the admin test can pass.
                    If permissions.Item("IsAdmin") = True Or
                       (forums.Length > 0 AndAlso forums(0).LockForum = False AndAlso board.LockBoard = False AndAlso permissions.Item("Add") = True) Then
                        sb.Append("<a class=""ekForumButton ekForumButtonNewTopic"" title=""" & EkMsgRef.GetMessageForLanguage("add topic msg", LanguageId) & """ href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "sortby"}, New String() {"postmessage", forumid.ToString(), "", ""}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("btn add forumpost", LanguageId) & "</a>").Append(System.Environment.NewLine)
                    End If
                    ' Search puts "search" in the group parameter and this forum's id in the forum
                    ' parameter.
                    sb.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""" & EkMsgRef.GetMessageForLanguage("alt search forum", LanguageId) & """ class=""imagelink ekForumIcon"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "sortby"}, New String() {"search", forumid.ToString(), "", ""}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("caption search forum", LanguageId) & "</a>").Append(System.Environment.NewLine)

                    '' Category taxonomy link for Forum
                    Dim paramSeparator As String

                    ' category_mode=1 is added to the current URL, so the separator depends on
                    ' whether that URL already has a query string.
                    If EkFunctions.IsContextValid() AndAlso System.Web.HttpContext.Current.Request.Url.ToString().IndexOf("?") > -1 Then
                        paramSeparator = "&"
                    Else
                        paramSeparator = "?"
                    End If
                    If Me.EkContentRef.TaxonomyExistsOnFolder(board.Id) AndAlso EkFunctions.IsContextValid() Then
                        sb.Append("<a title=""" & EkMsgRef.GetMessageForLanguage("lbl category view", LanguageId) & """ class=""imagelink ekForumIcon"" href=""").Append(System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.Url.ToString())).Append(paramSeparator & "category_mode=1"">").Append("<img align=""middle"" alt=""" & EkMsgRef.GetMessageForLanguage("lbl category view", LanguageId) & """ src='" + RequestInformationRef.AppImgPath + "branch_view.png'/></a>&nbsp;").Append(System.Environment.NewLine)
                    End If
                    sb.Append("</div>").Append(System.Environment.NewLine)
                    sb.Append("</td>").Append(System.Environment.NewLine)
                    sb.Append("</tr>").Append(System.Environment.NewLine)
                    sb.Append("</table>").Append(System.Environment.NewLine)

                    'identify column count for ratings
                    sb.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                    sb.Append("<tr>").Append(System.Environment.NewLine)
                    ' There are six columns, or seven with the rating column. ColCount keeps the
                    ' colspan of the title row and the pager row in step with the header.
                    Dim ColCount As Integer = 6
                    If EnableThreadRating = True Then
                        ColCount = 7
                    End If
                    sb.Append("<td class=""header1"" colspan=""" & ColCount & """>" & "<span>" & EkFunctions.HtmlEncode(strTopicTitle) & "</span></td>").Append(System.Environment.NewLine)
                    sb.Append("</tr>").Append(System.Environment.NewLine)
                    sb.Append("<tr>").Append(System.Environment.NewLine)
                    sb.Append("<td class=""header2 ekHeader2Forum"">&nbsp;</td>").Append(System.Environment.NewLine)
                    ' Each sort header toggles. If the current orderby already equals its key
                    ' (ignoring case), the link asks for the key with a trailing "-"; otherwise it
                    ' asks for the plain key. For example, orderby "Title" links to "title-", and
                    ' "title-" links back to "title".
                    sb.Append("<td class=""header2 ekHeader2SortByTopic""><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"sortby"}, New String() {IIf(orderby.ToLower = "title", "title-", "title")}, urlparams)).Append(""" title=""" & EkMsgRef.GetMessageForLanguage("alt sort by topics", LanguageId) & """>" & EkMsgRef.GetMessageForLanguage("lbl discussionforumtopics", LanguageId) & "</a></td>").Append(System.Environment.NewLine)
                    sb.Append("<td class=""header2 ekHeader2SortByTopicStart""><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"sortby", "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "folder"}, New String() {IIf(orderby.ToLower = "starter", "starter-", "starter")}, urlparams)).Append(""" title=""" & EkMsgRef.GetMessageForLanguage("alt sort by topic starter", LanguageId) & """>" & EkMsgRef.GetMessageForLanguage("topicstarter text", LanguageId) & "</a></td>").Append(System.Environment.NewLine)
                    sb.Append("<td class=""header2 ekHeader2SortByReply""><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"sortby", "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "folder"}, New String() {IIf(orderby.ToLower = "replies", "replies-", "replies")}, urlparams)).Append(""" title=""" & EkMsgRef.GetMessageForLanguage("alt sort by replies", LanguageId) & """>" & EkMsgRef.GetMessageForLanguage("lbl replies", LanguageId) & "</a></td>").Append(System.Environment.NewLine)
                    sb.Append("<td class=""header2 ekHeader2SortByView""><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"sortby", "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "folder"}, New String() {IIf(orderby.ToLower = "views", "views-", "views")}, urlparams)).Append(""" title=""" & EkMsgRef.GetMessageForLanguage("alt sort by views", LanguageId) & """>" & EkMsgRef.GetMessageForLanguage("views lbl", LanguageId) & "</a></td>").Append(System.Environment.NewLine)
                    If (EnableThreadRating = True) Then
                        sb.Append("<td class=""header2 ekHeader2SortByThreadRate""><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"sortby", "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "folder"}, New String() {IIf(orderby.ToLower = "rating", "rating-", "rating")}, urlparams)).Append(""" title=""" & EkMsgRef.GetMessageForLanguage("alt sort by rating", LanguageId) & """>" & EkMsgRef.GetMessageForLanguage("lbl ratings", LanguageId) & "</a></td>").Append(System.Environment.NewLine)
                    End If
                    ' The last-post column uses the empty key. An empty orderby links to "-", and
                    ' any other orderby links to "".
                    sb.Append("<td class=""header2 ekHeader2SortByLastPost""><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"sortby", "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "folder"}, New String() {IIf(orderby.ToLower = "", "-", "")}, urlparams)).Append(""" title=""" & EkMsgRef.GetMessageForLanguage("alt sort by last post", LanguageId) & """>" & EkMsgRef.GetMessageForLanguage("lbl last post", LanguageId) & "</a></td>").Append(System.Environment.NewLine)
                    sb.Append("</tr>").Append(System.Environment.NewLine)

                    ' LanguageID -1 shows topics in every language; any other value shows only
                    ' topics with that LanguageId. Non-numeric text makes CInt throw.
                    Dim nCurrentLanguage As Integer = CInt(CustomParams.GetItemByName("LanguageID").Value)

                    ' Topics are read only from the first forum. A null first forum or an empty
                    ' forum array leaves the table with its headers only.
                    If forums.Length > 0 AndAlso Not forums(0) Is Nothing Then
                        For j As Integer = 0 To forums(0).Topics.Length - 1
                            If ((nCurrentLanguage = -1) OrElse (nCurrentLanguage = forums(0).Topics(j).LanguageId)) Then
                                ' Status "I" marks a pending topic. Its row gets the
                                ' postheaderpending class and shows the creation date instead of
                                ' the last post date. Both dates are converted from UTC to the
                                ' user's time zone.
                                If forums(0).Topics(j).Status = "I" Then
                                    sb.Append("<tr class=""postheaderpending"">").Append(System.Environment.NewLine)
                                    last_post_date_client = EkFunctions.ConvertDateTimeUtcToClient(Convert.ToDateTime(CType(forums(0).Topics(j), ContentData).DateCreated), CommonApi.Current.RequestInformationRef.UserTimeZone)
                                Else
                                    sb.Append("<tr class=""post"">").Append(System.Environment.NewLine)
                                    last_post_date_client = EkFunctions.ConvertDateTimeUtcToClient(Convert.ToDateTime(forums(0).Topics(j).LastPostedDate), CommonApi.Current.RequestInformationRef.UserTimeZone)
                                End If
                                reps = forums(0).Topics(j).Replies
                                Dim isNew As Boolean = False
                                ' A topic is new when the login cut-off is earlier than its last
                                ' post and HasViewedTopic reports it unseen. With the MaxValue
                                ' cut-off the comparison never falls below zero, so nothing is
                                ' new.
                                isNew = (Date.Compare(last_post_date, forums(0).Topics(j).LastPostedDate) < 0) AndAlso (Not HasViewedTopic(CType(forums(0).Topics(j), ContentBaseData).Id))
                                ' Sticky and announcement topics build their icon from a prefix
                                ' returned by ConditionalNewForTopic plus a fixed file name. All
                                ' other topics take the whole file name from GetTopicIcon.
                                Select Case forums(0).Topics(j).Priority
                                    Case EkEnumeration.DiscussionObjPriority.STICKY
                                        sb.Append("<td><img alt="""" title='" & EkMsgRef.GetMessageForLanguage("lbl sticky", LanguageId) & "' src='" & strTopicIconPath & Me.ConditionalNewForTopic(CType(forums(0).Topics(j), ContentData).Id, isNew) & "topic_sticky.png'/></td>").Append(System.Environment.NewLine)
                                    Case EkEnumeration.DiscussionObjPriority.ANNOUNCEMENT
                                        sb.Append("<td><img alt="""" title='" & EkMsgRef.GetMessageForLanguage("lbl announce", LanguageId) & "' src='" & strTopicIconPath & Me.ConditionalNewForTopic(CType(forums(0).Topics(j), ContentData).Id, isNew) & "topic_announce.png'/></td>").Append(System.Environment.NewLine)
                                    Case Else
                                        sb.Append("<td><img alt="""" title='" & EkMsgRef.GetMessageForLanguage("topic text", LanguageId) & "' src='" & strTopicIconPath & Me.GetTopicIcon(isNew) & "'/></td>").Append(System.Environment.NewLine)
                                End Select
                                ' The topic link puts "posts" in the group parameter and the topic
                                ' id in the thread parameter, the fifth name.
                                sb.Append("<td><span class='post_priority'></span><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", CustomParams.GetItemByName("DynamicThreadParam").Value, "sortby", "u", "folder", "page"}, New String() {"posts", "", "", "", CType(forums(0).Topics(j), ContentBaseData).Id.ToString()}, urlparams)).Append(""" class='post_link'>" & EkFunctions.HtmlEncode(CType(forums(0).Topics(j), ContentBaseData).Title) & "</a>")
                                ' Pending topics show an Approve link to admins. Following this
                                ' call's name order, "approvetopic" goes in the group parameter,
                                ' the topic id in the thread parameter and the forum id in the
                                ' forum parameter.
                                If (forums(0).Topics(j).Status = "I") AndAlso (IsAdmin <> False) Then
                                    sb.Append("&nbsp;(<a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "sortby", "u", "folder", "page"}, New String() {"approvetopic", CType(forums(0).Topics(j), ContentBaseData).Id.ToString(), forumid.ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("generic approve title", LanguageId) & "</a>)").Append(System.Environment.NewLine)
                                ElseIf forums(0).Topics(j).Status = "I" Then
                                    sb.Append("&nbsp;<a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "sortby", "u", "folder", "page"}, New String() {"approvetopic", CType(forums(0).Topics(j), ContentBaseData).Id.ToString(), forumid.ToString()}, urlparams)).Append(""">" & "</a>").Append(System.Environment.NewLine)
                                End If
                                sb.Append("</td>").Append(System.Environment.NewLine)
                                sb.Append("<td><a target=""" & profileLinkTarget & """ href=""")
                                ' Author links follow the same rules as on the board page. A user
                                ' alias is used when both aliasing settings are on and one exists
                                ' for the author in the topic's language. Otherwise the built-in
                                ' profile view is used, or the custom format string with the user
                                ' id as {0} when a profilelink was given.
                                If bUseDefaultProfileLink Then
                                    Dim thisAliasSettings As Settings.UrlAliasing.DataObjects.AliasSettings = ObjectFactory.GetAliasSettingsManager(Me.RequestInformationRef).Get()

                                    If thisAliasSettings.IsAliasingEnabled And thisAliasSettings.IsUserAliasingEnabled Then
                                        Dim thisAlias As Settings.UrlAliasing.DataObjects.AliasData = ObjectFactory.GetAliasManager(Me.RequestInformationRef).GetAlias(forums(0).Topics(j).UserId, forums(0).Topics(j).LanguageId, EkEnumeration.TargetType.User)

                                        If Not (thisAlias Is Nothing) AndAlso thisAlias.Alias <> String.Empty Then
                                            ' profileLink is reassigned only on the default-link
                                            ' branch, so the custom format branch keeps its
                                            ' original string for later rows.
                                            profileLink = thisAlias.Alias
                                            sb.Append(SitePath & profileLink)
                                        Else
                                            ' Here "u" is the second name, so the author's id goes
                                            ' into "u" and "profile" into the group parameter.
                                            sb.Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "u", CustomParams.GetItemByName("DynamicThreadParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "sortby", "folder", "page"}, New String() {"profile", forums(0).Topics(j).UserId.ToString()}, urlparams))
                                        End If
                                    Else
                                        sb.Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "u", CustomParams.GetItemByName("DynamicThreadParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "sortby", "folder", "page"}, New String() {"profile", forums(0).Topics(j).UserId.ToString()}, urlparams))
                                    End If
                                Else
                                    sb.Append(String.Format(profileLink, forums(0).Topics(j).UserId.ToString()))
                                End If

                                sb.Append(""">" & EkFunctions.HtmlEncode(CType(forums(0).Topics(j), ContentData).UserName) & "</a></td>").Append(System.Environment.NewLine)
                                sb.Append("<td align=""center"">" & reps.ToString & "</td>").Append(System.Environment.NewLine)
                                ' Views is converted to Integer before display.
                                sb.Append("<td align=""center"">").Append(CType(forums(0).Topics(j).Views, Integer).ToString()).Append("</td>").Append(System.Environment.NewLine)
                                If (EnableThreadRating = True) Then
                                    sb.Append("<td align=""center"">").Append(Me.GetRatingDisplay(forums(0).Topics(j).AverageRating)).Append("</td>").Append(System.Environment.NewLine)
                                End If
                                ' GetDatePattern formats the client-time date chosen for this row.
                                ' The arrow link sets page to -1 and the thread to this topic, and
                                ' jumps to the #ekbottomfooter anchor.
                                sb.Append("<td align=""center"" class=""smallfont"">").Append(Me.GetDatePattern(last_post_date_client, True))
                                sb.Append("&nbsp;<a title=""" & EkMsgRef.GetMessageForLanguage("alt go to last post", LanguageId) & """ href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "page", CustomParams.GetItemByName("DynamicThreadParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "sortby", "u", "folder"}, New String() {"posts", "-1", CType(forums(0).Topics(j), ContentBaseData).Id.ToString()}, urlparams)).Append("#ekbottomfooter""><img alt="""" src=""" & strTopicIconPath & "icon_latest_reply.gif"" border=""0"" /></a>")
                                sb.Append("</td>").Append(System.Environment.NewLine)
                                sb.Append("</tr>")
                            End If
                        Next
                    End If

                    sb.Append("<tr>").Append(System.Environment.NewLine)
                    sb.Append("<td class=""header1"" colspan=""" & ColCount & """>" & "<span>")

                    'display previous page functional link if current page is > 1
                    Dim iPageLinkType As Integer = 1
                    ' With one page or fewer, the footer row holds only a non-breaking space.
                    If totalPages > 1 Then
                        sb.Append("&nbsp;")
                        ' iPageLinkType is fixed at 1, so grouped navigation is what renders.
                        ' Value 0 lists every page, and any other value renders no page links.
                        Select Case iPageLinkType
                            Case 0
                                For i As Integer = 1 To totalPages
                                    sb.Append("<a class=""" & IIf(i = CurrentPage, "ekforumselectedpagelink", "ekforumpagelink") & """ href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {i.ToString()}, urlparams)).Append("""" & ">" & i.ToString() & "</a>&nbsp;")
                                Next
                            Case 1
                                Dim GrpCount As Integer = 1
                                Dim PageSize As Integer = 5                        'Can be made configurable
                                ' Pages are shown in groups of five, and the group number is
                                ' CurrentPage divided by 5, rounded up. Page 7 of 12 gives group
                                ' 2, pages 6 to 10; page 5 gives group 1, pages 1 to 5. GrpEnd is
                                ' capped at totalPages, so page 12 of 12 shows pages 11 to 12.
                                GrpCount = IIf(CurrentPage Mod PageSize > 0, CInt(CurrentPage \ PageSize) + 1, CInt(CurrentPage \ PageSize))
                                Dim GrpStart As Integer = PageSize * (GrpCount - 1) + 1
                                Dim GrpEnd As Integer = PageSize * GrpCount
                                GrpEnd = IIf(totalPages < GrpEnd, totalPages, GrpEnd)

                                ' For page 7 of 12 the bar reads: First, Previous (6), << (5),
                                ' pages 6 to 10 with 7 selected, >> (11), Next (8), Last (12).
                                ' First and << need a group after the first; Previous needs a page
                                ' above 1.
                                If GrpStart > 1 AndAlso CurrentPage > 1 Then
                                    sb.Append("<a class=""ekforumpagelink"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {"1"}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("lbl first forum page", LanguageId) & "</a>&nbsp;")
                                End If
                                If CurrentPage > 1 Then
                                    sb.Append("<a class=""ekforumpagelink"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {(CurrentPage - 1).ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("previous", LanguageId) & "</a>&nbsp;")
                                End If
                                If GrpStart > 1 AndAlso CurrentPage > (GrpStart - 1) Then
                                    sb.Append("<a class=""ekforumpagelink"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {(GrpStart - 1).ToString()}, urlparams)).Append(""">" & "<<" & "</a>&nbsp;")
                                End If

                                For i As Integer = GrpStart To GrpEnd
                                    ' The selected page gets the ekforumselectedpagelink class,
                                    ' and every other page in the group gets ekforumpagelink.
                                    sb.Append("<a class=""" & IIf(i = CurrentPage, "ekforumselectedpagelink", "ekforumpagelink") & """ href='").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {i.ToString()}, urlparams)).Append("'>" & i.ToString() & "</a>&nbsp;")
                                Next

                                'If not last group
                                If totalPages > GrpEnd Then
                                    ' >> jumps to the first page of the next group and appears
                                    ' only when pages exist beyond this group.
                                    sb.Append("<a class=""ekforumpagelink"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {(GrpEnd + 1).ToString()}, urlparams)).Append(""">" & ">>" & "</a>&nbsp;")
                                End If

                                If totalPages > CurrentPage Then
                                    sb.Append("<a class=""ekforumpagelink"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {(CurrentPage + 1).ToString()}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("next", LanguageId) & "</a>&nbsp;")
                                End If
                                ' Last appears only when the current page is not the final one and
                                ' the final page lies beyond this group.
                                If (CurrentPage < totalPages AndAlso GrpEnd < totalPages) Then
                                    sb.Append("<a class=""ekforumpagelink"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(GetUrlString(New String() {"page"}, New String() {CStr(totalPages)}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("lbl last forum page", LanguageId) & "</a>&nbsp;")
                                End If
                            Case Else : 'no pagenavigation
                        End Select
                    Else
                        sb.Append("&nbsp;")
                    End If
                    sb.Append("</span></td>").Append(System.Environment.NewLine)
                    sb.Append("</tr>").Append(System.Environment.NewLine)
                    sb.Append("</table>")
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sb.ToString
    End Function
#End Region
End Class
