Imports System.Collections.Specialized
Imports System.Web.UI.HtmlControls
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Organization

Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Private Helper function for GetDiscussionBoard_ApprovePost(), GetDiscussionBoard_ReportPost()"

    ''' <summary>
    ''' Approves a pending forum post and returns the result page as an HTML string. The post is
    ''' named by the "messageid" custom parameter, which is read as a task ID. The caller must be
    ''' logged in and must pass two permission checks: one on the board folder and one on the post's
    ''' content item. On success the task's state goes from 5 to 7 and is saved, and the page sends
    ''' the user back to the thread after five seconds. On failure it shows a localized error. An
    ''' unknown board gives an empty string.
    ''' </summary>
    Public Function GetDiscussionBoard_ApprovePost(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim sb As New System.Text.StringBuilder
        Dim Topictask As Jallavik.Cms.Content.EkTask
        Dim board As DiscussionBoard
        Dim TopicID As Long = 0
        Dim taskId As Long = 0
        Dim bApproved As Boolean = False
        Dim PostErr As String = ""
        Dim CurrentPageNo As Integer = 1
        Dim RedirectLink As String = ""
        Dim DoAddLinkTag As Boolean = True
        ' Captured before anything can change the shared request language, so the Finally block
        ' can put it back. Message lookups in this method read
        ' RequestInformationRef.ContentLanguage, so switching it further down localizes them for
        ' the post.
        Dim SavedLanguage As Integer = Me.RequestInformationRef.ContentLanguage
        ' Not initialized, so it stays 0 when no "LanguageID" parameter is supplied. The switch to
        ' the post's own language below happens only when the caller passes -1 explicitly.
        Dim ContentLanguage As Integer
        Try
            ' GetBoardbyID may return Nothing. Every rendering step below sits inside the Nothing
            ' check, so an unknown board produces no markup at all.
            board = Me.EkContentRef.GetBoardbyID(boardID)
            Dim sitepath As String = Me.SitePath
            Dim apppath As String = Me.AppPath
            Dim theme As String = ""
            ' A "theme" parameter replaces the board's stylesheet for this rendering only. The
            ' value is later written back into CustomParams as "stylesheet", so the caller can see
            ' which sheet was used.
            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                theme = CType(CustomParams.GetItemByName("theme").Value, String)
                If Not board Is Nothing Then board.StyleSheet = theme
            End If
            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                ' Convert.ToBoolean throws on text other than True or False. That exception
                ' reaches the outer Catch, and the page is not rendered.
                DoAddLinkTag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If
            If CustomParams.GetItemByName("LanguageID").DoesAtrributeExist Then
                ContentLanguage = CType(CustomParams.GetItemByName("LanguageID").Value, Integer)
            End If
            If Not board Is Nothing Then
                If CustomParams.GetItemByName("messageid").DoesAtrributeExist Then
                    TopicID = CType(CustomParams.GetItemByName("messageid").Value, Long)
                    ' Anonymous users (UserId 0 or less) get the not-logged-in message, and no
                    ' task is loaded.
                    If Me.UserId > 0 Then
                        ' First gate: the CanAddToImageLib flag of the board's folder permissions
                        ' decides whether the user may moderate this board. Failing it gives the
                        ' not-a-moderator message, and the task is never read.
                        If Not (LoadPermissions(boardID, "folder", PermissionResultType.Common).CanAddToImageLib) Then
                            PostErr = Me.EkMsgRef.GetMessageForLanguage("msg not a moderator", Me.RequestInformationRef.ContentLanguage)
                        Else
                            Topictask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
                            ' GetTaskByID replaces the freshly constructed EkTask with the stored
                            ' task for the given message ID.
                            Topictask = Topictask.GetTaskByID(TopicID)
                            ' Only an explicit -1 makes the request language follow the post. Any
                            ' language change made here is undone in the Finally block.
                            If ContentLanguage = -1 Then
                                Me.RequestInformationRef.ContentLanguage = Topictask.LanguageID
                            End If
                            ' Second gate, on the post's own content item. A missing permission
                            ' record counts as a denial, while admins pass even without the
                            ' CanAddToImageLib flag.
                            Dim topicPerms As PermissionData = LoadPermissions(Topictask.ContentID, "content", PermissionResultType.Common)
                            If (topicPerms Is Nothing) OrElse Not (topicPerms.CanAddToImageLib OrElse topicPerms.IsAdmin) Then
                                PostErr = Me.EkMsgRef.GetMessageForLanguage("msg not a moderator", Me.RequestInformationRef.ContentLanguage)
                            ElseIf (Topictask.TaskTypeID = 13 And Topictask.State = 5) Then
                                ' The host URL and URL path are stored on the task before
                                ' UpdateTask saves it. taskId takes the task's ContentID rather
                                ' than its task ID, because that value goes into the redirect link
                                ' beside "posts".
                                Topictask.State = 7
                                Topictask.HostURL = Me.RequestInformationRef.HostUrl
                                Topictask.URLpath = urlpath
                                taskId = Topictask.ContentID
                                Topictask.UpdateTask()
                                bApproved = True
                            Else
                                PostErr = Me.EkMsgRef.GetMessageForLanguage("msg post is already approved", Me.RequestInformationRef.ContentLanguage)
                            End If
                        End If
                    Else
                        PostErr = Me.EkMsgRef.GetMessageForLanguage("lbl not logged in", Me.RequestInformationRef.ContentLanguage)
                    End If
                Else
                    PostErr = Me.EkMsgRef.GetMessageForLanguage("msg forum no message", Me.RequestInformationRef.ContentLanguage)
                End If
                ' The page number only affects the redirect link built below. It defaults to 1
                ' when the parameter is absent.
                If CustomParams.GetItemByName("currentpage").DoesAtrributeExist Then
                    CurrentPageNo = CType(CustomParams.GetItemByName("currentpage").Value, Integer)
                End If
                Dim lstForums As DiscussionForum() = board.Forums
                ' When GetTheme returns an empty string, a path is derived from the board
                ' stylesheet's directory, with backslashes turned into slashes and a trailing
                ' slash added. For example, "themes\blue\board.css" gives sitepath &
                ' "themes/blue/". If the stylesheet is empty, or its directory cannot be read, the
                ' threadeddisc themes folder under the application path is used instead.
                Dim theme_abs_dir As String = GetTheme(theme)
                Dim site_theme_rel_path As String
                If (theme_abs_dir.Length <= 0) Then
                    If (board.StyleSheet <> "") Then
                        Try
                            theme_abs_dir = IO.Path.GetDirectoryName(board.StyleSheet)
                            If (theme_abs_dir.Length > 0) Then
                                theme_abs_dir = theme_abs_dir.Replace("\", "/")
                                theme_abs_dir = theme_abs_dir & "/"
                            End If
                            site_theme_rel_path = sitepath & theme_abs_dir
                        Catch ex As Exception
                            site_theme_rel_path = apppath & "/threadeddisc/themes/"
                        End Try
                    Else
                        site_theme_rel_path = apppath & "/threadeddisc/themes/"
                    End If
                End If
                ' The stylesheet is prefixed with the site path, so board.StyleSheet is treated as
                ' relative to the site root. Callers that already include the sheet can pass
                ' addlinktag=false.
                If (DoAddLinkTag) Then
                    sb.Append("<link href=""" & sitepath & board.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If
                ' The "stylesheet" attribute is created if it is absent and then always set.
                ' CustomParams is ByRef, so the caller reads back the stylesheet actually used.
                If Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = CType(board.StyleSheet, Object)
                sb.Append("<p class='navlinks'>").Append(Environment.NewLine)
                ' The board link HTML-encodes urlpath and appends the query from geturlstring.
                ' That call gets the three dynamic parameter names held in CustomParams plus fixed
                ' keys, and an empty value list.
                sb.Append("   <a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {}, urlparams)).Append(""">" & board.Name & "</a>").Append(Environment.NewLine)
                sb.Append("</p>").Append(Environment.NewLine)
                sb.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                sb.Append("<tr>").Append(Environment.NewLine)
                sb.Append("<td align=""right"">").Append(Environment.NewLine)
                sb.Append("<div class=""ekForumButtonWrapper"">").Append(Environment.NewLine)
                ' The search button passes the same key list to geturlstring, with the single
                ' value "search".
                sb.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""").Append(Me.EkMsgRef.GetMessageForLanguage("alt search forum", Me.RequestInformationRef.ContentLanguage)).Append(""" href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"search"}, urlparams)).Append(""">" & Me.EkMsgRef.GetMessageForLanguage("caption search forum", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                sb.Append("</div>").Append(Environment.NewLine)
                sb.Append("</td>").Append(Environment.NewLine)
                sb.Append("</tr>").Append(Environment.NewLine)
                sb.Append("</table>").Append(Environment.NewLine)
                ' Display the post reply form
                sb.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                sb.Append("<tr>").Append(Environment.NewLine)
                sb.Append("   <td class=""header1 ekHeader1"" colspan=""2"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl approve post", Me.RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                sb.Append("</tr>").Append(Environment.NewLine)
                sb.Append("<tr>").Append(Environment.NewLine)
                sb.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(Environment.NewLine)
                sb.Append("   <td class=""post ekPostApprove"">")
                If bApproved = True Then
                    ' RedirectLink is HTML-encoded for use in href attributes. The page value is
                    ' included whenever CurrentPageNo is positive, so page 1 gives "1". ReportPost
                    ' uses a threshold of 1 instead and leaves page 1 out.
                    RedirectLink = EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"posts", "", taskId.ToString, "", "", "", "", CType(IIf(CurrentPageNo > 0, CurrentPageNo.ToString, ""), String)}, urlparams)
                    sb.Append("<div class=""ek_subaddtop"">").Append(Me.EkMsgRef.GetMessageForLanguage("msg forum approved post", Me.RequestInformationRef.ContentLanguage)).Append("</div><br/>")
                    sb.Append("<div class=""ek_subaddlink""><a href=""" & RedirectLink & """>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl click proceed", Me.RequestInformationRef.ContentLanguage)).Append("</a></div>")
                    sb.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                    ' The link is HTML-decoded back to a plain URL and then
                    ' JavaScript-string-encoded twice. One pass covers the single-quoted URL
                    ' inside the code string, and one covers the double-quoted code string that
                    ' setTimeout receives. The redirect fires after 5000 ms.
                    sb.Append("   setTimeout(""location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.JavaScriptStringEncode(Jallavik.Cms.Common.EkFunctions.HtmlDecode(RedirectLink))) & "'"",5000); ").Append(Environment.NewLine)
                    sb.Append("</script>").Append(Environment.NewLine)
                Else
                    ' PostErr holds a localized message from EkMsgRef and is written without
                    ' further encoding.
                    sb.Append("<div class=""ek_subaddtop"">" & PostErr & "</div><br/>")
                End If
                sb.Append("</td>").Append(Environment.NewLine)
                sb.Append("</tr>").Append(Environment.NewLine)
                sb.Append("<tr>").Append(Environment.NewLine)
                ' The Proceed button uses the same decoded URL, JavaScript-encoded once and then
                ' HTML-encoded for the onclick attribute. When approval failed, RedirectLink is
                ' still empty, so the button sets location.href to an empty string.
                sb.Append("   <td class=""header1 ekHeader1"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value="" Proceed "" class=""pbutton"" onclick=""javascript:window.location.href='" & EkFunctions.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(Jallavik.Cms.Common.EkFunctions.HtmlDecode(RedirectLink))) & "'; return false;"" /></td>").Append(Environment.NewLine)
                sb.Append("</tr>").Append(Environment.NewLine)
                sb.Append("</table>").Append(Environment.NewLine)
            Else
                sb.Append("")
            End If
        Catch ex As Exception
            ' Any failure, including a failed conversion of a custom parameter or a missing task,
            ' is handed to EkException.ThrowException. The Finally block still restores the
            ' request language.
            EkException.ThrowException(ex)
        Finally
            ' The saved language is written back only when it differs, which covers the -1 case
            ' where the post's language was applied.
            If (SavedLanguage <> Me.RequestInformationRef.ContentLanguage) Then
                Me.RequestInformationRef.ContentLanguage = SavedLanguage
            End If
        End Try
        Return (sb.ToString)
    End Function

    ''' <summary>
    ''' Reports a forum post to the board's moderators and renders a confirmation page. There is no
    ''' permission check beyond being logged in. The task must be of type 13 and in state 7, the
    ''' state ApprovePost assigns. Before NotifyModerators is called with ShowMode, an empty host
    ''' URL, URL path, group ID or group parameter on the task is filled in from the request or from
    ''' CustomParams. Unlike ApprovePost, the page has no Proceed button row.
    ''' </summary>
    Public Function GetDiscussionBoard_ReportPost(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim sb As New System.Text.StringBuilder
        Dim Cont As Jallavik.Cms.Content.EkContent
        Dim Topictask As Jallavik.Cms.Content.EkTask
        Dim board As DiscussionBoard
        Dim TopicID As Long = 0
        Dim taskId As Long = 0
        Dim bReported As Boolean = False
        Dim PostErr As String = ""
        Dim CurrentPageNo As Integer = 1
        Dim RedirectLink As String = ""
        Dim DoAddLinkTag As Boolean = True
        Dim SavedLanguage As Integer = Me.RequestInformationRef.ContentLanguage
        Dim ContentLanguage As Integer
        ' -1 and the empty string mean "not supplied". These values only fill task fields that are
        ' themselves unset.
        Dim GroupID As Long = -1
        Dim GroupParameter As String = String.Empty

        Try
            Cont = Me.EkContentRef
            board = Cont.GetBoardbyID(boardID)
            Dim sitepath As String = Me.SitePath
            Dim apppath As String = Me.AppPath
            Dim theme As String = ""
            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                theme = CType(CustomParams.GetItemByName("theme").Value, String)
                If Not board Is Nothing Then board.StyleSheet = theme
            End If
            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                DoAddLinkTag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If
            If CustomParams.GetItemByName("LanguageID").DoesAtrributeExist Then
                ContentLanguage = CType(CustomParams.GetItemByName("LanguageID").Value, Integer)
            End If
            If CustomParams.GetItemByName("GroupID").DoesAtrributeExist Then
                GroupID = CType(CustomParams.GetItemByName("GroupID").Value, Long)
            End If
            If CustomParams.GetItemByName("GroupParameter").DoesAtrributeExist Then
                GroupParameter = CType(CustomParams.GetItemByName("GroupParameter").Value, String)
            End If

            If Not board Is Nothing Then
                If CustomParams.GetItemByName("messageid").DoesAtrributeExist Then
                    ' Here "messageid" goes straight into taskId. TopicID later takes the task's
                    ' ContentID for the redirect, the reverse of how ApprovePost uses the same
                    ' variable names.
                    taskId = CType(CustomParams.GetItemByName("messageid").Value, Long)
                    If Me.UserId > 0 Then
                        Topictask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
                        Topictask = Topictask.GetTaskByID(taskId)
                        If ContentLanguage = -1 Then
                            Me.RequestInformationRef.ContentLanguage = Topictask.LanguageID
                        End If
                        ' Only posts already in state 7 can be reported; any other task gets "msg
                        ' forum not a post". Assigning 7 again leaves the state unchanged.
                        If (Topictask.TaskTypeID = 13 And Topictask.State = 7) Then
                            Topictask.State = 7
                            TopicID = Topictask.ContentID
                            If (Topictask.HostURL.Length = 0) Then
                                Topictask.HostURL = Me.RequestInformationRef.HostUrl
                            End If
                            ' The port is appended whenever it is not "80", even when HostURL came
                            ' from the stored task. For example, "host" with port 8080 becomes
                            ' "host:8080".
                            If (Me.m_RequestInformation.HostPort <> "80") Then
                                Topictask.HostURL = Topictask.HostURL & ":" & Me.m_RequestInformation.HostPort
                            End If
                            If (Topictask.URLpath.Length = 0) Then
                                Topictask.URLpath = urlpath
                            End If

                            ' Values from CustomParams only fill gaps. A group ID or group
                            ' parameter already stored on the task is kept.
                            If ((GroupID <> -1) AndAlso (Topictask.GroupID = -1)) Then
                                Topictask.GroupID = GroupID
                            End If
                            If ((GroupParameter <> "") AndAlso (Topictask.GroupParameter = "")) Then
                                Topictask.GroupParameter = GroupParameter
                            End If

                            ' NotifyModerators receives the task as modified in memory. This
                            ' method never calls UpdateTask, so the filled-in fields are passed
                            ' along but not saved here.
                            Cont.NotifyModerators(Topictask, ShowMode)
                            bReported = True
                        Else
                            ' Messages in this method are looked up with ContentLanguage, which is
                            ' 0 when "LanguageID" is absent. They do not use the request language
                            ' that may have been switched to the post's language.
                            PostErr = Me.EkMsgRef.GetMessageForLanguage("msg forum not a post", ContentLanguage)
                        End If
                    Else
                        PostErr = Me.EkMsgRef.GetMessageForLanguage("lbl not logged in", ContentLanguage)
                    End If
                Else
                    PostErr = Me.EkMsgRef.GetMessageForLanguage("msg forum not a post", ContentLanguage)
                End If
                If CustomParams.GetItemByName("currentpage").DoesAtrributeExist Then
                    CurrentPageNo = CType(CustomParams.GetItemByName("currentpage").Value, Integer)
                End If
                ' Same theme-directory derivation as in ApprovePost: the stylesheet's directory
                ' with forward slashes, or the threadeddisc themes folder as fallback.
                Dim theme_abs_dir As String = GetTheme(theme)
                Dim site_theme_rel_path As String
                If (theme_abs_dir.Length <= 0) Then
                    If (board.StyleSheet <> "") Then
                        Try
                            theme_abs_dir = IO.Path.GetDirectoryName(board.StyleSheet)
                            If (theme_abs_dir.Length > 0) Then
                                theme_abs_dir = theme_abs_dir.Replace("\", "/")
                                theme_abs_dir = theme_abs_dir & "/"
                            End If
                            site_theme_rel_path = sitepath & theme_abs_dir
                        Catch ex As Exception
                            site_theme_rel_path = apppath & "/threadeddisc/themes/"
                        End Try
                    Else
                        site_theme_rel_path = apppath & "/threadeddisc/themes/"
                    End If
                End If

                If (DoAddLinkTag) Then
                    sb.Append("<link href=""" & sitepath & board.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If

                If Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist Then
                    CustomParams.Add("stylesheet")
                End If

                ' Writes the effective stylesheet back into the ByRef CustomParams for the caller,
                ' creating the attribute first if needed.
                CustomParams.GetItemByName("stylesheet").Value = CType(board.StyleSheet, Object)
                sb.Append("<p class='navlinks'>").Append(Environment.NewLine)
                sb.Append("   <a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {}, urlparams)).Append(""">" & board.Name & "</a>").Append(Environment.NewLine)
                sb.Append("</p>").Append(Environment.NewLine)
                sb.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                sb.Append("<tr>").Append(Environment.NewLine)
                sb.Append("<td align=""right"">").Append(Environment.NewLine)
                sb.Append("<div class=""ekForumButtonWrapper"">").Append(Environment.NewLine)
                sb.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""").Append(Me.EkMsgRef.GetMessageForLanguage("alt search forum", ContentLanguage)).Append(""" href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"search"}, urlparams)).Append(""">" & Me.EkMsgRef.GetMessageForLanguage("caption search forum", ContentLanguage) & "</a>").Append(Environment.NewLine)
                sb.Append("</div>").Append(Environment.NewLine)
                sb.Append("</td>").Append(Environment.NewLine)
                sb.Append("</tr>").Append(Environment.NewLine)
                sb.Append("</table>").Append(Environment.NewLine)

                sb.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                sb.Append("<tr>").Append(Environment.NewLine)
                sb.Append("   <td class=""header1 ekHeader1"" colspan=""2"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl report post", ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                sb.Append("</tr>").Append(Environment.NewLine)
                sb.Append("<tr>").Append(Environment.NewLine)
                sb.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(Environment.NewLine)
                sb.Append("   <td class=""post ekPostReport"">")
                If bReported = True Then
                    ' The page value is filled only for pages above 1. Returning to page 1
                    ' therefore leaves that slot empty.
                    RedirectLink = EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"posts", "", TopicID.ToString, "", "", "", "", CType(IIf(CurrentPageNo > 1, CurrentPageNo.ToString, ""), String)}, urlparams)
                    sb.Append("<div class=""ek_subaddtop"">").Append(Me.EkMsgRef.GetMessageForLanguage("msg post reported", ContentLanguage)).Append("</div><br/>")
                    sb.Append("<div class=""ek_subaddlink""><a href=""" & RedirectLink & """>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl click proceed", ContentLanguage)).Append("</a></div>")
                    sb.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                    ' Same double JavaScript encoding as ApprovePost: the URL is nested in a
                    ' single-quoted string inside the double-quoted string passed to setTimeout.
                    sb.Append("   setTimeout(""location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.JavaScriptStringEncode(Jallavik.Cms.Common.EkFunctions.HtmlDecode(RedirectLink))) & "'"",5000); ").Append(Environment.NewLine)
                    sb.Append("</script>").Append(Environment.NewLine)
                Else
                    sb.Append("<div class=""ek_subaddtop"">" & PostErr & "</div><br/>")
                End If
                sb.Append("</td>").Append(Environment.NewLine)
                sb.Append("</tr>").Append(Environment.NewLine)
                ' The table closes without a button row. The user leaves through the link or the
                ' five-second timer.
                sb.Append("</table>").Append(Environment.NewLine)
            Else
                sb.Append("")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (SavedLanguage <> Me.RequestInformationRef.ContentLanguage) Then
                Me.RequestInformationRef.ContentLanguage = SavedLanguage
            End If
        End Try
        Return (sb.ToString)
    End Function


#End Region

#Region "Private Helper function for all GetDiscussionBoard_Topic() "

    ''' <summary>
    ''' Builds a select element listing every forum of the board, for forwarding or moving a post.
    ''' It returns an empty string when the board has one forum or fewer. When board_id is positive,
    ''' dynamic_parameter=board_id is added to target_url, joined with "&amp;" if a query string is
    ''' already present and with "?" otherwise. For example, "f.aspx?x=1" with parameter "g" and id
    ''' 5 becomes "f.aspx?x=1&amp;g=5". The option whose Id equals ForumID is preselected.
    ''' </summary>
    Public Function GetForumListCode(ByVal identifier As String, ByVal ElementID As String, ByVal TopicID As Long, ByVal ForumID As Long, ByVal _Board As DiscussionBoard, ByVal target_url As String, ByVal board_id As Long, ByVal dynamic_parameter As String) As String
        ' Reading Length requires _Board.Forums to be non-Nothing. A board whose Forums is Nothing
        ' throws here.
        If (_Board.Forums.Length > 1) Then
            Dim frmListCode As New Text.StringBuilder
            Dim Fm As DiscussionForum
            If (board_id > 0) Then
                If (target_url.IndexOf("?") > -1) Then
                    target_url = target_url & "&" & dynamic_parameter & "=" & board_id
                Else
                    target_url = target_url & "?" & dynamic_parameter & "=" & board_id
                End If
            End If

            frmListCode.Append("<select name=""" & ElementID & "_" & identifier & """ onchange=")
            ' The "forward" identifier wires the select to ekfrm_ForwardTo with its own id and the
            ' URL. Any other identifier calls ekfrm_MovePost, which also receives TopicID. Both
            ' script functions must already be on the page.
            If (identifier = "forward") Then
                frmListCode.Append("""ekfrm_ForwardTo('" & ElementID & "_" & identifier & "', '" & target_url & "')""")
            Else
                frmListCode.Append("""ekfrm_MovePost('" & ElementID & "_" & identifier & "', " & TopicID & ", '" & target_url & "')""")
            End If
            frmListCode.Append("id=""" & ElementID & "_" & identifier & """>")
            For Each Fm In _Board.Forums
                frmListCode.Append("<option value=""" & Fm.Id & """")
                If (Fm.Id = ForumID) Then
                    frmListCode.Append(" selected")
                End If
                ' Forum names are HTML-encoded. Forum ids and target_url are written into the
                ' markup as they are.
                frmListCode.Append(">" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(Fm.Name) & "</option>")
            Next
            frmListCode.Append("</select>")
            Return (frmListCode.ToString)
        End If
        Return (String.Empty)
    End Function

    ''' <summary>
    ''' Renders one discussion topic: a breadcrumb of board, forum and topic, followed by one page
    ''' of replies drawn by _ReplyRender. A topic ID of 0 returns an empty string at once; any other
    ''' ID is first recorded through TopicViewed. The request language comes from the topic when
    ''' "LanguageID" is -1 and from the parameter otherwise, and it is restored in Finally.
    ''' Moderator status, taken from the topic's content permissions, is passed to GetTopic and to
    ''' the reply query.
    ''' </summary>
    Public Function GetDiscussionBoard_Topic(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByRef CustomParams As CustomAttributeList, ByVal header As HtmlHead) As String
        Dim sb As New System.Text.StringBuilder
        Dim topicId As Long = 0
        Dim topic As DiscussionBoard
        Dim replies As EkTasks = New EkTasks(RequestInformationRef)
        Dim topictask As EkTask = New EkTask(RequestInformationRef)
        Dim CurrentPage As Integer = 1
        Dim PagingSize As Integer = RequestInformationRef.PagingSize
        Dim Posted_postid As Long = 0
        Dim TotalReplies As Integer = 0
        Dim perms As PermissionData
        Dim IsModerator As Boolean = False
        Dim DoAddLinkTag As Boolean = True
        Dim SavedLanguage As Integer = Me.RequestInformationRef.ContentLanguage
        Dim themeName As String = String.Empty
        Dim TopicLanguageId As Integer

        Try
            If CustomParams.GetItemByName("topicid").DoesAtrributeExist Then
                topicId = Convert.ToInt64(CustomParams.GetItemByName("topicid").Value)
                If (topicId = 0) Then
                    ' Returning inside Try still runs Finally. The language has not been changed
                    ' yet at this point.
                    Return ("")
                Else
                    ' The view is recorded before the paging parameters are converted. A later
                    ' conversion failure therefore still leaves the view counted.
                    TopicViewed(topicId)
                End If
            End If

            If CustomParams.GetItemByName("pagesize").DoesAtrributeExist Then
                ' A "pagesize" parameter overrides the PagingSize default taken from the request.
                PagingSize = Convert.ToInt32(CustomParams.GetItemByName("pagesize").Value)
            End If

            If CustomParams.GetItemByName("currentpage").DoesAtrributeExist Then
                CurrentPage = Convert.ToInt32(CustomParams.GetItemByName("currentpage").Value)
            End If

            If CustomParams.GetItemByName("messageid").DoesAtrributeExist Then
                ' The "messageid" value is passed to GetTopicReplies as the posted message ID.
                Posted_postid = Convert.ToInt64(CustomParams.GetItemByName("messageid").Value)
            End If

            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                DoAddLinkTag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If

            If CustomParams.GetItemByName("LanguageID").DoesAtrributeExist Then
                TopicLanguageId = CType(CustomParams.GetItemByName("LanguageID").Value, Integer)
            End If

            ' Only an explicit -1 triggers the lookup by topic. Any other value, including the 0
            ' left when "LanguageID" is absent, becomes the request language directly.
            If (TopicLanguageId = -1) Then
                Me.RequestInformationRef.ContentLanguage = Me.EkContentRef.GetLanguageByTopicID(topicId)
            Else
                Me.RequestInformationRef.ContentLanguage = TopicLanguageId
            End If

            Dim Cont As Jallavik.Cms.Content.EkContent = Me.EkContentRef

            'If user is moderator
            perms = LoadPermissions(topicId, "content", PermissionResultType.Common)
            ' Permissions are loaded for every visitor and later handed to _ReplyRender. Only a
            ' logged-in user can be treated as a moderator, through CanAddToImageLib or IsAdmin.
            If (Me.UserId > 0) Then
                If (Not perms Is Nothing) AndAlso ((perms.CanAddToImageLib = True) Or (perms.IsAdmin = True)) Then
                    IsModerator = True
                End If
            End If
            ' The breadcrumb below treats the returned object's first forum as the current forum,
            ' and that forum's first topic as the current topic.
            topic = GetTopic(topicId, IsModerator, TopicLanguageId)

            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                themeName = CType(CustomParams.GetItemByName("theme").Value, String)
                ' A "theme" parameter replaces the topic's stylesheet for this rendering.
                If Not topic Is Nothing Then topic.StyleSheet = themeName
            End If

            Dim sitepath As String = Me.SitePath
            Dim apppath As String = Me.AppPath

            If (Not topic Is Nothing) Then
                If (DoAddLinkTag) Then
                    sb.Append("<link href=""" & sitepath & topic.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If
            End If

            ' The navlinks paragraph is opened and closed even when no topic was found, leaving it
            ' empty.
            sb.Append("<p class='navlinks'>").Append(Environment.NewLine)
            If Not (topic Is Nothing) Then
                If Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = CType(topic.StyleSheet, Object)
                ' Here "?" is inserted explicitly, and any leading "?" returned by geturlstring is
                ' trimmed so it is not doubled. The key list omits "tellara" and "pm", and the
                ' board name is HTML-encoded.
                sb.Append("<a href=""").Append(urlpath).Append("?" & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "objectid", "objecttype", "page", "m", "u"}, New String() {}, urlparams).TrimStart(New Char() {"?"c})).Append(""">" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(topic.Name) & "</a>").Append(Environment.NewLine)

                'populating forum link

                If (Not (topic.Forums Is Nothing)) Then
                    ' Each breadcrumb level is checked for Nothing. A missing forum ends the trail
                    ' after the board link, and a missing topic ends it after the forum link.
                    If (Not (topic.Forums(0) Is Nothing)) Then
                        sb.Append("&#187;").Append(Environment.NewLine)
                        ' The forum link passes the values "topics" and the forum Id to
                        ' geturlstring.
                        sb.Append("<a href=""").Append(urlpath).Append("?" & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "objectid", "objecttype", "page", "m", "u"}, New String() {"topics", topic.Forums(0).Id.ToString}, urlparams).TrimStart(New Char() {"?"c})).Append(""">" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(topic.Forums(0).Name) & "</a>").Append(Environment.NewLine)

                        'populating topic link
                        If (Not (topic.Forums(0).Topics Is Nothing)) Then
                            If (Not topic.Forums(0).Topics(0) Is Nothing) Then
                                sb.Append("&#187;").Append(Environment.NewLine)
                                ' The topic link passes "posts", an empty slot and the topic Id,
                                ' the same shape as the redirect links built in ApprovePost and
                                ' ReportPost.
                                sb.Append("<a href=""").Append(urlpath).Append("?" & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "objectid", "objecttype", "page", "m", "u"}, New String() {"posts", "", topic.Forums(0).Topics(0).Id.ToString}, urlparams).TrimStart(New Char() {"?"c})).Append(""">" & topic.Forums(0).Topics(0).Title & "</a>").Append(Environment.NewLine)
                            End If
                        End If
                    End If
                End If
            End If
            sb.Append("</p>").Append(Environment.NewLine)

            ' Get the replies to a original topic
            If (Not (topic Is Nothing)) Then
                ' Replaces the empty EkTasks created at the start with the replies for the
                ' requested page. The query uses the page size, posted message, moderator status
                ' and the topic language parameter. _ReplyRender then receives the same paging
                ' values with the permissions, CustomParams and page header.
                replies = topictask.GetTopicReplies(topicId, topic.Id, CurrentPage, Posted_postid, PagingSize, TotalReplies, IsModerator, TopicLanguageId)
                sb.Append(_ReplyRender(replies, scUniqueID, "", CurrentPage, PagingSize, TotalReplies, topicId, urlpath, topic, perms, urlparams, CustomParams, header))
            End If

        Catch ex As Exception
            ' Failures are handed to EkException.ThrowException, and the language is still
            ' restored in Finally.
            EkException.ThrowException(ex)
        Finally
            ' Puts back the request language saved on entry, undoing the topic-language switch
            ' made above.
            If (Me.RequestInformationRef.ContentLanguage <> SavedLanguage) Then
                Me.RequestInformationRef.ContentLanguage = SavedLanguage
            End If
        End Try
        Return (sb.ToString)
    End Function

#End Region

End Class
