Imports System.Collections.Generic
Imports System.Data.SqlTypes
Imports System.Text
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DiscussionBoardAPI
Imports Jallavik.Cms.DiscussionBoardFunctions
Imports Jallavik.Cms.PropertyBagAPI
Imports Jallavik.Cms.Managers
Imports Jallavik.Cms.PersonalizationAPI
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Framework.UI
Imports System.Web

Partial Public Class ContentAPI
    Inherits CommonApi

    ''' <summary>
    ''' Builds the moderation and control-panel view of one discussion board as a single HTML
    ''' string. It reads theme and profile-link options from CustomParams and loads the board, then
    ''' emits a nav link and a command bar. Logged-in users also get messaging and quick links, plus
    ''' a table of moderated totals when they hold moderation rights; everyone else gets a login
    ''' notice. An unknown board yields an empty string. CustomParams is ByRef and leaves with a
    ''' "stylesheet" entry holding the board's effective stylesheet.
    ''' </summary>
    Public Function GetDiscussionBoard_Moderate(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim db As DiscussionBoard
        Dim cref As Jallavik.Cms.Content.EkContent
        Dim ret As New StringBuilder()
        ' permdata starts as a fresh instance, so it can be Nothing only when LoadPermissions
        ' returns Nothing for a logged-in user; the Nothing checks further down depend on that.
        Dim permdata As PermissionData = New PermissionData
        Dim resultArray As New ArrayList
        ' Becomes True only for a logged-in user whose permissions include CanAddToImageLib on
        ' this board; it gates both the moderate quick link and the rows of the totals table.
        Dim boolResult As Boolean = False
        Dim AddLinkTag As Boolean = True
        Dim profileLink As String = "Use Default"
        Dim profileLinkTarget As String = "_self"
        Dim useDefaultProfile As Boolean = True

        Try
            Dim theme As String
            Dim themePath As String

            ' Each option is read only when its attribute exists, so an absent attribute keeps the
            ' default declared above.
            If CBool(CustomParams.GetItemByName("profilelink").DoesAtrributeExist) Then
                profileLink = CStr(CustomParams.GetItemByName("profilelink").Value)
            End If
            If CBool(CustomParams.GetItemByName("profilelinktarget").DoesAtrributeExist) Then
                profileLinkTarget = CStr(CustomParams.GetItemByName("profilelinktarget").Value)
            End If
            ' The result decides, in the quick links, whether the profile link is built from
            ' urlpath or formatted from the profileLink pattern with the user id.
            useDefaultProfile = UseDefaultProfileLink(profileLink)

            cref = Me.EkContentRef
            ' The board is looked up by its id as a string; Nothing here skips all rendering, and
            ' the method returns an empty string.
            db = cref.GetBoardbyID(CStr(boardID))
            Dim sitePathValue As String = Me.SitePath
            Dim appPathValue As String = Me.AppPath
            Dim imagePath As String

            theme = ""
            If CBool(CustomParams.GetItemByName("theme").DoesAtrributeExist) Then
                theme = CStr(CustomParams.GetItemByName("theme").Value)
                ' A theme attribute overwrites StyleSheet on the loaded board object, so the link
                ' tag, the "stylesheet" entry and the image-path fallback all use the theme value.
                If Not (db Is Nothing) Then db.StyleSheet = theme
            End If
            If CBool(CustomParams.GetItemByName("addlinktag").DoesAtrributeExist) Then
                ' Convert.ToBoolean accepts "true" or "false" in any case; other text throws a
                ' FormatException, which goes to the outer Catch.
                AddLinkTag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If
            If Not (db Is Nothing) Then
                ' Special--If the permision data doesn't return, it means that there is NO ACCESS!
                If Me.UserId > 0 Then
                    ' The board id is checked as a "folder". CanAddToImageLib is the flag that
                    ' grants moderation here, and the moderated totals are fetched only when it is
                    ' set.
                    permdata = LoadPermissions(boardID, "folder", ContentAPI.PermissionResultType.Common)
                    If Not (permdata Is Nothing) AndAlso permdata.CanAddToImageLib Then
                        boolResult = True
                        resultArray = cref.GetModeratedTotals(boardID, False)
                    End If
                End If
                Dim cats As DiscussionCategory()
                cats = db.Categories

                Dim forums As DiscussionForum()
                forums = db.Forums
                If AddLinkTag Then
                    ret.Append("<link href=""" & sitePathValue & db.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If
                ' The entry is created when absent so that the assignment below has an item to
                ' write to. Because CustomParams is ByRef, the caller then sees the stylesheet the
                ' board actually uses.
                If (Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist) Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = db.StyleSheet

                ' A non-empty theme path wins outright. Otherwise images sit beside the
                ' stylesheet, and the app's threadeddisc/themes/ folder is the last resort.
                themePath = GetTheme(theme)

                If themePath.Length > 0 Then
                    imagePath = themePath
                Else
                    If db.StyleSheet <> "" Then
                        Try
                            ' For a StyleSheet of "themes\blue\board.css" this gives
                            ' "themes\blue", which becomes "themes/blue/" and is then prefixed
                            ' with the site path. A stylesheet with no folder part gives "", so
                            ' images resolve to the site path alone.
                            imagePath = System.IO.Path.GetDirectoryName(db.StyleSheet)
                            If imagePath.Length > 0 Then
                                imagePath = imagePath.Replace("\", "/")
                                imagePath = imagePath & "/"
                            End If
                            imagePath = sitePathValue & imagePath
                        Catch ex As Exception
                            ' GetDirectoryName throws on invalid path text; such stylesheets fall
                            ' back to the app's default themes folder.
                            imagePath = appPathValue & "/threadeddisc/themes/"
                        End Try
                    Else
                        imagePath = appPathValue & "/threadeddisc/themes/"
                    End If
                End If
                ret.Append("<p class='navlinks'>").Append(System.Environment.NewLine)
                ' Every link in this view is the HtmlEncoded urlpath followed by geturlstring
                ' output. That output is built from the current urlparams and the listed keys: the
                ' Dynamic*Param attribute values plus fixed keys. This nav link passes no values
                ' and is labelled with the board name.
                ret.Append("   <a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                             {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), _
                              CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {}, urlparams)).Append(""">" & db.Name & "</a>").Append(System.Environment.NewLine)
                ret.Append("</p>").Append(System.Environment.NewLine)

                ret.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                ret.Append("<tr>").Append(System.Environment.NewLine)
                ret.Append("<td align=""right"">").Append(System.Environment.NewLine)
                ret.Append("<div class=""ekForumButtonWrapper"">").Append(System.Environment.NewLine)
                ' The control-panel button needs the same condition as boolResult: a logged-in
                ' user whose permdata allows CanAddToImageLib. Here the flag is read from permdata
                ' directly.
                If Me.UserId > 0 And Not (permdata Is Nothing) Then
                    If permdata.CanAddToImageLib Then
                        ret.Append("<a class=""ekForumButton ekForumButtonControlPanel"" title=""").Append(Me.EkMsgRef.GetMessageForLanguage("alt controlpanel", RequestInformationRef.ContentLanguage())).Append(""" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                                                {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), _
                          CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"messages"}, urlparams)).Append(""">" & Me.EkMsgRef.GetMessageForLanguage("caption controlpanel", RequestInformationRef.ContentLanguage()) & "</a>").Append(System.Environment.NewLine)
                    End If
                End If
                ' The search button is emitted for every visitor, logged in or not, and differs
                ' from the control-panel link only in passing "search" as its value.
                ret.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""").Append(Me.EkMsgRef.GetMessageForLanguage("alt search forum", RequestInformationRef.ContentLanguage())).Append(""" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                                             {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), _
                          CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"search"}, urlparams)).Append(""">" & Me.EkMsgRef.GetMessageForLanguage("caption search forum", RequestInformationRef.ContentLanguage()) & "</a>").Append(System.Environment.NewLine)

                ret.Append("</div>").Append(System.Environment.NewLine)
                ret.Append("</td>").Append(System.Environment.NewLine)
                ret.Append("</tr>").Append(System.Environment.NewLine)
                ret.Append("</table>").Append(System.Environment.NewLine)

                ' Only logged-in users get the panel and totals; anonymous visitors fall to the
                ' Else branch and its notice.
                If Me.UserId > 0 Then
                    ret.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(System.Environment.NewLine)
                    ret.Append("<tbody>").Append(System.Environment.NewLine)
                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td colspan=2 class=header1>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl control panel", RequestInformationRef.ContentLanguage())).Append("</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)

                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td class=""post ekPostModerate"" >").Append(System.Environment.NewLine)
                    ret.Append("<table width=""100%"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                    ret.Append("<tr class=""header2""><td>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl messaging", RequestInformationRef.ContentLanguage())).Append(":</td></tr>").Append(System.Environment.NewLine)
                    ret.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(System.Environment.NewLine)
                    ' The inbox and sent-items links differ only in the value paired with the
                    ' "folder" key: an empty string for the inbox and "1" for sent items.
                    ret.Append("<li><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                                 {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "folder", _
                          "pm", "u"}, New String() {"messages", "", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl inbox", RequestInformationRef.ContentLanguage())).Append("</a></li>").Append(System.Environment.NewLine)
                    ret.Append("<li><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                                 {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "folder", _
                          "pm", "u"}, New String() {"messages", "1", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl sent items", RequestInformationRef.ContentLanguage())).Append("</a></li>").Append(System.Environment.NewLine)
                    ret.Append("</ul></td></tr>").Append(System.Environment.NewLine)
                    ret.Append("<tr><td>&nbsp;</td></tr>").Append(System.Environment.NewLine)
                    ret.Append("<tr class='header2'><td>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl quick link", RequestInformationRef.ContentLanguage())).Append(":</td></tr>").Append(System.Environment.NewLine)
                    ret.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(System.Environment.NewLine)
                    ' Users without moderation rights see the quick links minus the moderate link.
                    If boolResult Then
                        ret.Append("<li><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                                                 {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "folder", _
                          "pm", "u"}, New String() {"moderate", "", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl perm moderate", RequestInformationRef.ContentLanguage())).Append("</a></li>").Append(System.Environment.NewLine)
                    End If
                    If Me.UserId > 0 Then
                        ret.Append("<li><a target=""" & profileLinkTarget & """ href=""")
                        ' The default profile link passes "profile" with the current user id in
                        ' the "u" position; a custom profileLink is used instead when
                        ' UseDefaultProfileLink returned False.
                        If useDefaultProfile Then
                            ret.Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                                    {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "folder", _
                              "pm", "u"}, New String() {"profile", "", "", Me.UserId.ToString()}, urlparams))
                        Else
                            ' The user id fills the {0} placeholder: the pattern
                            ' "member.aspx?id={0}" with user 42 gives "member.aspx?id=42". A
                            ' pattern with a placeholder index above 0 makes String.Format throw.
                            ret.Append(String.Format(profileLink, Me.UserId.ToString()))
                        End If

                        ret.Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl profile", RequestInformationRef.ContentLanguage())).Append("</a></li>").Append(System.Environment.NewLine)
                        ret.Append("<li><a href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                                                                {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), "folder", _
                                  "pm", "u"}, New String() {"managenotification", "", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl manage notify", RequestInformationRef.ContentLanguage())).Append("</a></li>").Append(System.Environment.NewLine)
                    End If
                    ret.Append("</ul></td></tr>").Append(System.Environment.NewLine)
                    ret.Append("</table>").Append(System.Environment.NewLine)
                    ret.Append("</td>").Append(System.Environment.NewLine)

                    ret.Append("<td class=""post ekPostManageModerate"">").Append(System.Environment.NewLine)
                    ret.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td class=""footer1"" colspan=""4"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl perm moderate", RequestInformationRef.ContentLanguage())).Append("</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)

                    ' Without moderation rights the table keeps only its header and footer rows.
                    If boolResult Then
                        Dim int_pid As Integer = 0
                        Dim int_fid As Long = 0
                        Dim str_fname As String = ""
                        Dim int_ftype As Long = 0
                        Dim str_tname As String = ""
                        Dim total As Integer = 0
                        Dim tempResult As New ArrayList
                        ' Each row is an ArrayList read by position: 0 a count, 1 a board id, 2 a
                        ' name, 3 a forum id, 4 the forum name, 5 the id passed to the posts link,
                        ' 6 the link text, 7 a flag. Rows must arrive grouped by forum id for the
                        ' headers to come out right.
                        For i As Integer = 0 To resultArray.Count - 1
                            tempResult = CType(resultArray.Item(i), ArrayList)

                            int_pid = CInt(tempResult.Item(0))
                            ' boardID is ByVal, so reassigning it here changes only the local
                            ' copy; the caller's value is untouched.
                            If tempResult.Item(1) <> boardID Then
                                boardID = CLng(tempResult.Item(1))
                                str_fname = CStr(tempResult.Item(2))
                            End If

                            ' A forum header row is written whenever the forum id differs from the
                            ' previous row's. Ids 5, 5, 7 give headers before rows one and three.
                            ' int_fid starts at 0, so the first row always gets a header unless
                            ' its forum id is 0.
                            If tempResult.Item(3) <> int_fid Then
                                int_fid = CLng(tempResult.Item(3))
                                str_tname = CStr(tempResult.Item(4))
                                ret.Append("<tr>").Append(System.Environment.NewLine)
                                ret.Append("<td class=""header2 ekHeader2ModerateIcon""><img title=""").Append(Me.EkMsgRef.GetMessageForLanguage("lbl forum", RequestInformationRef.ContentLanguage())).Append(""" src=""" & imagePath & GetTopicIcon(False) & """ /></td>").Append(System.Environment.NewLine)
                                ret.Append("<td class=""header2 ekHeader2ModerateForumName"" colspan=""2"">" & str_tname & "</td>").Append(System.Environment.NewLine)
                                ret.Append("<td class=""header2 ekHeader2ModerateNumPosts"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl num posts", RequestInformationRef.ContentLanguage())).Append("</td>").Append(System.Environment.NewLine)
                                ret.Append("</tr>").Append(System.Environment.NewLine)

                            End If

                            ' Item 5 is sent as the value for the "posts" key of the row's link,
                            ' and item 6 is the visible link text.
                            int_ftype = CLng(tempResult.Item(5))
                            str_fname = CStr(tempResult.Item(6))
                            ret.Append("<tr class=""post"">").Append(System.Environment.NewLine)
                            ret.Append("<td>&nbsp;</td>").Append(System.Environment.NewLine)
                            ret.Append("<td width=""1%""><img title=""").Append(Me.EkMsgRef.GetMessageForLanguage("topic text", RequestInformationRef.ContentLanguage())).Append(""" src=""" & imagePath & GetTopicIcon(False) & """ /></td>").Append(System.Environment.NewLine)
                            ret.Append("<td><a class=""post_link"" href=""").Append(EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() _
                                                         {CStr(CustomParams.GetItemByName("DynamicGroupParam").Value), _
                                 CStr(CustomParams.GetItemByName("DynamicThreadParam").Value), CStr(CustomParams.GetItemByName("DynamicForumParam").Value), "objectid", _
                                 "objecttype", "page"}, New String() {"posts", int_ftype.ToString()}, urlparams)).Append(""">" & str_fname & "</a></td>").Append(System.Environment.NewLine)
                            ' The count column shows "-" when item 7 is "I" in either case, and
                            ' the row's count otherwise.
                            ret.Append("<td class=""smallfont"" align=""center"">" & IIf(tempResult.Item(7).ToString.ToUpper = "I", "-", int_pid.ToString()) & "</td>").Append(System.Environment.NewLine)
                            ret.Append("</tr>").Append(System.Environment.NewLine)

                            total += int_pid
                        Next
                    End If
                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td class=""footer1"" colspan=""4"">&nbsp;</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)
                    ret.Append("</table>").Append(System.Environment.NewLine)
                    ret.Append("</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)
                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)
                    ret.Append("</tbody></table>").Append(System.Environment.NewLine)
                Else
                    ret.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(System.Environment.NewLine)
                    ret.Append("<tbody>").Append(System.Environment.NewLine)
                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td class=""header1"" colspan=""2"">&nbsp;</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)

                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td class=""post ekPostManageModerate"">&nbsp;</td><td class=""post ekPostManageModerate"">").Append(System.Environment.NewLine)
                    ' This notice is fixed English text, unlike the other labels, which come from
                    ' EkMsgRef in the request's content language.
                    ret.Append("You need to be logged in to moderate messages.").Append(System.Environment.NewLine)
                    ret.Append("</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)
                    ret.Append("<tr>").Append(System.Environment.NewLine)
                    ret.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(System.Environment.NewLine)
                    ret.Append("</tr>").Append(System.Environment.NewLine)
                    ret.Append("</tbody></table>").Append(System.Environment.NewLine)


                End If


            Else
                ' With no board found nothing is appended, so the method returns an empty string.
                ret.Append("")
            End If
        Catch ex As Exception
            ' Any exception in the rendering is handed to EkException.ThrowException. If control
            ' comes back, the HTML built so far is returned.
            EkException.ThrowException(ex)
        End Try
        Return (ret.ToString())
    End Function

    ''' <summary>
    ''' Decides whether one tag body (the text after "&lt;", lowercased by the caller) may stay. It
    ''' rejects any script scheme or inline on-handler first, then accepts the tag only if its bare
    ''' name exactly matches an entry in AllowedTags.
    ''' </summary>
    Private Function IsValidTag(ByVal tag As String, ByVal AllowedTags() As String) As Boolean
        ' Decoding first makes entity-encoded letters count as the characters they stand for in
        ' the checks below.
        Dim decodedTag As String = HttpUtility.HtmlDecode(tag).ToLowerInvariant()
        ' Removing all control characters and spaces up to 0x20 means "java" and "script" split by
        ' a tab or newline still match "javascript".
        Dim compactTag As String = System.Text.RegularExpressions.Regex.Replace(decodedTag, "[\x00-\x20]", "")
        If compactTag.IndexOf("javascript") >= 0 Then Return False
        If compactTag.IndexOf("vbscript") >= 0 Then Return False
        ' The handler test needs a space, slash, quote or backtick before "on", then letters and
        ' "=". For example, "img/onload=x" and "img src=x onerror = y" are rejected, while "b" and
        ' "a href=x" pass.
        If System.Text.RegularExpressions.Regex.IsMatch(decodedTag, "[\s/""'`]on[a-z]+[\s/]*=") Then Return False
        Dim endchars As Char() = New [Char](3) {" "c, ">"c, "/"c, "\"c}
        ' The search starts at index 1 so that the leading "/" of a closing tag doesn't cut the
        ' name. "a href=x>" is cut at the space to "a", and "b>" is cut to "b".
        Dim pos As Integer = tag.IndexOfAny(endchars, 1)
        If pos > 0 Then tag = tag.Substring(0, pos)
        ' Closing tags are judged by their name, so "/b" is checked as "b".
        If tag(0) = "/" Then tag = tag.Substring(1)
        ' The match is exact and case-sensitive, so allowed entries must be lowercase and carry no
        ' surrounding spaces to match the lowercased tag.
        For Each aTag As String In AllowedTags
            If tag = aTag Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Removes every HTML tag whose name is not in the comma-separated allowedhtml list, or that
    ''' IsValidTag rejects for script content. Text between tags is kept.
    ''' </summary>
    Private Function StripUnwantedHTMLFromText(ByVal stext As String, ByVal allowedhtml As String) As String
        ' Split keeps spaces around names, so "b, i" yields "b" and " i", and the second entry
        ' never matches a tag.
        Dim AllowedTags As String() = Split(allowedhtml, ",")
        ' The lazy match stops at the first ">", so "<b>x</b>" gives two matches, "<b>" and
        ' "</b>". Singleline lets a tag span line breaks.
        Dim matchstring As String = "<.*?>"
        Dim tagoptions As System.Text.RegularExpressions.RegexOptions = System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline
        Dim matches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(stext, matchstring, tagoptions)
        Dim thistag As Text.RegularExpressions.Match
        Dim i As Integer

        ' Matches are walked from last to first so each Remove shifts only text after the earlier
        ' matches, and their Index values stay valid.
        For i = matches.Count - 1 To 0 Step -1
            thistag = matches(i)
            If thistag.Length > 0 Then
                ' For "<b>" at index 0 with length 3, Substring(1, 2) gives "b>", which IsValidTag
                ' cuts to "b".
                If Not IsValidTag(stext.Substring(thistag.Index + 1, thistag.Length - 1).Trim().ToLower, AllowedTags) Then
                    ' Only the tag itself is removed; its inner text stays, so "<u>hi</u>" with
                    ' "u" not allowed becomes "hi".
                    stext = stext.Remove(thistag.Index, thistag.Length)
                End If
            End If
        Next
        Return stext

    End Function

End Class
