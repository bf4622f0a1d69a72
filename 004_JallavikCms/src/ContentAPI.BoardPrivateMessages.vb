Imports System.Text
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Framework.Community
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.DiscussionBoard

Partial Public Class ContentAPI
    Inherits CommonApi

#Region "DiscussionBoards"
    ''' <summary>
    ''' Builds the complete HTML for a discussion board's private-messaging page and returns it as
    ''' one string. Options are read from CustomParams. The "stylesheet" item is written back to
    ''' CustomParams, and so is a quoted "message" item when replying, so the caller sees both
    ''' changes through the ByRef list. For a signed-in user it renders a control panel of messaging
    ''' links. When a recipient id is given, it also renders either the result of sending a message
    ''' (on postback) or a compose form. Signed-out users get a login prompt instead.
    ''' </summary>
    Public Function GetDiscussionBoard_PMessages(boardID As Long, scUniqueID As String, ShowMode As String, urlpath As String, urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim dbdata As DiscussionBoard
        Dim htmOut As New System.Text.StringBuilder()
        ' Defaults used when the matching attribute is absent: the stylesheet link tag is emitted,
        ' the profile link is built from the board URL, and it opens in the same window.
        Dim addlinktag As Boolean = True
        Dim profilelink As String = "Use Default"
        Dim profilelinktarget As String = "_self"
        Dim useDefProfileLink As Boolean = True
        Try
            ' Each attribute is checked with DoesAtrributeExist before its Value is read, so a
            ' missing option keeps the default set above.
            If CustomParams.GetItemByName("profilelink").DoesAtrributeExist Then
                profilelink = CustomParams.GetItemByName("profilelink").Value
            End If
            If CustomParams.GetItemByName("profilelinktarget").DoesAtrributeExist Then
                profilelinktarget = CustomParams.GetItemByName("profilelinktarget").Value
            End If
            ' The result decides how the Profile link is built further down. Either the board URL
            ' is reused through geturlstring, or profilelink is used as a String.Format pattern
            ' with the user id.
            useDefProfileLink = UseDefaultProfileLink(profilelink)
            dbdata = EkContentRef.GetBoardbyID(boardID)
            Dim permissionData As New PermissionData()
            Dim sSitePath As String = Me.SitePath
            Dim sAppPath As String = Me.AppPath
            Dim bCanModerate As Boolean = False
            ' Everything is rendered only when the board and its Categories both load. Otherwise
            ' the method falls through to the final Else and returns an empty string.
            If Not (dbdata Is Nothing) AndAlso Not (dbdata.Categories Is Nothing) Then
                Dim toUserId As Long = 0
                Dim messageid As Long = 0
                Dim bPostBack As Boolean = False
                Dim subject As String = ""
                Dim message As String = ""
                ' The message object is bound to the current request information; it is populated
                ' and sent only in the postback branch.
                Dim pm As New PrivateMessage(Me.RequestInformationRef)
                Dim theme As String = ""
                If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                    theme = CustomParams.GetItemByName("theme").Value
                    ' A theme attribute replaces the board's StyleSheet on the loaded object. That
                    ' changes both the link tag emitted below and the stylesheet value handed back
                    ' to the caller.
                    dbdata.StyleSheet = theme
                End If
                If CustomParams.GetItemByName("userid").DoesAtrributeExist Then
                    ' The attribute value is converted to Long. A non-numeric value raises an
                    ' exception, which the outer handler passes to EkException.ThrowException.
                    toUserId = CustomParams.GetItemByName("userid").Value
                End If
                If CustomParams.GetItemByName("postback").DoesAtrributeExist Then
                    ' Presence of the postback attribute switches the method from showing a
                    ' compose form to sending. Subject and message are read on the assumption that
                    ' they accompany it, without their own existence checks.
                    bPostBack = CustomParams.GetItemByName("postback").Value
                    subject = CustomParams.GetItemByName("subject").Value
                    message = CustomParams.GetItemByName("message").Value
                    'BugFix #134471:Formatting or tables in comments may not display for all users
                    message = StripUnwantedHTMLFromText(message, dbdata.AcceptedHTML)
                End If
                If CustomParams.GetItemByName("messageid").DoesAtrributeExist Then
                    ' A positive message id turns the compose form into a reply that quotes the
                    ' earlier message.
                    messageid = CustomParams.GetItemByName("messageid").Value
                End If
                If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                    ' Convert.ToBoolean accepts "true"/"false" in any case. Any other text throws
                    ' and goes to the outer handler.
                    addlinktag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
                End If
                Dim sStyleSheet As String = GetTheme(theme)
                If sStyleSheet.Length <= 0 Then
                    If Not (dbdata.StyleSheet = "") Then
                        Try
                            sStyleSheet = System.IO.Path.GetDirectoryName(dbdata.StyleSheet)
                            If sStyleSheet.Length > 0 Then
                                sStyleSheet = sStyleSheet.Replace("\", "/")
                                sStyleSheet = sStyleSheet + "/"
                            End If
                            Dim sCssPath As String = SitePath & sStyleSheet
                        Catch ex As Exception
                            Dim sCssPath As String = AppPath & "/threadeddisc/themes/"
                        End Try
                    Else
                        Dim sCssPath As String = AppPath & "/threadeddisc/themes/"
                    End If
                End If
                If addlinktag Then
                    ' The href joins the site path with the board stylesheet, which may already
                    ' have been replaced by the theme attribute.
                    htmOut.Append("<link href=""" & sSitePath & dbdata.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If
                ' The item is added first when missing, because GetItemByName is then assigned
                ' through directly; this returns the effective stylesheet to the caller.
                If Not (CustomParams.GetItemByName("stylesheet").DoesAtrributeExist) Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = dbdata.StyleSheet
                htmOut.Append("<p class='navlinks'>").Append(System.Environment.NewLine)
                ' urlpath is HTML-encoded because it lands inside a double-quoted href attribute.
                htmOut.Append("   <a href=""" & [Common].EkFunctions.HtmlEncode(urlpath))
                ' Breadcrumb link back to the board, labelled with the board name and built from
                ' the current query through geturlstring with these parameter names and no values.
                htmOut.Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "u", "page", CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm"}, New String() {}, urlparams))
                htmOut.Append(""">" & dbdata.Name & "</a>")
                htmOut.Append(System.Environment.NewLine)
                htmOut.Append("</p>").Append(System.Environment.NewLine)
                htmOut.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                htmOut.Append("<tr>").Append(System.Environment.NewLine)
                htmOut.Append("<td align=""right"">").Append(System.Environment.NewLine)
                htmOut.Append("<div class=""ekForumButtonWrapper"">").Append(System.Environment.NewLine)
                htmOut.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""" & Me.EkMsgRef.GetMessageForLanguage("alt search forum", Me.RequestInformationRef.ContentLanguage) & """ href=""" & [Common].EkFunctions.HtmlEncode(urlpath))
                ' Same parameter names as the board link, but passed the single value "search",
                ' which is the only difference between the two URLs.
                htmOut.Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "u", "page", CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm"}, New String() {"search"}, urlparams))
                htmOut.Append(""">" & Me.EkMsgRef.GetMessageForLanguage("caption search forum", Me.RequestInformationRef.ContentLanguage) & "</a>")
                htmOut.Append(System.Environment.NewLine)
                htmOut.Append("</div>").Append(System.Environment.NewLine)
                htmOut.Append("</td>").Append(System.Environment.NewLine)
                htmOut.Append("</tr>").Append(System.Environment.NewLine)
                htmOut.Append("</table>").Append(System.Environment.NewLine)
                ' UserId is the signed-in user; zero or less means anonymous, which gets the error
                ' table with the login message instead of the control panel.
                If UserId > 0 Then
                    Dim permCommon As ContentAPI.PermissionResultType = ContentAPI.PermissionResultType.Common
                    ' Permissions are loaded for the board id treated as a folder. The moderate
                    ' link further down is shown only when this result's CanAddToImageLib flag is
                    ' set.
                    Dim perm As PermissionData = LoadPermissions(boardID, "folder", permCommon)

                    If (perm.CanAddToImageLib = True) Then
                        bCanModerate = True
                    End If

                    htmOut.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(System.Environment.NewLine)
                    htmOut.Append("<tbody>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<td colspan=""2"" class=""header1"">" & Me.EkMsgRef.GetMessageForLanguage("lbl control panel", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(System.Environment.NewLine)
                    htmOut.Append("</tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<td class=""post ekPostModeratePrivate"">").Append(System.Environment.NewLine)
                    htmOut.Append("<table width=""100%"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                    htmOut.Append("<tr class=""header2""><td>" & Me.EkMsgRef.GetMessageForLanguage("lbl messaging", Me.RequestInformationRef.ContentLanguage) & ":</td></tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(System.Environment.NewLine)
                    htmOut.Append("<li><a href=""" & [Common].EkFunctions.HtmlEncode(urlpath))
                    ' Inbox and Sent Items use the same names and differ only in the second value,
                    ' "" for the inbox and "1" for sent items.
                    htmOut.Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"messages", "", "", ""}, urlparams))
                    htmOut.Append(""">" & Me.EkMsgRef.GetMessageForLanguage("lbl inbox", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(System.Environment.NewLine)
                    htmOut.Append("<li><a href=""" & [Common].EkFunctions.HtmlEncode(urlpath))
                    htmOut.Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"messages", "1", "", ""}, urlparams))
                    htmOut.Append(""">" & Me.EkMsgRef.GetMessageForLanguage("lbl sent items", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(System.Environment.NewLine)
                    htmOut.Append("</ul></td></tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr><td>&nbsp;</td></tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr class='header2'><td>" & Me.EkMsgRef.GetMessageForLanguage("lbl quick link", Me.RequestInformationRef.ContentLanguage) & ":</td></tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(System.Environment.NewLine)
                    If bCanModerate = True Then
                        htmOut.Append("<li><a href=""" & [Common].EkFunctions.HtmlEncode(urlpath))
                        ' Shown only when the permission check above set bCanModerate.
                        htmOut.Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"moderate", "", "", ""}, urlparams))
                        htmOut.Append(""">" & Me.EkMsgRef.GetMessageForLanguage("lbl perm moderate", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(System.Environment.NewLine)
                    End If
                    If Not (UserId <= 0) Then
                        htmOut.Append("<li><a target=""" & profilelinktarget & """ href=""")
                        ' With a custom pattern, String.Format substitutes the user id for {0}: a
                        ' pattern "/member.aspx?id={0}" with UserId 42 yields
                        ' "/member.aspx?id=42". The result is appended as given, with no HTML
                        ' encoding.
                        If useDefProfileLink Then
                            htmOut.Append([Common].EkFunctions.HtmlEncode(urlpath))
                            ' The default profile link passes "profile" and the user's own id in
                            ' the fourth value position, alongside the "u" name.
                            htmOut.Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"profile", "", "", UserId.ToString()}, urlparams))
                        Else
                            htmOut.Append(String.Format(profilelink, UserId.ToString()))
                        End If
                        htmOut.Append(""">" & Me.EkMsgRef.GetMessageForLanguage("lbl profile", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(System.Environment.NewLine)
                        htmOut.Append("<li><a href=""" & [Common].EkFunctions.HtmlEncode(urlpath))
                        htmOut.Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"managenotification", "", "", ""}, urlparams))
                        htmOut.Append(""">" & Me.EkMsgRef.GetMessageForLanguage("lbl manage notify", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(System.Environment.NewLine)
                    End If
                    htmOut.Append("</ul></td></tr>").Append(System.Environment.NewLine)
                    htmOut.Append("</table>").Append(System.Environment.NewLine)
                    htmOut.Append("</td>").Append(System.Environment.NewLine)
                    htmOut.Append("<td class=""post ekPostManageModeratePrivate"">").Append(System.Environment.NewLine)
                    ' The right-hand cell gets content only when a recipient id was supplied;
                    ' otherwise it stays empty and only the control panel shows.
                    If toUserId > 0 Then
                        htmOut.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(System.Environment.NewLine)
                        Dim touser As UserData = Nothing
                        Dim messageSent As Integer = 0
                        ' On postback the message is sent and a result panel replaces the form.
                        ' Otherwise the compose form is built.
                        If bPostBack Then
                            Dim sError As String = ""
                            Dim sMessageLink As String = ""
                            pm.FromUserID = UserId
                            pm.Subject = subject
                            pm.Message = message

                            ' The recipient is described by id alone; Send receives a one-element
                            ' array holding it.
                            touser = New UserData
                            touser.Id = toUserId

                            ' Any exception from Send is captured as text instead of propagating,
                            ' so the page still renders and shows the error.
                            Try
                                pm.Send(New UserData() {touser})
                            Catch ex As Exception
                                sError = ex.Message
                            End Try
                            Dim sMessage As String = ""
                            ' messageSent becomes 1 only when Send completed without an exception.
                            If sError = "" Then messageSent = 1
                            htmOut.Append(vbTab & "<tr>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & "    <td class=""postformheader"" colspan=""2"">Message Sent</td>").Append(System.Environment.NewLine)
                            htmOut.Append("   </tr>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & "<tr>").Append(System.Environment.NewLine)
                            htmOut.Append("   <td class=""post ekPostPrivateMessage"">")
                            If messageSent = 1 Then
                                ' After a successful send the user is pointed back to the messages
                                ' view, using the same parameter names as the breadcrumb with the
                                ' value "messages".
                                sMessageLink = [Common].EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "u", "page", CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm"}, New String() {"messages"}, urlparams)
                                htmOut.Append("<div class=""ek_subaddtop"">" & Me.EkMsgRef.GetMessageForLanguage("msg this private message has been sent", Me.RequestInformationRef.ContentLanguage) & "</div><br/>")
                                htmOut.Append("<div class=""ek_subaddlink""><a href=""" & sMessageLink & """>" & Me.EkMsgRef.GetMessageForLanguage("lbl click proceed", Me.RequestInformationRef.ContentLanguage) & "</a></div>")
                                htmOut.Append("<script type=""text/javascript"" language=""Javascript"">").Append(System.Environment.NewLine)
                                ' The HTML-encoded link is decoded first because it goes into
                                ' script, not markup. It is then JavaScript-encoded twice because
                                ' it sits in a single-quoted string inside the double-quoted
                                ' string that setTimeout evaluates as code. The browser redirects
                                ' after 5000 ms.
                                htmOut.Append("   setTimeout(""location.href='" & HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode([Common].EkFunctions.HtmlDecode(sMessageLink))) & "'"",5000); ").Append(System.Environment.NewLine)
                                htmOut.Append("</script>").Append(System.Environment.NewLine)
                            Else
                                ' On failure the exception text is shown in place of the success
                                ' message and link.
                                htmOut.Append("<div class=""ek_subaddtop"">" & sError & "</div><br/>")
                            End If
                            htmOut.Append("</td>").Append(System.Environment.NewLine)
                            htmOut.Append("   </tr>").Append(System.Environment.NewLine)
                            htmOut.Append("</table>").Append(System.Environment.NewLine)


                        Else
                            Dim userFromApi As New UserAPI
                            Dim from As String = ""
                            Dim oTempPM As PrivateMessage
                            Dim quotedMessage As String
                            ' Reply mode: the earlier message is loaded and quoted only when the
                            ' current user sent it or is one of its recipients.
                            If messageid > 0 Then
                                oTempPM = New PrivateMessage(Me.RequestInformationRef)
                                oTempPM.GetByMessageID(messageid)
                                If oTempPM.FromUserID = UserId Or oTempPM.IsARecipient(UserId) = True Then
                                    quotedMessage = ""
                                    ' A subject already starting with "re:" (any case) is kept.
                                    ' Otherwise the localized reply label and ": " are prefixed,
                                    ' so "Hello" becomes "<label>: Hello" and "RE: Hello" stays
                                    ' unchanged.
                                    If oTempPM.Subject.ToLower().IndexOf("re:") = 0 Then
                                        subject = oTempPM.Subject
                                    Else
                                        subject = Me.EkMsgRef.GetMessageForLanguage("lbl msg re", Me.RequestInformationRef.ContentLanguage) & ": " & oTempPM.Subject
                                    End If
                                    ' A deleted sender is shown as an empty name.
                                    from = IIf(oTempPM.FromUserDeleted, "", oTempPM.FromUserDisplayName)

                                    ' The quoted block holds a rule, the sender, the localized
                                    ' long date plus short time, the subject, and then the
                                    ' original body as HTML.
                                    quotedMessage = "<br /><br /><hr/>"
                                    quotedMessage += Me.EkMsgRef.GetMessageForLanguage("lbl generic from", Me.RequestInformationRef.ContentLanguage) & ": " & from & "<br />"
                                    quotedMessage += Me.EkMsgRef.GetMessageForLanguage("generic sent label", Me.RequestInformationRef.ContentLanguage) & " " & Me.GetLongDatePattern(oTempPM.DateCreated) & " " & oTempPM.DateCreated.ToShortTimeString() & "<br />"

                                    quotedMessage += Me.EkMsgRef.GetMessageForLanguage("lbl generic subject", Me.RequestInformationRef.ContentLanguage) & ": " & oTempPM.Subject & "<br />"

                                    quotedMessage += "<br />" & oTempPM.Message

                                    ' The quoted text leaves this method only through
                                    ' CustomParams. The form below has just an editor placeholder
                                    ' and no message field of its own.
                                    CustomParams.Add("message")
                                    CustomParams.GetItemByName("message").Value = quotedMessage
                                Else
                                    'this is an illegal attemt to read a private message, attemt minimizing damage
                                    Dim callerid As Long = userFromApi.RequestInformationRef.CallerId
                                    ' CallerId is set to EkConstants.InternalAdmin just for the
                                    ' GetUserById lookup and restored on both the success and
                                    ' exception paths. A failed lookup leaves touser as Nothing.
                                    Try
                                        userFromApi.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                                        touser = userFromApi.GetUserById(toUserId, False, False)
                                        userFromApi.RequestInformationRef.CallerId = callerid
                                    Catch ex As Exception
                                        userFromApi.RequestInformationRef.CallerId = callerid
                                    End Try
                                    ' The recipient's display name is used when non-empty, else
                                    ' the first name, and an empty string when no user was found.
                                    from = If(touser Is Nothing, "", If(touser.DisplayName.Length > 0, touser.DisplayName, touser.FirstName))

                                End If
                            Else
                                ' New-message mode (no message id): only the recipient's name is
                                ' looked up, under the same temporary CallerId switch and restore
                                ' as above.
                                Dim callerid As Long = userFromApi.RequestInformationRef.CallerId
                                Try
                                    userFromApi.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                                    touser = userFromApi.GetUserById(toUserId, False, False)
                                    userFromApi.RequestInformationRef.CallerId = callerid
                                Catch ex As Exception
                                    userFromApi.RequestInformationRef.CallerId = callerid
                                End Try
                                from = If(touser Is Nothing, "", If(touser.DisplayName.Length > 0, touser.DisplayName, touser.FirstName))

                            End If

                            htmOut.Append(vbTab & "<tr>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & "    <td class=""postformheader ekPostFormHeader"">" & Me.EkMsgRef.GetMessageForLanguage("generic to label", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(System.Environment.NewLine)
                            ' The To box only displays a name and is disabled, so browsers do not
                            ' submit it. The recipient comes from the userid attribute. In reply
                            ' mode the name shown is the original sender; otherwise it is the
                            ' recipient's name.
                            htmOut.Append(vbTab & "    <td class=""post ekPostPrivateMessage""><input name=""ekpmsgto"" disabled onclick=""javascript:this.blur();this.focus();"" type=""text"" id=""ekpmsgto"" class=""edit"" size=""55"" value=""" & [Common].EkFunctions.HtmlEncode(from) & """ /></td>").Append(System.Environment.NewLine)
                            htmOut.Append("   </tr>").Append(System.Environment.NewLine)

                            htmOut.Append(vbTab & "<tr>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & "    <td class=""postformheader ekPostFormHeader"">" & Me.EkMsgRef.GetMessageForLanguage("generic subject label", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(System.Environment.NewLine)
                            ' The subject is pre-filled (with the reply prefix in reply mode) and
                            ' HTML-encoded for the value attribute.
                            htmOut.Append(vbTab & "    <td class=""post ekPostPrivateMessage""><input name=""ekpmsgsubject"" onclick=""javascript:this.blur();this.focus();"" type=""text"" id=""ekpmsgsubject"" class=""edit"" size=""55"" value=""" & [Common].EkFunctions.HtmlEncode(subject) & """ /></td>").Append(System.Environment.NewLine)
                            htmOut.Append("   </tr>").Append(System.Environment.NewLine)

                            htmOut.Append(vbTab & "<tr>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & vbTab & "<td class=""postformheader ekPostFormHeader ekPostFormHeaderMessages"">" & Me.EkMsgRef.GetMessageForLanguage("lbl message", Me.RequestInformationRef.ContentLanguage) & "<br/>&nbsp;</td>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & vbTab & "<td class=""post ekPostPrivateMessage"">").Append(System.Environment.NewLine)
                            ' Marker left in the markup where the message editor belongs; this
                            ' method writes no editor itself.
                            htmOut.Append(vbTab & vbTab & vbTab & "<!-- editor -->").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & vbTab & "</td>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & "</tr>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & "<tr>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & vbTab & "<td align=""center"" colspan=""2"" class=""footer1"">").Append(System.Environment.NewLine)
                            ' The submit button runs topic_onsubmit, generated just below, which
                            ' blocks submission when the subject or body is blank.
                            htmOut.Append(vbTab & vbTab & vbTab & "<input type=""submit"" name=""ekpostpostreply"" value="" " & Me.EkMsgRef.GetMessageForLanguage("generic send", Me.RequestInformationRef.ContentLanguage) & " "" class=""pbutton"" onclick=""javascript:return topic_onsubmit();"" />").Append(System.Environment.NewLine)
                            htmOut.Append("<script type=""text/javascript"" language=""javascript"">").Append(System.Environment.NewLine)
                            htmOut.Append("function topic_onsubmit(){ ").Append(System.Environment.NewLine)
                            htmOut.Append("   var ftitle = document.getElementById(""ekpmsgsubject"").value; ").Append(System.Environment.NewLine)
                            htmOut.Append("   if (Trim(ftitle).length > 0) {").Append(System.Environment.NewLine)
                            ' The body is read differently per editor type. "jseditor" uses
                            ' FTB_API and also sets the ekjseditor field to "true".
                            ' "contentdesigner" finds the editor by scUniqueID plus
                            ' "_content_html", so "pm1" gives "pm1_content_html". Any other type
                            ' uses an Aloha editable with the "_content_html_EIC_Body" suffix.
                            ' Each case opens an if block that the shared lines after End Select
                            ' close.
                            Select Case Me.RequestInformationRef.UserEditorType.ToString()
                                Case "jseditor"
                                    htmOut.AppendLine("   var ftext = FTB_API[""content_html""].GetHtml(); ")
                                    htmOut.AppendLine("       if (Trim(ftext).length > 0) {; ")
                                    htmOut.AppendLine("           document.getElementById(""ekjseditor"").value = ""true""; ")
                                    htmOut.AppendLine("           return true; ")
                                Case "contentdesigner"
                                    htmOut.Append("   var editor = GetRadEditor(""" & scUniqueID & "_content_html" & """);").Append(System.Environment.NewLine)
                                    htmOut.AppendLine("   var ftext = editor.getContent(""document"");")
                                    htmOut.AppendLine("       if (Trim(ftext).length > 0) {; ")
                                    htmOut.AppendLine("           return true; ")
                                Case Else
                                    htmOut.Append("   var e = Aloha.getEditableById('" & scUniqueID & "_content_html_EIC_Body" & "');").Append(System.Environment.NewLine)
                                    htmOut.AppendLine("   var ftext = e.getContents();")
                                    htmOut.AppendLine("       if (Trim(ftext).length > 0) {; ")
                                    htmOut.AppendLine("           return true; ")
                            End Select
                            htmOut.Append("       } else {").Append(System.Environment.NewLine)
                            ' The alert text is placed inside a single-quoted JavaScript string as
                            ' returned by the message lookup.
                            htmOut.Append("           alert('" & Me.EkMsgRef.GetMessageForLanguage("js: null text message", Me.RequestInformationRef.ContentLanguage) & "'); ").Append(System.Environment.NewLine)
                            htmOut.Append("           return false; ").Append(System.Environment.NewLine)
                            htmOut.Append("       }").Append(System.Environment.NewLine)
                            htmOut.Append("   } else { ").Append(System.Environment.NewLine)
                            htmOut.Append("       alert('" & Me.EkMsgRef.GetMessageForLanguage("js: subject required", Me.RequestInformationRef.ContentLanguage) & "'); ").Append(System.Environment.NewLine)
                            htmOut.Append("       return false; ").Append(System.Environment.NewLine)
                            htmOut.Append("   } ").Append(System.Environment.NewLine)
                            htmOut.Append("}").Append(System.Environment.NewLine)
                            ' These helpers strip only the space character from both ends, so a
                            ' subject or body of tabs or line breaks still counts as non-empty.
                            htmOut.Append("function Trim (string) { " & System.Environment.NewLine)
                            htmOut.Append("if (string.length > 0) { " & System.Environment.NewLine)
                            htmOut.Append("string = RemoveLeadingSpaces (string); " & System.Environment.NewLine)
                            htmOut.Append("} " & System.Environment.NewLine)
                            htmOut.Append("if (string.length > 0) { " & System.Environment.NewLine)
                            htmOut.Append("string = RemoveTrailingSpaces(string); " & System.Environment.NewLine)
                            htmOut.Append("} " & System.Environment.NewLine)
                            htmOut.Append("return string; " & System.Environment.NewLine)
                            htmOut.Append("} " & System.Environment.NewLine)
                            htmOut.Append("function RemoveLeadingSpaces(string) {")
                            htmOut.Append("while(string.substring(0, 1) == "" "") { " & System.Environment.NewLine)
                            htmOut.Append("string = string.substring(1, string.length); " & System.Environment.NewLine)
                            htmOut.Append("} " & System.Environment.NewLine)
                            htmOut.Append("return string; " & System.Environment.NewLine)
                            htmOut.Append("} " & System.Environment.NewLine)
                            htmOut.Append("function RemoveTrailingSpaces(string) { " & System.Environment.NewLine)
                            htmOut.Append("while(string.substring((string.length - 1), string.length) == "" "") { " & System.Environment.NewLine)
                            htmOut.Append("string = string.substring(0, (string.length - 1)); " & System.Environment.NewLine)
                            htmOut.Append("} " & System.Environment.NewLine)
                            htmOut.Append("return string; " & System.Environment.NewLine)
                            htmOut.Append("} " & System.Environment.NewLine)
                            htmOut.Append("</script>").Append(System.Environment.NewLine)

                            ' Cancel just steps back in browser history; nothing is posted.
                            htmOut.AppendFormat(vbTab & vbTab & vbTab & "<input type=""button"" name=""ekpostcancel"" value=""{0}"" class=""pbutton"" onclick=""javascript:history.go(-1);"" />", Me.EkMsgRef.GetMessageForLanguage("generic cancel", Me.RequestInformationRef.ContentLanguage)).Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & vbTab & "</td>").Append(System.Environment.NewLine)
                            htmOut.Append(vbTab & "</tr>").Append(System.Environment.NewLine)
                            htmOut.Append("</table>").Append(System.Environment.NewLine)
                        End If
                    End If
                    ' Closes the right-hand cell opened before the toUserId check, so the table is
                    ' well formed whether or not the compose area was rendered.
                    htmOut.Append("</td>").Append(System.Environment.NewLine)
                    htmOut.Append("</tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(System.Environment.NewLine)
                    htmOut.Append("</tr>").Append(System.Environment.NewLine)
                    htmOut.Append("</tbody></table>").Append(System.Environment.NewLine)
                Else
                    ' Signed-out visitors get a two-column error table with the localized login
                    ' message instead of the messaging panel.
                    htmOut.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(System.Environment.NewLine)
                    htmOut.Append("<tbody>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<td class=""header1"" colspan=""2"">" & Me.EkMsgRef.GetMessageForLanguage("generic error", Me.RequestInformationRef.ContentLanguage) & ":</td>").Append(System.Environment.NewLine)
                    htmOut.Append("</tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<td class=""post ekPostManageModeratePrivate"">&nbsp;</td><td class=""post ekPostManageModeratePrivate"">").Append(System.Environment.NewLine)
                    htmOut.Append(Me.EkMsgRef.GetMessageForLanguage("lbl login pmsg", Me.RequestInformationRef.ContentLanguage)).Append(System.Environment.NewLine)
                    htmOut.Append("</td>").Append(System.Environment.NewLine)
                    htmOut.Append("</tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<tr>").Append(System.Environment.NewLine)
                    htmOut.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(System.Environment.NewLine)
                    htmOut.Append("</tr>").Append(System.Environment.NewLine)
                    htmOut.Append("</tbody></table>").Append(System.Environment.NewLine)
                End If 'userid>0

            Else 'No Thread
                ' No board or no categories produces no output, so the method returns an empty
                ' string.
                htmOut.Append("")
            End If 'isNothing
        Catch ex As Exception
            ' Every exception from the body, including failed attribute conversions, is passed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
        Return htmOut.ToString()
    End Function


#End Region
End Class
