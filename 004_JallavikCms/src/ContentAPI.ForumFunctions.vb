Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Text
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Settings.UrlAliasing.DataObjects

Partial Public Class ContentAPI
    Inherits CommonApi
#Region "Forum Functions"
    ''' <summary>
    ''' Render Forum
    ''' </summary>
    Public Function GetDiscussionBoard_Board(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByRef CustomParams As CustomAttributeList, ByVal page As System.Web.UI.Page, ByVal LanguageID As Integer) As String
        ' Builds the board landing page as one HTML string: a breadcrumb, a command bar
        ' (subscribe, RSS, edit, control panel, search and category buttons), then a table listing
        ' each category followed by its forums with topic and post counts and last-post details.
        ' Rendering options come from named entries in CustomParams; any entry that is absent
        ' leaves the default set in these declarations. When the board cannot be loaded or has no
        ' categories the result is an empty string.
        Dim returnValue As String
        Dim DB As DiscussionBoard
        Dim categories As DiscussionCategory()
        Dim outstr As New StringBuilder
        Dim forums As DiscussionForum()
        Dim boardPermissions As PermissionData = Nothing
        Dim addLink As Boolean = True
        ' "Use Default" is the starting value handed to UseDefaultProfileLink below. When a
        ' profilelink attribute replaces it, that call's result decides whether author links are
        ' built here or made by formatting this string with a user id.
        Dim profileUrl As String = "Use Default"
        Dim profileLinkTarget As String = "_self"
        Dim bUseDefaultProfileLink As Boolean = True
        ' The group-related flags start false and intGroupId starts at -1. A board outside a
        ' community group therefore never shows the group edit button and never carries a real
        ' group id.
        Dim bIsCommunityGroupForum As Boolean = False
        Dim bIsMemberOrAssociatedUser As Boolean = False
        Dim intGroupId As Long = -1

        Try
            'Profile link chk
            If CustomParams.GetItemByName("profilelink").DoesAtrributeExist Then
                profileUrl = CustomParams.GetItemByName("profilelink").Value
            End If
            If CustomParams.GetItemByName("profilelinktarget").DoesAtrributeExist Then
                profileLinkTarget = CustomParams.GetItemByName("profilelinktarget").Value
            End If

            ' The forumObjectType and forumGroupAccess values are compared with enumeration
            ' members. The stored attribute text must convert to the matching value for either
            ' flag to turn on.
            If CustomParams.GetItemByName("forumObjectType").DoesAtrributeExist Then
                If CustomParams.GetItemByName("forumObjectType").Value = EkEnumeration.CMSForumTypes.Community_Group_forum_type Then
                    bIsCommunityGroupForum = True
                End If
            End If
            If CustomParams.GetItemByName("forumGroupAccess").DoesAtrributeExist Then
                If CustomParams.GetItemByName("forumGroupAccess").Value = EkEnumeration.GroupMemberStatus.Member Then
                    bIsMemberOrAssociatedUser = True
                End If
            End If
            ' The group id is parsed only for community-group boards. Convert.ToInt64 throws on
            ' non-numeric text, which sends control to the outer Catch.
            If CustomParams.GetItemByName("forumGroupId").DoesAtrributeExist Then
                If bIsCommunityGroupForum Then
                    intGroupId = Convert.ToInt64(CustomParams.GetItemByName("forumGroupId").Value)
                End If
            End If
            ' This is decided once, before the loops, so every forum row below uses the same
            ' profile-link strategy.
            bUseDefaultProfileLink = UseDefaultProfileLink(profileUrl)
            DB = EkContentRef.GetBoardbyID(boardID)

            'if space is empty then forum doesn't exists(board/forum id removed but still active in old settings)
            If Not (DB Is Nothing) AndAlso Not (DB.Forums Is Nothing) Then
                If DB.Forums.Length = 0 Then
                    Return (EkMsgRef.GetMessageForLanguage("error board doesnt exists", LanguageID))
                End If
            End If

            Dim SitePath As String = Me.SitePath
            Dim AppPath As String = Me.AppPath
            Dim customTheme As String = ""

            ' A theme attribute replaces the loaded board's stylesheet. The link tag, the
            ' stylesheet entry written back to CustomParams, and the icon-folder fallback all then
            ' use the custom theme.
            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                customTheme = CustomParams.GetItemByName("theme").Value
                If Not (DB Is Nothing) Then DB.StyleSheet = customTheme
            End If
            ' Convert.ToBoolean accepts "True" or "False" text in any case. Other text throws and
            ' ends rendering through the outer Catch.
            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                addLink = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If

            If Not (DB Is Nothing) Then
                If Not (DB.Categories Is Nothing) Then
                    Dim SitePathForCulture As CultureInfo, DateTimeCulture As DateTimeFormatInfo, currentCulture As DateTimeFormatInfo, ThemePath As String
                    Dim strLink As String
                    ' An invalid ContentLanguage makes the CultureInfo constructor throw, so the
                    ' fixed culture 1033 is used instead. Only its DateTimeFormat is read later,
                    ' for the short time pattern in anonymous last-post cells.
                    Try
                        SitePathForCulture = New CultureInfo(Me.ContentLanguage, False)
                    Catch ex As Exception
                        SitePathForCulture = New CultureInfo(1033, False)
                    End Try
                    DateTimeCulture = New DateTimeFormatInfo
                    currentCulture = New DateTimeFormatInfo
                    currentCulture = DateTimeFormatInfo.CurrentInfo
                    DateTimeCulture = SitePathForCulture.DateTimeFormat
                    categories = DB.Categories
                    forums = DB.Forums
                    ' strLink becomes the folder prefix for the topic.png and
                    ' icon_latest_reply.gif images. A non-empty GetTheme result wins. Otherwise
                    ' the folder of the stylesheet path is used, with backslashes turned into
                    ' slashes and a trailing slash added: StyleSheet "themes\blue\board.css" gives
                    ' "themes/blue/", then SitePath plus that. A stylesheet with no folder part
                    ' leaves just SitePath. If GetDirectoryName throws, or there is no stylesheet,
                    ' the application's threadeddisc/themes/ folder is used.
                    ThemePath = GetTheme(customTheme)
                    If ThemePath.Length > 0 Then
                        strLink = ThemePath
                    Else
                        If DB.StyleSheet <> "" Then
                            Try
                                strLink = System.IO.Path.GetDirectoryName(DB.StyleSheet)
                                If strLink.Length > 0 Then
                                    strLink = strLink.Replace("\", "/")
                                    strLink &= "/"
                                End If
                                strLink = Me.SitePath & strLink
                            Catch ex As Exception
                                strLink = AppPath & "/threadeddisc/themes/"
                            End Try
                        Else
                            strLink = AppPath & "/threadeddisc/themes/"
                        End If
                    End If
                    ' The stylesheet link always points at SitePath plus DB.StyleSheet, whatever
                    ' icon folder was chosen above. Setting addlinktag to false suppresses it.
                    If addLink = True Then

                        outstr.Append("<link href=""" & SitePath & DB.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                    End If
                    ' The stylesheet entry is created when missing and then overwritten. After
                    ' this call the caller's CustomParams carries the stylesheet the board
                    ' rendered with.
                    If Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist Then
                        CustomParams.Add("stylesheet")
                    End If
                    CustomParams.GetItemByName("stylesheet").Value = DB.StyleSheet
                    outstr.Append("<p class='navlinks'>" & Environment.NewLine)
                    ' Each navigation link is the HTML-encoded base path plus a query from
                    ' geturlstring. It receives the parameter names this link controls, values
                    ' that line up with those names by position, and the current request
                    ' parameters. Here the value array is empty, so none of the listed names gets
                    ' a value, which leads back to the plain board view.
                    outstr.Append("   <a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "pm", "folder", "objectid", "objecttype", "page"}, New String() {}, urlparams)).Append(""">" + EkFunctions.HtmlEncode(DB.Name) + "</a>").Append(Environment.NewLine)
                    outstr.Append("</p>").Append(Environment.NewLine)

                    outstr.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">" & Environment.NewLine)
                    outstr.Append("<tr>" & Environment.NewLine)
                    outstr.Append("<td align=""right"">" & Environment.NewLine)
                    outstr.Append("<div class=""ekForumButtonWrapper"">" & Environment.NewLine)
                    ' Only a signed-in caller gets the subscribe button and has folder permissions
                    ' loaded. For anyone else boardPermissions stays Nothing, which the edit and
                    ' control-panel checks below treat as no permission.
                    If Me.RequestInformationRef.CallerId > 0 Then
                        boardPermissions = Me.LoadPermissions(boardID, "folder", ContentAPI.PermissionResultType.Common)
                        ' The values line up with the first four names. The group parameter
                        ' becomes "notification", objectid becomes the board id and objecttype
                        ' becomes "board".
                        outstr.Append("<a title=""").Append(EkMsgRef.GetMessageForLanguage("lbl sub unsub", LanguageID)).Append(""" class=""imagelink ekForumIcon"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm", "u", "m", CustomParams.GetItemByName("DynamicThreadParam").Value, "page"}, {"notification", "", boardID.ToString(), "board"}, urlparams)).Append("""><img align=""middle"" alt=""" & EkMsgRef.GetMessageForLanguage("lbl sub unsub", LanguageID) & """ src='" & Me.RequestInformationRef.AppImgPath & "icon_email.gif'/></a>").Append(Environment.NewLine)
                    End If
                    Dim rssURL As New StringBuilder
                    ' The RSS address uses &amp; separators because it goes into HTML attributes.
                    ' The script branch below turns them back into plain & before assigning the
                    ' address from JavaScript.
                    rssURL.Append(AppPath).Append("threadeddisc/threadeddiscussionRSS.aspx?id=").Append(boardID).Append("&amp;type=board" & "&amp;fp=").Append(CustomParams.GetItemByName("DynamicForumParam").Value).Append("&amp;gp=").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("&amp;tp=").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("&amp;page=").Append(EkFunctions.HtmlEncode(urlpath))
                    outstr.Append("<a title=""").Append(EkMsgRef.GetMessageForLanguage("alt rss img", LanguageID)).Append(""" class=""imagelink ekForumIcon"" href=""#"" onclick='window.open(""").Append(rssURL).Append(""");'""><img align=""middle"" alt=""" & EkMsgRef.GetMessageForLanguage("alt rss img", LanguageID) & """ src='" & Me.RequestInformationRef.AppImgPath & "feed-icon16x16.gif'/></a>").Append(Environment.NewLine)
                    Dim displayAtom As New StringBuilder
                    displayAtom.Append("<link rel=""alternate"" type=""application/atom+xml"" title=""" & EkFunctions.HtmlEncode(DB.Title) & """ href=""" & rssURL.ToString & """ />")

                    Dim myLiteral As New System.Web.UI.LiteralControl(displayAtom.ToString)
                    'add atom feed discovery code for this forum
                    If Not page Is Nothing AndAlso Not page.Header Is Nothing AndAlso Not page.Header.Controls Is Nothing Then
                        outstr.Append("<script type=""text/javascript"">").Append(Environment.NewLine)
                        outstr.Append("var headNode = document.getElementsByTagName('head')[0];").Append(Environment.NewLine)
                        outstr.Append("var linkNode = document.createElement('link');").Append(Environment.NewLine)
                        outstr.Append("linkNode.type = 'application/atom+xml';").Append(Environment.NewLine)
                        outstr.Append("linkNode.rel = 'alternate';").Append(Environment.NewLine)
                        outstr.Append("linkNode.href = '").Append(rssURL.ToString.Replace("&amp;", "&")).Append("';").Append(Environment.NewLine)
                        ' JavaScriptStringEncode keeps quotes in the board title from ending the
                        ' single-quoted script string.
                        outstr.Append("linkNode.title = '").Append(System.Web.HttpUtility.JavaScriptStringEncode(DB.Title)).Append("';").Append(Environment.NewLine)
                        outstr.Append("headNode.appendChild(linkNode);").Append(Environment.NewLine)
                        outstr.Append("</script>").Append(Environment.NewLine)
                    Else
                        outstr.Append(displayAtom)
                    End If
                    If bIsCommunityGroupForum Then
                        ' The edit-board button needs four things: a community-group board, a
                        ' caller who is a member or a board admin, loaded permissions (so a
                        ' signed-in caller), and IsInMemberShip being false.
                        If (bIsMemberOrAssociatedUser Or (Not (boardPermissions Is Nothing) AndAlso boardPermissions.IsAdmin)) AndAlso Not (boardPermissions Is Nothing) AndAlso Not boardPermissions.IsInMemberShip Then
                            outstr.Append("<a class=""ekForumButton ekForumButtonProperties"" title=""" & EkMsgRef.GetMessageForLanguage("alt edit board", LanguageID) & """ href=""#"" onclick=""ektb_show('','" & Me.RequestInformationRef.ApplicationPath & "threadeddisc/addeditboard.aspx?LangType=" & Me.RequestInformationRef.ContentLanguage & "&action=editprop&groupId=" & intGroupId & "&id=" & boardID & "&thickbox=true&EkTB_iframe=true&height=550&width=750&modal=true', null); return false;"" >" & EkMsgRef.GetMessageForLanguage("caption edit board", LanguageID) & "</a>").Append(Environment.NewLine)
                        End If
                    End If
                    ' The control-panel link needs a signed-in caller whose loaded permissions
                    ' report IsReadOnly or IsAdmin. Its query puts "messages" in the group
                    ' parameter.
                    If (Me.RequestInformationRef.CallerId > 0 And ((Not boardPermissions Is Nothing) AndAlso (boardPermissions.IsReadOnly Or boardPermissions.IsAdmin))) Then
                        outstr.Append("<a class=""ekForumButton ekForumButtonControlPanel"" title=""" & EkMsgRef.GetMessageForLanguage("alt controlpanel", LanguageID) & """ href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "pm", "folder", "objectid", "objecttype", "page"}, {"messages"}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("caption controlpanel", LanguageID) & "</a>").Append(Environment.NewLine)
                    End If
                    outstr.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""" & EkMsgRef.GetMessageForLanguage("alt search forum", LanguageID) & """ href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "pm", "folder", "objectid", "objecttype", "page"}, {"search"}, urlparams)).Append(""">" & EkMsgRef.GetMessageForLanguage("caption search forum", LanguageID) & "</a>").Append(Environment.NewLine)
                    Dim appendStr As String
                    ' The category-view link appends category_mode=1 to the current request URL,
                    ' so the separator depends on whether that URL already has a query string.
                    ' &amp; is used because it lands inside an href. Without a valid HTTP context
                    ' "?" is chosen, but the link itself is then skipped.
                    If EkFunctions.IsContextValid AndAlso System.Web.HttpContext.Current.Request.Url.ToString().IndexOf("?") > -1 Then
                        appendStr = "&amp;"
                    Else
                        appendStr = "?"
                    End If
                    If EkContentRef.TaxonomyExistsOnFolder(DB.Id) AndAlso EkFunctions.IsContextValid Then
                        outstr.Append("<a title=""").Append(EkMsgRef.GetMessageForLanguage("lbl category view", LanguageID)).Append(""" class=""imagelink ekForumIcon"" href=""").Append(EkFunctions.HtmlEncode(System.Web.HttpContext.Current.Request.Url.ToString())).Append(appendStr & "category_mode=1"">" & "<img align=""middle"" alt=""" & EkMsgRef.GetMessageForLanguage("lbl category view", LanguageID) & """ src='" & Me.RequestInformationRef.AppImgPath & "branch_view.png'/></a>").Append(Environment.NewLine)
                    End If
                    outstr.Append("</div>").Append(Environment.NewLine)
                    outstr.Append("</td>").Append(Environment.NewLine)
                    outstr.Append("</tr>").Append(Environment.NewLine)
                    outstr.Append("</table>").Append(Environment.NewLine)

                    outstr.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                    outstr.Append("<tr>").Append(Environment.NewLine)
                    outstr.Append("<td class=""header1 ekHeader1Icon"">&nbsp;</td>").Append(Environment.NewLine)
                    outstr.Append("<td class=""header1 ekHeader1Forums"">").Append(EkMsgRef.GetMessageForLanguage("lbl forum", LanguageID)).Append("</td>").Append(Environment.NewLine)
                    outstr.Append("<td class=""header1 ekHeader1Topics"">").Append(EkMsgRef.GetMessageForLanguage("lbl discussionforumtopics", LanguageID)).Append("</td>").Append(Environment.NewLine)
                    outstr.Append("<td class=""header1 ekHeader1Posts"">").Append(EkMsgRef.GetMessageForLanguage("lbl posts", LanguageID)).Append("</td>").Append(Environment.NewLine)
                    outstr.Append("<td class=""header1 ekHeader1LastPost"">").Append(EkMsgRef.GetMessageForLanguage("lbl last post", LanguageID)).Append("</td>").Append(Environment.NewLine)
                    outstr.Append("</tr>").Append(Environment.NewLine)

                    Dim i As Integer, j As Integer
                    Dim extraparameter As String = ""
                    extraparameter = CustomParams.GetItemByName("dynamicparameter").Value
                    If extraparameter <> "" Then
                        extraparameter = "&amp;" & extraparameter & "=" & boardID
                    End If
                    ' Categories set the order. Each category prints a header row spanning all
                    ' five columns, then the inner loop scans the whole forum array and prints
                    ' only forums whose CategoryID matches. A forum whose CategoryID matches no
                    ' category is never listed, and a category with no matching forum shows only
                    ' its header.
                    For i = 0 To categories.Length - 1
                        outstr.Append("<tr>").Append(Environment.NewLine)
                        outstr.Append("<td class=""header2"" colspan=""5""><span class=""ekforumcategory"">" & EkFunctions.HtmlEncode(categories(i).Name) & "</span></td>").Append(Environment.NewLine)
                        outstr.Append("</tr>").Append(Environment.NewLine)
                        If Not (forums Is Nothing) Then
                            For j = 0 To forums.Length - 1
                                If forums(j).CategoryID = categories(i).CategoryID Then
                                    outstr.Append("<tr class=""post"">").Append(Environment.NewLine)
                                    outstr.Append("<td><img src=""" & strLink & "topic.png"" alt=""").Append(EkMsgRef.GetMessageForLanguage("lbl forum", LanguageID)).Append("""/></td>").Append(Environment.NewLine)
                                    outstr.Append("<td>").Append(Environment.NewLine)
                                    ' The values put "topics" in the group parameter and this
                                    ' forum's id in the forum parameter, which opens the forum's
                                    ' topic list.
                                    outstr.Append("<span class=""forumheading""><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "pm", "folder", "objectid", "objecttype", "page"}, {"topics", forums(j).Id.ToString}, urlparams)).Append(""">" & EkFunctions.HtmlEncode(forums(j).Name) & "</a></span>").Append(Environment.NewLine)
                                    outstr.Append("<span class=""forumviewing""></span><br/>").Append(Environment.NewLine)
                                    outstr.Append("<span class=""subforumheading"">" & EkFunctions.HtmlEncode(forums(j).Description) & "</span>").Append(Environment.NewLine)
                                    outstr.Append("<br/>").Append(Environment.NewLine)
                                    outstr.Append("</td>").Append(Environment.NewLine)
                                    outstr.Append("<td align=""center"">" & forums(j).NumberofTopics.ToString & "</td>").Append(Environment.NewLine)
                                    outstr.Append("<td align=""center"">" & forums(j).NumberofPosts.ToString & "</td>").Append(Environment.NewLine)
                                    ' A forum with no posts gets a "-" cell and no last-post
                                    ' details.
                                    If forums(j).NumberofPosts > 0 Then
                                        ' The last poster counts as anonymous when LastUserID is
                                        ' -1 or 0, or when the name, trimmed and lower-cased, is
                                        ' "anonymous". A null LastUsername skips only the name
                                        ' test. Anonymous cells show the date plus the UTC time
                                        ' converted to the user's time zone in the site culture's
                                        ' short time pattern, with no profile link.
                                        If (forums(j).LastUserID = -1) Or (forums(j).LastUserID = 0) Or (Not forums(j).LastUsername Is Nothing AndAlso forums(j).LastUsername.Trim.ToLower() = "anonymous") Then
                                            outstr.Append("<td align=""center"" class=""smallfont"" nowrap=""nowrap"">").Append(Me.GetLongDatePattern(forums(j).LastPosted)).Append(" ").Append(EkFunctions.ConvertDateTimeUtcToClient(forums(j).LastPosted, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString(DateTimeCulture.ShortTimePattern))
                                            outstr.Append("<br />" & EkMsgRef.GetMessageForLanguage("lbl last post by", LanguageID) & " " & EkMsgRef.GetMessageForLanguage("lbl anon", LanguageID) & "").Append(Environment.NewLine)
                                        Else
                                            ' Named posters get the date only, followed by a link
                                            ' to their profile built below.
                                            outstr.Append("<td align=""center"" class=""smallfont"" nowrap=""nowrap"">").Append(Me.GetLongDatePattern(forums(j).LastPosted))
                                            outstr.Append("<br />" & EkMsgRef.GetMessageForLanguage("lbl last post by", LanguageID) & " <a target=" & """" & profileLinkTarget & """" & " href=""")
                                            If bUseDefaultProfileLink Then
                                                ' Alias settings are read for every listed forum
                                                ' that has posts. A user alias is used only when
                                                ' site aliasing and user aliasing are both enabled
                                                ' and a non-empty alias exists for the last poster.
                                                Dim aliasSettingsData As AliasSettings = ObjectFactory.GetAliasSettingsManager(Me.RequestInformationRef).Get()
                                                If aliasSettingsData.IsAliasingEnabled And aliasSettingsData.IsUserAliasingEnabled Then
                                                    Dim alias_data As AliasData = ObjectFactory.GetAliasManager(Me.RequestInformationRef).GetAlias(forums(j).LastUserID, 0, EkEnumeration.TargetType.Users)
                                                    If Not alias_data Is Nothing AndAlso Not alias_data.Alias = String.Empty Then
                                                        ' profileUrl is overwritten only on this
                                                        ' default-link branch, so the String.Format branch
                                                        ' below never sees an alias.
                                                        profileUrl = alias_data.Alias
                                                        outstr.Append(SitePath & profileUrl)
                                                    Else
                                                        ' The fourth value puts the last poster's id into
                                                        ' "u", with "profile" in the group parameter, giving
                                                        ' the built-in profile view.
                                                        outstr.Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "pm", "folder", "objectid", "objecttype", "page"}, {"profile", "", "", forums(j).LastUserID.ToString}, urlparams))
                                                    End If
                                                Else
                                                    outstr.Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "u", "pm", "folder", "objectid", "objecttype", "page"}, {"profile", "", "", forums(j).LastUserID.ToString}, urlparams))
                                                End If
                                            Else
                                                ' A custom profilelink is used as a format string
                                                ' with the user id as argument {0}. For example,
                                                ' "member{0}" with user 42 gives "member42". Text
                                                ' without a placeholder is output unchanged, and
                                                ' unbalanced braces make String.Format throw.
                                                outstr.Append(String.Format(profileUrl, forums(j).LastUserID.ToString))
                                            End If
                                            outstr.Append("""").Append(">").Append(EkFunctions.HtmlEncode(forums(j).LastUsername)).Append("</a>")
                                        End If
                                        ' The go-to-last-post link puts "posts" in the group
                                        ' parameter, the forum's LastTopicID in the thread
                                        ' parameter and -1 in page.
                                        outstr.Append("&nbsp;<a ").Append(" title=""").Append(EkMsgRef.GetMessageForLanguage("alt go to last post", LanguageID)).Append("""").Append(" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring({CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "page", "u", "pm", "folder", "objectid", "objecttype"}, {"posts", "", forums(j).LastTopicID.ToString, "-1"}, urlparams)).Append("""").Append("><img alt="""" src=""").Append(strLink).Append("icon_latest_reply.gif"" border=""0"" /></a>")
                                        outstr.Append("</td>").Append(Environment.NewLine)
                                    Else
                                        outstr.Append("<td align=""center"" class=""smallfont"" nowrap=""nowrap"">-</td>").Append(Environment.NewLine)
                                    End If
                                    outstr.Append("</tr>").Append(Environment.NewLine)
                                End If
                            Next
                        End If
                    Next
                    outstr.Append("</table>").Append(Environment.NewLine)
                Else
                    outstr.Append("")
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        returnValue = outstr.ToString
        Return returnValue
    End Function
    ''' <summary>
    ''' Check if the current user ip is banned
    ''' </summary>
    Public Function IsIPBanned(ByVal boardID As Long, ByVal checkIP As String) As Boolean
        ' Defaults to False. The answer comes from EkContentRef for the given board and address.
        Dim returnValue As Boolean = False
        Try
            returnValue = EkContentRef.IsIPBanned(boardID, checkIP)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Check if the current user ip is banned
    ''' </summary>
    Public Function IsIPBanned(ByVal boardID As Long) As Boolean
        ' Performs the same check as the overload above, using the caller's remote address from
        ' the request information.
        Dim returnValue As Boolean = False
        Try
            returnValue = EkContentRef.IsIPBanned(boardID, RequestInformationRef.RemoteIP)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Replaces banned words in a board post.
    ''' </summary>
    Public Function ReplaceWordsForBoardPosts(ByVal MessageText As String, ByVal boardID As Long) As String
        Dim returnValue As String = ""
        Try
            ' The word filtering is done by EkContentRef.ReplaceWordsForBoardReplies. This method
            ' forwards only the text and the board id.
            returnValue = EkContentRef.ReplaceWordsForBoardReplies(MessageText, boardID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Forwards every argument to the overload that takes one more parameter, passing -1 in that
    ''' position. CustomParams is Nothing when omitted.
    ''' </summary>
    Public Function RenderThreadedDiscussionRSS(ByVal objectID As Long,
                            ByVal objecttype As String,
                            ByVal URLpath As String,
                            ByVal HOST As String,
                            Optional ByVal CustomParams As CustomAttributeList = Nothing) As String
        Dim returnValue As String
        Try
            returnValue = RenderThreadedDiscussionRSS(objectID, objecttype, URLpath, HOST, -1, CustomParams)
        Catch ex As Exception
            EkException.ThrowException(ex)
            returnValue = String.Empty
        End Try
        Return returnValue
    End Function
#End Region

End Class
