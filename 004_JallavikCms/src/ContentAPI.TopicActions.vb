Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Commerce.EkApproval
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DocumentAPI
Imports Jallavik.Cms.Framework.Community
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Library
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Organization
Imports System.IO
Imports System.Web

Imports System.Text
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Membership
Imports Jallavik.Cms.Settings

Partial Public Class ContentAPI
    Inherits CommonApi
    '
    ' Moves a Forum post to another Forum.
    ' If user has access to ImageLibForum. Move may succeed. See b-61315
    '
    Public Sub MoveForumThread(ByVal TargetForumID As Long, ByVal ThreadID As Long)
        ' Permissions are loaded for the thread itself as a content item. Only administrators or
        ' users with CanAddToImageLib may move it. Anyone else gets an exception, and the move is
        ' not attempted.
        Dim pd As PermissionData = Me.LoadPermissions(ThreadID, "content", ContentAPI.PermissionResultType.Common)

        If pd.IsAdmin OrElse pd.CanAddToImageLib Then
            ' The thread moves in the current request's content language. The fourth argument is
            ' fixed at True here. MoveForumTopic passes the caller's bIsallowed in that position
            ' and does no permission check of its own.
            EkContentRef.MoveContentCommunityDocument(ThreadID, RequestInformationRef.ContentLanguage, TargetForumID, True, False)
        Else
            'throw access denied for unauthorized user
            Throw New Exception("Doh!")
        End If

    End Sub
    '
    ' Moves a full topic (all replies) to an alternate discussion forum.
    '
    Public Sub MoveForumTopic(ByVal TargetForumID As Long, ByVal ThreadID As Long, ByVal bIsallowed As Boolean, ByVal langID As Integer)
        ' The request language is saved so it can be put back after the move. The move call itself
        ' receives langID directly, so the temporary switch affects only what reads the request
        ' language during that call.
        Dim curreuntLang As Integer = RequestInformationRef.ContentLanguage
        ' Both 0 and -1 leave the request language as it is, but either is still passed to the
        ' move below. For example, langID 3 switches the request to 3 for the call, while langID
        ' -1 changes nothing.
        If (langID <> 0) And (langID <> -1) Then
            RequestInformationRef.ContentLanguage = langID
        End If
        ' No permission check is made here, so the caller decides through bIsallowed whether the
        ' move is allowed.
        EkContentRef.MoveContentCommunityDocument(ThreadID, langID, TargetForumID, bIsallowed, False)
        ' The saved language is restored only if the switch above changed it. If the move throws,
        ' this line is not reached and the request keeps langID.
        If curreuntLang <> RequestInformationRef.ContentLanguage Then
            RequestInformationRef.ContentLanguage = curreuntLang
        End If
    End Sub
    '
    ' Deletes one topic of the discussion board and displays the result cw21280
    '
    Public Function GetDiscussionBoard_DeleteTopic(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        ' Builds an HTML fragment that reports the deletion. The result is empty when no topic is
        ' found. bDenied becomes True for administrators and users with CanAddToImageLib. It is
        ' passed to GetTopicbyID and lets those users delete a topic whoever created it. bAllowed
        ' decides between the success markup and the message text.
        Dim db As DiscussionBoard
        Dim eContent As Content.EkContent
        Dim sAddPost As New System.Text.StringBuilder
        Dim bDenied As Boolean = False
        Dim TopicID As Long = 0
        Dim pd As PermissionData
        Dim bAllowed As Boolean = False
        Dim message As String = ""
        Dim redirectUrl As String = ""
        Dim fid As Long = 0
        Dim addlinktag As Boolean = True
        Dim langID As Integer
        ' Errors outside the inner delete block go to EkException.ThrowException. If that returns,
        ' whatever HTML was built up to that point is returned.
        Try
            eContent = Me.EkContentRef
            Dim sTheme As String = ""
            '
            ' Parse parameters
            If CustomParams.GetItemByName("topicid").DoesAtrributeExist Then
                ' Without a topicid attribute, TopicID stays 0. Text that is not a number makes
                ' Convert.ToInt64 throw into the outer Catch.
                TopicID = Convert.ToInt64(CustomParams.GetItemByName("topicid").Value)
            End If
            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                ' The link tag is added by default. The attribute text must parse as a Boolean,
                ' such as "True" or "False".
                addlinktag = System.Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If
            If CustomParams.GetItemByName("LanguageID").DoesAtrributeExist Then
                ' Without a LanguageID attribute, langID stays 0. The value -1 selects the topic's
                ' own language further down.
                langID = CustomParams.GetItemByName("LanguageID").Value
            End If
            '
            pd = Me.LoadPermissions(TopicID, "content", PermissionResultType.Common)
            ' Privileged users start with both flags True. Everyone else starts with bAllowed
            ' False, so they need the creator check below to reach the success message.
            If (pd.IsAdmin Or pd.CanAddToImageLib) Then
                bDenied = True
                bAllowed = True
            End If
            ' The topic is loaded with the privilege flag and the language. A Nothing result skips
            ' all output, so the method returns an empty string.
            db = eContent.GetTopicbyID(TopicID, bDenied, langID)
            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                sTheme = CustomParams.GetItemByName("theme").Value
                ' A theme attribute replaces the board's stylesheet. That value then feeds the
                ' link tag and the stylesheet custom parameter.
                If db IsNot Nothing Then db.StyleSheet = sTheme
            End If

            ' For -1, the request language comes from the first topic of the first forum on the
            ' board, or is looked up by topic id when no board was loaded. Any other value,
            ' including the default 0, is written to the request as it is.
            If langID = -1 Then
                If db IsNot Nothing Then
                    ' set language in request to the original language of the topic
                    RequestInformationRef.ContentLanguage = db.Forums(0).Topics(0).LanguageId
                Else
                    ' set language in request to the original language of the topic
                    RequestInformationRef.ContentLanguage = Me.EkContentRef.GetLanguageByTopicID(TopicID)
                End If
            Else
                RequestInformationRef.ContentLanguage = langID
            End If

            Dim sSiteURL As String = Me.SitePath
            Dim sAppPath As String = Me.AppPath
            ' Only a loaded board produces output. The forum id used for the redirect comes from
            ' the board's first forum.
            If (Not (db Is Nothing)) Then
                fid = db.Forums(0).Id
                ' The deletion uses the topic's own language, never langID, so a -1 request still
                ' deletes the right language version.
                Dim languageId As Integer = db.Forums(0).Topics(0).LanguageId
                'delete the topic
                Try
                    Dim tasks As New EkTasks(RequestInformationRef)
                    Dim task As New EkTask(RequestInformationRef)
                    Dim replycount As Integer = 0
                    ' The reply list decides whether deletion is tried. With fewer than two items,
                    ' nothing is deleted, no error is raised, and bAllowed keeps its earlier
                    ' value. A privileged user then still sees the success text.
                    tasks = task.GetTopicReplies(TopicID, 0, 1, 0, 1, replycount, True, langID)
                    If tasks.Count >= 2 Then
                        ' OrElse lets privileged users skip the creator check. Others may delete
                        ' only when the creator of the second item is the current user.
                        If bDenied OrElse tasks.Item(2).CreatedByUserID = Me.UserId Then
                            ' The delete options are keyed ContentID, Override and LangID, with
                            ' Override always True.
                            Dim cparams As New Collection
                            cparams.Add(TopicID, "ContentID")
                            cparams.Add(True, "Override")
                            cparams.Add(languageId, "LangID")
                            eContent.DeleteContentv2_0(cparams)
                            bAllowed = True
                        Else
                            ' The refusal text is localized in the request's content language. The
                            ' Catch just below turns it into the shown message.
                            Throw New Exception(EkMsgRef.GetMessageForLanguage("com: user does not have permission", RequestInformationRef.ContentLanguage))
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure in the delete block is shown to the user instead of propagating.
                    ' Setting bAllowed to False suppresses the redirect markup.
                    message = ex.Message
                    bAllowed = False
                End Try
                ' GetTheme is tried first. If it gives nothing, the stylesheet's folder is used
                ' with forward slashes and a trailing slash, prefixed by SitePath. For example,
                ' "themes\blue\site.css" becomes SitePath & "themes/blue/". A bare "site.css"
                ' gives SitePath alone. An empty stylesheet or a path error falls back to the
                ' application's threadeddisc themes folder.
                Dim themePath As String = GetTheme(sTheme)
                If (themePath.Length <= 0) Then
                    If db.StyleSheet <> "" Then
                        Try
                            themePath = IO.Path.GetDirectoryName(db.StyleSheet)
                            If (themePath.Length > 0) Then
                                themePath = themePath.Replace("\", "/")
                                themePath = themePath & "/"
                            End If
                            themePath = Me.SitePath & themePath
                        Catch ex As Exception
                            themePath = Me.AppPath & "/threadeddisc/themes/"
                        End Try
                    Else
                        themePath = Me.AppPath & "/threadeddisc/themes/"
                    End If
                End If
                '
                If (addlinktag) Then
                    ' The stylesheet URL is SitePath joined to the board's stylesheet,
                    ' attribute-encoded.
                    sAddPost.Append("<link href=""" & HttpUtility.HtmlAttributeEncode(sSiteURL & db.StyleSheet) & """ rel=""stylesheet"" type=""text/css"" />")
                End If
                ' The stylesheet item is created when missing so the next assignment has an item
                ' to set. The caller reads it back from CustomParams.
                If CustomParams.GetItemByName("stylesheet").DoesAtrributeExist = False Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = db.StyleSheet
                sAddPost.Append("<p class='navlinks'>").Append(System.Environment.NewLine)
                ' Each link here passes geturlstring the same list of parameter names: the three
                ' dynamic names from the custom parameters plus fixed ones. Only the second array
                ' differs: empty for the board link, "search" for the search link, and "topics"
                ' with the forum id for the redirect.
                sAddPost.Append("   <a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {}, urlparams)).Append(""">" & HttpUtility.HtmlEncode(db.Name) & "</a>").Append(System.Environment.NewLine)
                sAddPost.Append("</p>").Append(System.Environment.NewLine)
                ' search control
                sAddPost.Append("<table class=""command"" cellspacing=""0"" cellpadding=""0"" width=""100%"">").Append(System.Environment.NewLine) ' Search button
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                sAddPost.Append("<td class=""navlinks"" align=""left""></td>").Append(System.Environment.NewLine)
                sAddPost.Append("<td align=""right"">").Append(System.Environment.NewLine)
                ' The search link shows an image from the theme path resolved above.
                sAddPost.Append("<a title=""").Append(EkMsgRef.GetMessageForLanguage("alt search forum", RequestInformationRef.ContentLanguage)).Append(""" class=""imagelink"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"search"}, urlparams)).Append("""><img align=""middle"" alt="""" src='" & HttpUtility.HtmlAttributeEncode(themePath & "b_post_search.png") & "'/></a>").Append(System.Environment.NewLine)
                sAddPost.Append("</td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("</table>").Append(System.Environment.NewLine)
                ' ** end of search control **
                sAddPost.Append("<table class=""content"" cellspacing=""0"" cellpadding=""0"" width=""100%"">").Append(System.Environment.NewLine)
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                sAddPost.Append("   <td class=""header1"" align=""middle"" colspan=""2"">").Append(EkMsgRef.GetMessageForLanguage("btn delete topic", RequestInformationRef.ContentLanguage)).Append("</td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                sAddPost.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(System.Environment.NewLine)
                sAddPost.Append("   <td class=""post ekPostDeleteTopic"">")

                ' Success shows a confirmation, a proceed link and a script that navigates after
                ' 5000 milliseconds, that is five seconds.
                If (bAllowed) Then
                    ' urlpath is HTML-encoded inside redirectUrl. That is why the script and the
                    ' button decode it before JavaScript-encoding.
                    redirectUrl = EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"topics", fid.ToString()}, urlparams)
                    sAddPost.Append("<div class=""ek_subaddtop"">").Append(EkMsgRef.GetMessageForLanguage("lbl topic deleted", RequestInformationRef.ContentLanguage)).Append("</div><br/>")
                    sAddPost.Append("<div class=""ek_subaddlink""><a href=""" & redirectUrl & """>").Append(EkMsgRef.GetMessageForLanguage("lbl click proceed", RequestInformationRef.ContentLanguage)).Append("</a></div>")
                    sAddPost.Append("<script type=""text/javascript"" language=""Javascript"">").Append(System.Environment.NewLine)
                    sAddPost.Append("   setTimeout(""location.href='" & HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(redirectUrl))) & "'"",5000); ").Append(System.Environment.NewLine)
                    sAddPost.Append("</script>").Append(System.Environment.NewLine)
                Else
                    ' The message is empty when bAllowed is False but nothing threw. For example,
                    ' a non-creator whose reply list had fewer than two items gets an empty box.
                    sAddPost.Append("<div class=""ek_subaddtop"">" & message & "</div><br/>")
                End If

                sAddPost.Append("</td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                ' The proceed button uses redirectUrl, which stays an empty string on the failure
                ' path.
                sAddPost.Append("   <td class=""header1"" align=""middle"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value=""" & EkMsgRef.GetMessageForLanguage("lbl proceed", RequestInformationRef.ContentLanguage) & """ class=""pbutton"" onclick=""javascript:window.location.href='" & EkFunctions.HtmlEncode(HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(redirectUrl))) & "'; return false;"" /></td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("</table>").Append(System.Environment.NewLine)
            Else
                ' No board was found, so nothing is rendered.
                sAddPost.Append("")
            End If
        Catch ex As Exception
            ' Parsing, loading and theme errors end up here. Failures inside the delete block were
            ' already caught and turned into a message.
            EkException.ThrowException(ex)
        End Try
        Return sAddPost.ToString
    End Function
    '
    ' Approves one topic of the discussion board and displays the result cw21280
    '
    Public Function GetDiscussionBoard_ApproveTopic(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        ' This follows the delete method, with four differences. It also reads forumid, loads the
        ' topic for editing without the privilege flag, sets the language before checking
        ' permissions, and acts only on topics with status "I".
        Dim db As DiscussionBoard
        Dim eContent As Content.EkContent
        Dim sAddPost As New System.Text.StringBuilder
        Dim bDenied As Boolean = False
        Dim TopicID As Long = 0
        Dim pd As PermissionData
        Dim bAllowed As Boolean = False
        Dim message As String = ""
        Dim redirectUrl As String = ""
        Dim fid As Long = 0
        Dim addlinktag As Boolean = True
        Dim langID As Integer
        Try
            eContent = Me.EkContentRef
            Dim sTheme As String = ""
            '
            ' Parse parameters
            If CustomParams.GetItemByName("topicid").DoesAtrributeExist Then
                TopicID = Convert.ToInt64(CustomParams.GetItemByName("topicid").Value)
            End If
            If CustomParams.GetItemByName("forumid").DoesAtrributeExist Then
                ' Without forumid, fid stays 0 and the redirect goes to the topic's posts instead
                ' of the forum's topics.
                fid = Convert.ToInt64(CustomParams.GetItemByName("forumid").Value)
            End If
            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                addlinktag = System.Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If
            If CustomParams.GetItemByName("LanguageID").DoesAtrributeExist Then
                langID = CustomParams.GetItemByName("LanguageID").Value
            End If
            '
            db = eContent.GetTopicbyIDForEdit(TopicID, langID)
            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                sTheme = CustomParams.GetItemByName("theme").Value
                If db IsNot Nothing Then db.StyleSheet = sTheme
            End If
            ' languageId is set only on the -1 path and is not read afterwards.
            Dim languageId As Integer
            If langID = -1 Then
                If db IsNot Nothing Then
                    ' set language in request to the original language of the topic
                    languageId = db.Forums(0).Topics(0).LanguageId
                    RequestInformationRef.ContentLanguage = languageId
                Else
                    languageId = Me.EkContentRef.GetLanguageByTopicID(TopicID)
                    ' set language in request to the original language of the topic
                    RequestInformationRef.ContentLanguage = languageId
                End If
            Else
                RequestInformationRef.ContentLanguage = langID
            End If
            '
            'Check permissions
            pd = Me.LoadPermissions(TopicID, "content", PermissionResultType.Common)
            ' Same rule as deletion: administrators and users with CanAddToImageLib get both
            ' flags.
            If (pd.IsAdmin Or pd.CanAddToImageLib) Then
                bDenied = True
                bAllowed = True
            End If
            'End of permission check
            Dim sSiteURL As String = Me.SitePath
            Dim sAppPath As String = Me.AppPath
            If (Not (db Is Nothing)) Then
                ' approve the topic
                If db.Forums(0).Topics(0).Status = "I" And bDenied Then
                    Try
                        ' A failed approval shows the exception message and suppresses the
                        ' redirect.
                        eContent.ApproveTopic(TopicID)
                    Catch ex As Exception
                        message = ex.Message
                        bAllowed = False
                    End Try
                End If
                ' The theme path is resolved the same way as in the delete method, through
                ' GetTheme, then the stylesheet's folder, then the default themes folder.
                Dim themePath As String = GetTheme(sTheme)
                If (themePath.Length <= 0) Then
                    If db.StyleSheet <> "" Then
                        Try
                            themePath = IO.Path.GetDirectoryName(db.StyleSheet)
                            If (themePath.Length > 0) Then
                                themePath = themePath.Replace("\", "/")
                                themePath = themePath & "/"
                            End If
                            themePath = Me.SitePath & themePath
                        Catch ex As Exception
                            themePath = Me.AppPath & "/threadeddisc/themes/"
                        End Try
                    Else
                        themePath = Me.AppPath & "/threadeddisc/themes/"
                    End If
                End If
                '
                If (addlinktag) Then
                    sAddPost.Append("<link href=""" & HttpUtility.HtmlAttributeEncode(sSiteURL & db.StyleSheet) & """ rel=""stylesheet"" type=""text/css"" />")
                End If
                If CustomParams.GetItemByName("stylesheet").DoesAtrributeExist = False Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = db.StyleSheet
                sAddPost.Append("<p class='navlinks'>").Append(System.Environment.NewLine)
                sAddPost.Append("   <a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {}, urlparams)).Append(""">" & HttpUtility.HtmlEncode(db.Name) & "</a>").Append(System.Environment.NewLine)
                sAddPost.Append("</p>").Append(System.Environment.NewLine)
                ' search control
                sAddPost.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine) ' Search button
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                sAddPost.Append("<td align=""right"">").Append(System.Environment.NewLine)
                sAddPost.Append("<div class=""ekForumButtonWrapper"">").Append(System.Environment.NewLine)
                sAddPost.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""").Append(EkMsgRef.GetMessageForLanguage("alt search forum", RequestInformationRef.ContentLanguage)).Append(""" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"search"}, urlparams)).Append("""" & ">" & EkMsgRef.GetMessageForLanguage("caption search forum", RequestInformationRef.ContentLanguage) & "</a>").Append(System.Environment.NewLine)
                sAddPost.Append("</div>").Append(System.Environment.NewLine)
                sAddPost.Append("</td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("</table>").Append(System.Environment.NewLine)
                ' ** end of search control **
                sAddPost.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                sAddPost.Append("   <td class=""header1 ekHeader1"" colspan=""2"">").Append(EkMsgRef.GetMessageForLanguage("lbl approve topic", RequestInformationRef.ContentLanguage)).Append("</td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                sAddPost.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(System.Environment.NewLine)
                sAddPost.Append("   <td class=""post ekPostApproveTopic"">")

                If (bAllowed) Then
                    ' With a forum id, the redirect lists that forum's topics. Without one, it
                    ' opens the topic's posts, with an empty value between "posts" and the topic
                    ' id.
                    If (fid > 0) Then
                        redirectUrl = EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"topics", fid.ToString()}, urlparams)
                    Else
                        redirectUrl = EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"posts", "", TopicID.ToString()}, urlparams)
                    End If
                    sAddPost.Append("<div class=""ek_subaddtop"">").Append(EkMsgRef.GetMessageForLanguage("lbl topic approved", RequestInformationRef.ContentLanguage)).Append("</div><br/>")
                    sAddPost.Append("<div class=""ek_subaddlink""><a href=""" & redirectUrl & """>").Append(EkMsgRef.GetMessageForLanguage("lbl click proceed", RequestInformationRef.ContentLanguage)).Append("</a></div>")
                    sAddPost.Append("<script type=""text/javascript"" language=""Javascript"">").Append(System.Environment.NewLine)
                    ' The script navigates to the decoded redirect URL after 5000 milliseconds.
                    sAddPost.Append("   setTimeout(""location.href='" & HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(redirectUrl))) & "'"",5000); ").Append(System.Environment.NewLine)
                    sAddPost.Append("</script>").Append(System.Environment.NewLine)
                Else
                    ' The failure message is shown instead of the confirmation, and redirectUrl
                    ' stays empty for the proceed button.
                    sAddPost.Append("<div class=""ek_subaddtop"">" & message & "</div><br/>")
                End If

                sAddPost.Append("</td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("<tr>").Append(System.Environment.NewLine)
                sAddPost.Append("   <td class=""header1 ekHeader1"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value=""" & EkMsgRef.GetMessageForLanguage("lbl proceed", RequestInformationRef.ContentLanguage) & """ class=""pbutton"" onclick=""javascript:window.location.href='" & EkFunctions.HtmlEncode(HttpUtility.JavaScriptStringEncode(EkFunctions.HtmlDecode(redirectUrl))) & "'; return false;"" /></td>").Append(System.Environment.NewLine)
                sAddPost.Append("</tr>").Append(System.Environment.NewLine)
                sAddPost.Append("</table>").Append(System.Environment.NewLine)
            Else
                ' No topic was loaded, so the method returns an empty string.
                sAddPost.Append("")
            End If
        Catch ex As Exception
            ' Errors outside the approval call arrive here. If ThrowException returns, the partial
            ' HTML is returned.
            EkException.ThrowException(ex)
        End Try
        Return sAddPost.ToString
    End Function
End Class
