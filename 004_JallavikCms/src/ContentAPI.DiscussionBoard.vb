Imports System.Web
Imports System.IO

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Permission
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.PagePermission
Imports Jallavik.Cms.XmlConfig
Imports Jallavik.Cms.Settings.User
Imports Jallavik.Cms.Settings.Content
Imports Jallavik.Cms.Settings


Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Methods"

#Region "Board/Forum/Topics/Post string creation"

    ''' <summary>
    ''' Builds the HTML shown after a reply is posted. It reads topicid, messageid, addlinktag and
    ''' LanguageID from CustomParams and loads the topic through GetTopicbyIDForEdit. It then emits
    ''' a stylesheet link, a breadcrumb of board, forum and topic, a pending notice, and a link back
    ''' to the topic's posts. A script and a button both go to that same URL, and the script
    ''' redirects after five seconds. If the topic lookup returns Nothing, nothing is appended and
    ''' the result is an empty string.
    ''' </summary>
    Public Function GetDiscussionBoard_PostReply(ByVal boardID As Long, _
                                                 ByVal scUniqueID As String, _
                                                 ByVal ShowMode As String, _
                                                 ByVal urlpath As String, _
                                                 ByVal urlparams As Specialized.NameValueCollection, _
                                                 ByRef CustomParams As CustomAttributeList) As String

        Dim sbContent As New System.Text.StringBuilder
        Dim TopicID As Long = 0
        Dim MessageID As Long = 0
        Dim RepostURL As String = ""
        Dim addLinkTag As Boolean = True

        ' The request's content language is captured before any work so the Finally block can
        ' compare against it and put it back.
        Dim OriginalLanguage As Integer = EkContentRef.RequestInformation.ContentLanguage
        ' Stays 0 when no LanguageID attribute is given, and that 0 is passed unchanged to the
        ' topic lookup.
        Dim LanguageID As Integer
        Dim Tstr As String = String.Empty

        Try

            Dim discBoard As DiscussionBoard

            With EkContentRef

                ' Each attribute is converted only if present. A value that does not parse, such
                ' as a non-numeric topicid, throws and goes to the Catch block.
                If (CustomParams.GetItemByName("topicid").DoesAtrributeExist) Then
                    TopicID = Convert.ToInt64(CustomParams.GetItemByName("topicid").Value)
                End If

                If (CustomParams.GetItemByName("messageid").DoesAtrributeExist) Then
                    MessageID = Convert.ToInt64(CustomParams.GetItemByName("messageid").Value)
                End If

                If (CustomParams.GetItemByName("addlinktag").DoesAtrributeExist) Then
                    addLinkTag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
                End If

                If (CustomParams.GetItemByName("LanguageID").DoesAtrributeExist) Then
                    LanguageID = Convert.ToInt32(CustomParams.GetItemByName("LanguageID").Value)
                End If

                ' TopicID is 0 when the topicid attribute is absent. The lookup takes the ID as a
                ' string.
                discBoard = .GetTopicbyIDForEdit(CStr(TopicID), LanguageID)

                ' A theme attribute replaces the loaded stylesheet before the link tag is written,
                ' so the theme value is what gets linked and copied back into CustomParams.
                If (CustomParams.GetItemByName("theme").DoesAtrributeExist) Then
                    Tstr = CStr(CustomParams.GetItemByName("theme").Value)
                    If discBoard IsNot Nothing Then discBoard.StyleSheet = Tstr
                End If


                If Not (discBoard Is Nothing) Then
                    If addLinkTag Then
                        ' SitePath and the stylesheet are joined with no separator added, then
                        ' HTML-encoded. For example, "/site/" and "themes/a.css" give
                        ' "/site/themes/a.css".
                        sbContent.Append("<link href=""" + EkFunctions.HtmlEncode(SitePath + discBoard.StyleSheet) + """ rel=""stylesheet"" type=""text/css"" />")
                    End If

                    ' The stylesheet is written back into CustomParams, creating the attribute if
                    ' needed, so the caller's attribute list carries the resolved stylesheet after
                    ' this call.
                    If Not (CustomParams.GetItemByName("stylesheet").DoesAtrributeExist) Then
                        CustomParams.Add("stylesheet")
                    End If
                    CustomParams.GetItemByName("stylesheet").Value = discBoard.StyleSheet

                    sbContent.Append("<p class='navlinks'>").Append(Environment.NewLine)
                    If Not (discBoard Is Nothing) Then
                        ' Each breadcrumb link passes the same ten-name array to geturlstring,
                        ' with a different value array each time. The board link passes an empty
                        ' value array and shows the board name.
                        sbContent.Append("<a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String(9) {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {}, urlparams)).Append(""">" + EkFunctions.HtmlEncode(discBoard.Name) + "</a>").Append(Environment.NewLine)
                        If Not (discBoard.Forums Is Nothing) Then
                            ' Only the first forum is used for the middle breadcrumb link, and it
                            ' is added only when that entry is not Nothing.
                            If Not (discBoard.Forums(0) Is Nothing) Then
                                sbContent.Append("&#187;").Append(Environment.NewLine)
                                ' The forum link passes "topics" and the forum's Id as its values.
                                sbContent.Append("<a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String(9) {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"topics", discBoard.Forums(0).Id.ToString()}, urlparams)).Append(""">" + EkFunctions.HtmlEncode(discBoard.Forums(0).Name) + "</a>").Append(Environment.NewLine)
                                If Not (discBoard.Forums(0).Topics) Is Nothing Then
                                    If Not (discBoard.Forums(0).Topics(0) Is Nothing) Then
                                        sbContent.Append("&#187;").Append(Environment.NewLine)
                                        ' The topic link passes "posts", a blank second value, and
                                        ' the topic's Id as the third value, and shows the topic
                                        ' title.
                                        sbContent.Append("<a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String(9) {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"posts", "", discBoard.Forums(0).Topics(0).Id.ToString()}, urlparams)).Append(""">" + EkFunctions.HtmlEncode(discBoard.Forums(0).Topics(0).Title) + "</a>").Append(Environment.NewLine)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The table's labels are looked up with the request's content language, not
                    ' with the LanguageID attribute used for the topic lookup.
                    sbContent.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                    sbContent.Append("<tr>").Append(Environment.NewLine)
                    sbContent.Append("   <td class=""header1 ekHeader1"" colspan=""2"">").Append(EkMsgRef.GetMessageForLanguage("atl btn add reply", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                    sbContent.Append("</tr>").Append(Environment.NewLine)
                    sbContent.Append("<tr>").Append(Environment.NewLine)
                    sbContent.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(Environment.NewLine)
                    sbContent.Append("   <td class=""post ekPostReply"">")

                    ' The value array has nine entries; its eighth and ninth values, "-1" and
                    ' "tellara", sit at the same positions as the "page" and "tellara" names in
                    ' the name array. The fragment "#post" plus MessageID is appended, so
                    ' MessageID 42 gives a URL ending in "#post42". With no messageid attribute it
                    ' ends in "#post0".
                    RepostURL = EkFunctions.HtmlEncode(urlpath) + geturlstring(New String(9) {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"posts", "", TopicID.ToString(), "", "", "", "", "-1", "tellara"}, urlparams) + "#post" + MessageID.ToString()
                    sbContent.Append("<div class=""ek_subaddtop"">").Append(EkMsgRef.GetMessageForLanguage("lbl forum post pending", RequestInformationRef.ContentLanguage)).Append("</div><br/>")
                    sbContent.Append("<div class=""ek_subaddlink""><a href=""" + RepostURL + """>").Append(EkMsgRef.GetMessageForLanguage("lbl click proceed", RequestInformationRef.ContentLanguage)).Append("</a></div>")
                    sbContent.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                    ' RepostURL holds HTML-encoded text, so it is decoded first. It is then
                    ' JavaScript-encoded twice. The inner pass protects the single-quoted string
                    ' inside the code that setTimeout evaluates, and the outer pass protects the
                    ' double-quoted string that holds that code. The redirect fires after 5000
                    ' milliseconds.
                    sbContent.Append("   setTimeout(""location.href='" + HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(RepostURL))) + "'"",5000); ").Append(Environment.NewLine)
                    sbContent.Append("</script>").Append(Environment.NewLine)
                    sbContent.Append("</td>").Append(Environment.NewLine)
                    sbContent.Append("</tr>").Append(Environment.NewLine)


                    sbContent.Append("<tr>").Append(Environment.NewLine)
                    ' The onclick handler is inside an HTML attribute, so the decoded URL is
                    ' JavaScript-encoded for the single-quoted string and then HTML-encoded for
                    ' the attribute. The button's label is padded with a space on each side.
                    sbContent.Append("   <td class=""header1 ekHeader1"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value="" ").Append(EkMsgRef.GetMessageForLanguage("lbl proceed", RequestInformationRef.ContentLanguage)).Append(" "" class=""pbutton"" onclick=""javascript:window.location.href='" + EkFunctions.HtmlEncode(HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(RepostURL))) + "'; return false;"" /></td>").Append(Environment.NewLine)
                    sbContent.Append("</tr>").Append(Environment.NewLine)

                    sbContent.Append("</table>").Append(Environment.NewLine)
                End If
            End With


        Catch ex As Exception
            ' Every failure in the Try block, including bad attribute conversions and a failed
            ' topic lookup, goes to EkException.ThrowException. The Finally block still runs
            ' afterwards.
            EkException.ThrowException(ex)
        Finally
            'set the content language back if we changed it
            If (OriginalLanguage <> EkContentRef.RequestInformation.ContentLanguage) Then
                ' If anything during rendering changed the request's content language, it is set
                ' back here. This keeps later work on the same request using the language that was
                ' in effect on entry.
                EkContentRef.RequestInformation.ContentLanguage = OriginalLanguage
            End If
        End Try
        ' Returns an empty string when no topic was found.
        Return (sbContent.ToString)
    End Function

    ''' <summary>
    ''' None of the ShowMode branches appends anything, so the result is always an empty string. A
    ''' Nothing ShowMode throws on the lowercase call.
    ''' </summary>
    Public Function GetWikiString(ByVal boardID As Long, _
                                       ByVal scUniqueID As String, _
                                       ByVal ShowMode As String, _
                                       ByVal urlpath As String, _
                                       ByVal urlparams As Specialized.NameValueCollection, _
                                       ByRef CustomParams As CustomAttributeList) As String

        Dim sbContent As New System.Text.StringBuilder
        Dim ShowMode_lower As String = ShowMode.ToLowerInvariant

        Select Case ShowMode_lower

            Case "index"
                Exit Select

            Case "recent"

            Case "search"

            Case Else
                Exit Select
        End Select

        Return (sbContent.ToString)
    End Function

    ''' <summary>
    ''' Turns a theme path into a folder path that ends in "/". An empty theme gives "". A theme
    ''' starting with "/" is prefixed with SitePath unless SitePath is "/" itself, and any "//" is
    ''' then collapsed. For example, SitePath "/site/" with "/themes/blue" gives
    ''' "/site//themes/blue", then "/site/themes/blue", and finally "/site/themes/blue/".
    ''' </summary>
    Private Function GetTheme(ByVal _theme As String) As String
        Dim theme_path As String = ""
        If _theme.Length > 0 Then
            If _theme.StartsWith("/") AndAlso SitePath <> "/" Then
                _theme = SitePath & _theme
                _theme = _theme.Replace("//", "/")
            End If
            theme_path = _theme & "/"
        End If
        Return theme_path
    End Function

    Public Function GetDiscussionBoardString(ByVal boardID As Long, _
                                                 ByVal scUniqueID As String, _
                                                 ByVal ShowMode As String, _
                                                 ByVal urlpath As String, _
                                                 ByVal urlparams As Specialized.NameValueCollection, _
                                                 ByRef CustomParams As CustomAttributeList, _
                                             ByVal page As System.Web.UI.Page) As String

        ' Overload that turns thread rating off and forwards everything else unchanged.
        Return Me.GetDiscussionBoardString(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams, False, page)

    End Function

    Public Function GetDiscussionBoardString(ByVal boardID As Long, _
                                             ByVal scUniqueID As String, _
                                             ByVal ShowMode As String, _
                                             ByVal urlpath As String, _
                                             ByVal urlparams As Specialized.NameValueCollection, _
                                             ByRef CustomParams As CustomAttributeList, _
                                             ByVal EnableThreadrating As Boolean, _
                                         ByVal page As System.Web.UI.Page) As String

        ' Overload that fills in the language from m_RequestInformation.ContentLanguage.
        Return Me.GetDiscussionBoardString(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams, EnableThreadrating, page, Me.m_RequestInformation.ContentLanguage)

    End Function

    ''' <summary>
    ''' Dispatches on ShowMode, compared case-insensitively, to the renderer for that mode and
    ''' returns its HTML. Any unrecognized or empty mode falls through to the board view. LanguageId
    ''' reaches only the forum and board renderers, and EnableThreadrating reaches only the forum
    ''' renderer.
    ''' </summary>
    Public Function GetDiscussionBoardString(ByVal boardID As Long, _
                                             ByVal scUniqueID As String, _
                                             ByVal ShowMode As String, _
                                             ByVal urlpath As String, _
                                             ByVal urlparams As Specialized.NameValueCollection, _
                                             ByRef CustomParams As CustomAttributeList, _
                                             ByVal EnableThreadrating As Boolean, _
                                             ByVal page As System.Web.UI.Page, _
                                             ByVal LanguageId As Integer) As String

        Dim sbContent As New System.Text.StringBuilder
        Dim ShowMode_lower As String = ShowMode.ToLower

        Select Case ShowMode_lower
            Case "deletetopic"

                'mode to delete topics/posts
                sbContent.Append(GetDiscussionBoard_DeleteTopic(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            Case "approvetopic"

                'mode to approve topics
                sbContent.Append(GetDiscussionBoard_ApproveTopic(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            Case "postreply"

                'mode to create a reply post to a topic

                sbContent.Append(GetDiscussionBoard_PostReply(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            ' The topic and forum modes read page.Header, so page must not be Nothing for these
            ' modes.
            Case "topic"


                'mode to view topic post

                sbContent.Append(GetDiscussionBoard_Topic(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams, page.Header))


            Case "reportmessage"


                'mode to post report message

                sbContent.Append(GetDiscussionBoard_ReportPost(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            Case "approvemessage"


                'mode to approve messages or messages

                sbContent.Append(GetDiscussionBoard_ApprovePost(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            Case "moderate"
                ' mode to moderate post or topic
                sbContent.Append(GetDiscussionBoard_Moderate(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            Case "pmessage"
                ' mode to view private messages
                sbContent.Append(GetDiscussionBoard_PMessages(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            Case "messages"
                'mode to view multple messages for discussion board

                sbContent.Append(GetDiscussionBoard_Messages(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            Case "forum"
                'mode to show forum for discussion board

                Dim ForumID As Long = 0
                Dim CurrentPage As Integer = 1
                Dim SortBy As String = ""
                Dim PageSize As Int32 = RequestInformationRef.PagingSize


                ' The defaults of forum 0, page 1, no sort order and the request's paging size
                ' apply only when CustomParams has no attribute list. Otherwise forumid,
                ' currentpage and sortby are read and converted unconditionally.
                If (CustomParams.AttributeList IsNot Nothing) Then
                    ForumID = Convert.ToInt64(CustomParams.GetItemByName("forumid").Value)
                    CurrentPage = Convert.ToInt32(CustomParams.GetItemByName("currentpage").Value)
                    SortBy = CStr(CustomParams.GetItemByName("sortby").Value)
                End If

                ' A pagesize attribute overrides the request's paging size only when it is
                ' actually present.
                If (CustomParams.GetItemByName("pagesize").DoesAtrributeExist) Then
                    PageSize = Convert.ToInt32(CustomParams.GetItemByName("pagesize").Value)
                End If


                sbContent.Append(GetForumStringbyID(ForumID, urlpath, urlparams, CurrentPage, SortBy, PageSize, CustomParams, EnableThreadrating, page.Header, LanguageId))

            Case "profile"
                'mode to show user profile 
                Dim userid As Long = 0
                Dim showposts As Integer = 0
                Dim excludeboardIDs As String = ""

                ' Follows the same pattern as the forum branch: userid, showposts and excludelist
                ' are read only when an attribute list exists, and otherwise keep 0, 0 and "".
                If (CustomParams.AttributeList IsNot Nothing) Then
                    userid = Convert.ToInt64(CustomParams.GetItemByName("userid").Value)
                    showposts = Convert.ToInt32(CustomParams.GetItemByName("showposts").Value)
                    excludeboardIDs = CStr(CustomParams.GetItemByName("excludelist").Value)
                End If
                sbContent.Append(GetMemberProfile(userid, boardID, showposts, urlpath, excludeboardIDs, urlparams, CustomParams))

            Case "managenotification"
                sbContent.Append(GetDiscussionBoard_ManageNotification(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))

            ' Covers "board", which GetDiscussionBoardStringbyID passes indirectly, as well as any
            ' mode not matched above. The page object and LanguageId are passed through.
            Case Else
                sbContent.Append(GetDiscussionBoard_Board(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams, page, LanguageId))
        End Select


        Return (sbContent.ToString)
    End Function

    ''' <summary>
    ''' Generates a Discussion board string Id and host path
    ''' </summary>
    ''' <param name="boardID">The board ID to load.</param>
    ''' <param name="URLpath">The host URL to navigate links to.</param>
    ''' <returns>A string containing the Discussion board if found</returns>
    Public Function GetDiscussionBoardStringbyID(ByVal boardID As Long, ByVal URLpath As String) As String

        ' Forwards with no page object.
        Return Me.GetDiscussionBoardStringbyID(boardID, URLpath, Nothing)

    End Function

    ''' <summary>
    ''' Generates a Discussion board string Id and host path
    ''' </summary>
    ''' <param name="boardID">The board ID to load.</param>
    ''' <param name="URLpath">The host URL to navigate links to.</param>
    ''' <param name="page">The page the board is rendered on.</param>
    ''' <returns>A string containing the Discussion board if found</returns>
    Public Function GetDiscussionBoardStringbyID(ByVal boardID As Long, ByVal URLpath As String, ByVal page As System.Web.UI.Page) As String

        ' Renders the board view directly with an empty unique ID and a fresh empty
        ' NameValueCollection and CustomAttributeList, so no attribute-driven options apply.
        Return Me.GetDiscussionBoard_Board(boardID, "", "board", URLpath, New Specialized.NameValueCollection, New CustomAttributeList, page)

    End Function

    Public Function GetDiscussionBoard_Board(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, _
                                     ByVal urlpath As String, ByVal urlparams As Specialized.NameValueCollection, _
                                     ByRef CustomParams As CustomAttributeList, ByVal page As System.Web.UI.Page) As String

        ' Fills in the language from Me.ContentLanguage, whereas the GetDiscussionBoardString
        ' overload reads m_RequestInformation.ContentLanguage instead.
        Return Me.GetDiscussionBoard_Board(boardID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams, page, Me.ContentLanguage)

    End Function

#End Region

#End Region

End Class
