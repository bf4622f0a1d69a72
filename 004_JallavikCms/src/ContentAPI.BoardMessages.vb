Imports System.Collections.Generic
Imports System.IO
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Controls
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.DataIO.Commerce
Imports System.Collections.Specialized
Imports System.Web
Imports System.Linq

Partial Public Class ContentAPI
    Inherits CommonApi
    ''' <summary>
    ''' Renders a discussion board's private-messaging area as one HTML string. Options come from
    ''' CustomParams, which is passed ByRef and receives the board's effective stylesheet under
    ''' "stylesheet". The board itself supplies the name, the stylesheet and the theme fallback.
    ''' Anonymous callers get a notice asking them to log in. A logged-in user gets a control panel
    ''' of links next to either one message (messageid above zero) or a folder listing (folderid 1
    ''' for sent items, otherwise the inbox). Deletions requested through "delmessages" and
    ''' "delmessagelist" run before that view is drawn, and every link is built by geturlstring from
    ''' urlpath and urlparams.
    ''' </summary>
    Public Function GetDiscussionBoard_Messages(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim board As DiscussionBoard
        Dim htmString As New System.Text.StringBuilder()
        ' True unless "addlinktag" says otherwise; when true, a link tag for the board stylesheet
        ' is written ahead of the rest of the markup.
        Dim StyleSheetLink As Boolean = True
        ' Sentinel handed to UseDefaultProfileLink when no "profilelink" option is given. When
        ' that check turns the default off, ProfileLink is used as a String.Format template whose
        ' {0} receives a user id, e.g. "/member.aspx?id={0}" with user 42 becomes
        ' "/member.aspx?id=42".
        Dim ProfileLink As String = "Use Default"
        ' Written into the target attribute of every profile link: the control panel's own profile
        ' link and the sender and recipient links in the listing.
        Dim ProfileTarget As String = "_self"
        ' Chooses, for every profile link on the page, between the board's own profile view (or
        ' the user's alias) and the custom ProfileLink template.
        Dim UseDefaultLink As Boolean = True
        Try
            'GET Additional Options
            If CustomParams.GetItemByName("profilelink").DoesAtrributeExist Then
                ' Read before UseDefaultProfileLink is called, so a caller-supplied template takes
                ' part in that decision.
                ProfileLink = CustomParams.GetItemByName("profilelink").Value
            End If
            If CustomParams.GetItemByName("profilelinktarget").DoesAtrributeExist Then
                ProfileTarget = CustomParams.GetItemByName("profilelinktarget").Value
            End If
            ' Computed once here and reused by the control panel and by every row of the listing.
            UseDefaultLink = UseDefaultProfileLink(ProfileLink)

            ' A missing board, or one with no Categories, falls through to the final Else, and the
            ' method then returns an empty string.
            board = Me.EkContentRef.GetBoardbyID(boardID)
            Dim sitepath As String = MyBase.SitePath
            Dim apppath As String = MyBase.AppPath
            Dim hasImgLibPerms As Boolean = False
            Dim perms As New PermissionData
            ' Get all private messages
            Dim pmList As PrivateMessage() = CType(Array.CreateInstance(GetType(PrivateMessage), 0), PrivateMessage())

            If (Not board Is Nothing) AndAlso (Not board.Categories Is Nothing) Then

                ' 0 selects the inbox and 1 selects sent items. The value 1 switches the heading,
                ' the column label and the icons, and is passed to DeleteMessageList as True.
                ' Other values are passed to GetMessagesForMe unchanged.
                Dim folderIDForMsgs As Long = 0 'default to 0 (Inbox)
                ' When above zero, the page shows that one message instead of a folder listing,
                ' and the value also narrows GetMessagesForMe.
                Dim msgId As Long = 0
                ' Used only to fetch the caller's messages; deletions go through a separate
                ' PrivateMessage instance.
                Dim msg As PrivateMessage = New PrivateMessage(RequestInformationRef)
                ' Load theme
                Dim theme As String = ""
                Dim themePath As String
                ' A "theme" value replaces board.StyleSheet on the loaded object, so the link tag
                ' and the "stylesheet" value written back below both carry the theme.
                If (CustomParams.GetItemByName("theme").DoesAtrributeExist) Then
                    theme = CType(CustomParams.GetItemByName("theme").Value, String)
                    board.StyleSheet = theme
                End If
                If (CustomParams.GetItemByName("folderid").DoesAtrributeExist) Then
                    ' CLng throws on a non-numeric value. The outer Catch then hands the error to
                    ' EkException.ThrowException, and the remaining markup is not built.
                    folderIDForMsgs = CLng(CustomParams.GetItemByName("folderid").Value)
                End If
                If CustomParams.GetItemByName("messageid").DoesAtrributeExist Then
                    msgId = CLng(CustomParams.GetItemByName("messageid").Value)
                End If
                If (CustomParams.GetItemByName("addlinktag").DoesAtrributeExist) Then
                    ' Convert.ToBoolean accepts "true" or "false" in any letter case; any other
                    ' text throws and ends rendering through the outer Catch.
                    StyleSheetLink = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
                End If


                ' Resolves themePath, the folder prefix for the message icons. It is the GetTheme
                ' result when that is non-empty; otherwise the folder of board.StyleSheet under
                ' sitepath; otherwise the built-in themes folder under apppath. Icon file names
                ' are appended to it directly.
                Dim ThemePhysPath As String = Me.GetTheme(theme)
                If ThemePhysPath.Length <= 0 Then
                    If board.StyleSheet <> "" Then
                        Try
                            ' Example: a StyleSheet of "threadeddisc/themes/blue.css" yields
                            ' "threadeddisc\themes" on Windows, which the next lines turn into
                            ' "threadeddisc/themes/", so themePath becomes sitepath plus that. A
                            ' bare file name yields an empty folder, and themePath is then
                            ' sitepath alone.
                            ThemePhysPath = Path.GetDirectoryName(board.StyleSheet)
                            If ThemePhysPath.Length > 0 Then
                                ' GetDirectoryName returns the platform separator, so backslashes
                                ' become URL slashes before the trailing slash is added for the
                                ' icon names.
                                ThemePhysPath = ThemePhysPath.Replace("\", "/")
                                ThemePhysPath = ThemePhysPath + "/"
                            End If
                            themePath = sitepath + ThemePhysPath
                        Catch ex As Exception
                            ' Path.GetDirectoryName can throw on a malformed path; the built-in
                            ' theme folder is used then instead of failing the page.
                            themePath = apppath + "/threadeddisc/themes/"
                        End Try
                    Else
                        themePath = apppath + "/threadeddisc/themes/"
                    End If
                Else
                    ' A theme found by GetTheme is used as given, with no sitepath prefix or slash
                    ' added.
                    themePath = ThemePhysPath
                End If

                If (StyleSheetLink = True) Then
                    ' Uses board.StyleSheet after any theme override, relative to sitepath.
                    htmString.Append("<link href=""" + sitepath & board.StyleSheet + """ rel=""stylesheet"" type=""text/css"" />")
                End If

                ' Creates the entry when it is missing, so the assignment below reaches the
                ' collection the caller holds ByRef and hands the effective stylesheet back.
                If Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = board.StyleSheet

                htmString.Append("<p class='navlinks'>").Append(Environment.NewLine)
                ' geturlstring pairs the names in its first array with the values in its second by
                ' position. The first name is the dynamic group parameter, whose value picks the
                ' view ("search", "messages", "profile" and so on in the links below). No values
                ' are given here, for the board-name link.
                htmString.Append("   <a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm", "folder", "u"}, New String() {}, urlparams)).Append(""">" + board.Name + "</a>").Append(Environment.NewLine)
                htmString.Append("</p>").Append(Environment.NewLine)

                htmString.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                htmString.Append("<tr>").Append(Environment.NewLine)
                htmString.Append("<td align=""right"">").Append(Environment.NewLine)
                htmString.Append("<div class=""ekForumButtonWrapper"">").Append(Environment.NewLine)
                ' Same parameter names as the board link, with "search" paired to the group
                ' parameter to open the search view; the title and caption are localized through
                ' EkMsgRef.
                htmString.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""" + EkMsgRef.GetMessageForLanguage("alt search forum", RequestInformationRef.ContentLanguage) + """ href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm", "folder", "u"}, New String() {"search"}, urlparams)).Append(""">" + Me.EkMsgRef.GetMessageForLanguage("caption search forum", RequestInformationRef.ContentLanguage) + "</a>").Append(Environment.NewLine)
                htmString.Append("</div>").Append(Environment.NewLine)
                htmString.Append("</td>").Append(Environment.NewLine)
                htmString.Append("</tr>").Append(Environment.NewLine)
                htmString.Append("</table>").Append(Environment.NewLine)


                'get messages only if logged in
                If (Me.UserId > 0) Then

                    ' Permission to add to the image library on the board's folder shows the
                    ' "moderate" quick link below; nothing else on the page depends on it.
                    If LoadPermissions(boardID, "folder", PermissionResultType.Common).CanAddToImageLib Then
                        hasImgLibPerms = True
                    End If

                    ' Get all private messages
                    pmList = msg.GetMessagesForMe(folderIDForMsgs, msgId)

                    ' Outer two-column table. The left cell holds the control panel; the right
                    ' cell holds the single message, the deletion notice or the folder listing.
                    htmString.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(Environment.NewLine)
                    htmString.Append("<tbody>").Append(Environment.NewLine)
                    htmString.Append("<tr>").Append(Environment.NewLine)
                    htmString.Append("<td colspan=""2"" class=""header1"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl control panel", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                    htmString.Append("</tr>").Append(Environment.NewLine)
                    htmString.Append("<tr>").Append(Environment.NewLine)
                    htmString.Append("<td class=""post ekPostMessage"">").Append(Environment.NewLine)
                    htmString.Append("<table width=""100%"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                    htmString.Append("<tr class=""header2""><td>" + Me.EkMsgRef.GetMessageForLanguage("lbl messaging", RequestInformationRef.ContentLanguage) + ":</td></tr>").Append(Environment.NewLine)
                    htmString.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(Environment.NewLine)
                    ' Inbox and sent-items links differ only in the folder value: empty for the
                    ' inbox and "1" for sent items, the same value later read back as "folderid".
                    htmString.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"messages", "", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl inbox", RequestInformationRef.ContentLanguage)).Append("</a></li>").Append(Environment.NewLine)
                    htmString.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"messages", "1", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl sent items", RequestInformationRef.ContentLanguage)).Append("</a></li>").Append(Environment.NewLine)
                    htmString.Append("</ul></td></tr>").Append(Environment.NewLine)

                    htmString.Append("<tr><td>&nbsp;</td></tr>").Append(Environment.NewLine)

                    htmString.Append("<tr class='header2'><td>" + Me.EkMsgRef.GetMessageForLanguage("lbl quick link", RequestInformationRef.ContentLanguage) + ":</td></tr>").Append(Environment.NewLine)
                    htmString.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(Environment.NewLine)
                    ' Present only when the permission check above succeeded.
                    If hasImgLibPerms Then
                        htmString.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"moderate", "", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl perm moderate", RequestInformationRef.ContentLanguage)).Append("</a></li>").Append(Environment.NewLine)
                    End If
                    If (Me.UserId > 0) Then
                        htmString.Append("<li><a target=""" + ProfileTarget + """ href=""")
                        ' Default profile link: the user's URL alias when both site aliasing and
                        ' user aliasing are on and an alias exists; otherwise the board's
                        ' "profile" view with u set to the caller's id.
                        If UseDefaultLink = True Then
                            Dim aliasingSettings = ObjectFactory.GetAliasSettingsManager(RequestInformationRef).Get
                            If aliasingSettings.IsAliasingEnabled And aliasingSettings.IsUserAliasingEnabled Then
                                Dim alias_ As Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData
                                alias_ = ObjectFactory.GetAliasManager(RequestInformationRef).GetAlias(Me.UserId, Me.ContentLanguage, Jallavik.Cms.Common.EkEnumeration.TargetType.User)
                                If (alias_ IsNot Nothing) AndAlso alias_.Alias <> String.Empty Then
                                    ' Overwriting ProfileLink here does not change the listing
                                    ' rows. They read ProfileLink only when UseDefaultLink is
                                    ' False, and this branch runs only when it is True.
                                    ProfileLink = alias_.Alias
                                    htmString.Append(sitepath + ProfileLink)
                                Else
                                    ' Used when no alias exists or the alias text is empty.
                                    htmString.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"profile", "", "", Me.UserId.ToString()}, urlparams))
                                End If
                            Else
                                htmString.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"profile", "", "", Me.UserId.ToString()}, urlparams))
                            End If
                        Else
                            ' Custom template: {0} becomes the caller's user id.
                            htmString.Append(String.Format(ProfileLink, Me.UserId.ToString()))
                        End If
                        htmString.Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl profile", RequestInformationRef.ContentLanguage)).Append("</a></li>").Append(Environment.NewLine)
                        ' Notification management is linked for every logged-in user.
                        htmString.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "pm", "u"}, New String() {"managenotification", "", "", ""}, urlparams)).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl manage notify", RequestInformationRef.ContentLanguage)).Append("</a></li>").Append(Environment.NewLine)
                    End If
                    htmString.Append("</ul></td></tr>").Append(Environment.NewLine)

                    htmString.Append("</table>").Append(Environment.NewLine)

                    htmString.Append("</td>").Append(Environment.NewLine)
                    ' Right-hand cell; msgId decides what goes into it.
                    htmString.Append("<td class=""post ekPostBoardMessage"">").Append(Environment.NewLine)

                    ' Single-message mode. GetMessagesForMe was called with msgId, and a message
                    ' is shown only when exactly one result came back.
                    If (msgId > 0) Then


                        ' Placeholder kept when the lookup does not return exactly one message, or
                        ' when the caller is neither a recipient nor the sender. The reply and
                        ' delete controls appear only when the shown message has an Id above zero.
                        Dim newmsg As New PrivateMessage()
                        ' See if message was created by me but not sent
                        Dim fromSelfNotSent As Boolean = False
                        If (pmList.Length = 1) Then
                            ' Get message
                            newmsg = pmList(0)
                            ' Swaps in the empty placeholder for a message the user is neither
                            ' recipient nor sender of.
                            If Not (newmsg.IsARecipient(UserId) Or newmsg.FromUserID = UserId) Then
                                newmsg = New PrivateMessage()
                            End If
                            ' Flags a message the caller wrote but is not also a recipient of; the
                            ' reply button is left out for such a message.
                            If (newmsg.FromUserID = RequestInformationRef.CallerId) And (Not newmsg.IsARecipient(RequestInformationRef.CallerId)) Then
                                fromSelfNotSent = True
                            End If
                        End If

                        ' Deletion in single-message mode compares only the first id in
                        ' "delmessagelist" with the shown message. For example, "57, 60" while
                        ' viewing 57 deletes 57 alone. If the first id differs, DeleteMessageList
                        ' receives an empty array.
                        If (CustomParams.GetItemByName("delmessages").DoesAtrributeExist) Then
                            Dim idList As New System.Collections.ArrayList
                            ' Delete if in list.
                            If (Split((CustomParams.GetItemByName("delmessagelist").Value).ToString(), ",")(0).Trim() = newmsg.Id.ToString()) Then
                                idList.Add(newmsg.Id)
                            End If
                            Dim idListArray As Long()
                            ' The ArrayList holds Long values, so ToArray with Int64 produces the
                            ' Long() that DeleteMessageList takes.
                            idListArray = CType(idList.ToArray(GetType(System.Int64)), Long())
                            Dim msglist As New PrivateMessage(RequestInformationRef)
                            ' The second argument is True only while viewing sent items (folderid
                            ' 1).
                            msglist.DeleteMessageList(idListArray, folderIDForMsgs = 1)

                            ' After deletion the user is sent back to a listing: the inbox when
                            ' the caller was a recipient, sent items when the caller was only the
                            ' sender, and the inbox in any other case.
                            Dim deleteRedirectURL As String = ""
                            If (newmsg.IsARecipient(RequestInformationRef.CallerId)) Then
                                deleteRedirectURL = Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm", "folder"}, New String() {"messages"}, urlparams)
                            ElseIf (newmsg.FromUserID = RequestInformationRef.CallerId) Then
                                ' The folder name sits second in this name array so that "1" pairs
                                ' with it; the forum, object, page and pm parameters get no value.
                                deleteRedirectURL = Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm"}, New String() {"messages", "1"}, urlparams)
                            Else
                                deleteRedirectURL = Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm", "folder"}, New String() {"messages"}, urlparams)
                            End If
                            ' Deletion notice with a link, a five-second automatic redirect and a
                            ' Proceed button, all pointing at deleteRedirectURL.
                            htmString.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                            htmString.Append("<tr>").Append(Environment.NewLine)
                            htmString.Append("   <td class=""footer1"" align=""center"" colspan=""2"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl deleted msg", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("<tr>").Append(Environment.NewLine)
                            htmString.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(Environment.NewLine)
                            htmString.Append("   <td class=""post ekPostMessages"">")
                            htmString.Append("<div class=""ek_subaddtop"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl msg deleted", RequestInformationRef.ContentLanguage)).Append("</div><br/>")
                            htmString.Append("<div class=""ek_subaddlink""><a href=""" & deleteRedirectURL & """>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl click proceed", RequestInformationRef.ContentLanguage)).Append("</a></div>")
                            htmString.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                            ' deleteRedirectURL was HTML-encoded for href use, so it is decoded
                            ' first. It is then JavaScript-encoded twice, because it sits in a
                            ' single-quoted literal inside the double-quoted code string that
                            ' setTimeout evaluates.
                            htmString.Append("   setTimeout(""location.href='").Append(System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.JavaScriptStringEncode(Jallavik.Cms.Common.EkFunctions.HtmlDecode(deleteRedirectURL)))).Append("'"",5000); ").Append(Environment.NewLine)
                            htmString.Append("</script>").Append(Environment.NewLine)
                            htmString.Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("<tr>").Append(Environment.NewLine)
                            ' In the onclick attribute, the URL is JavaScript-encoded for the
                            ' literal and then HTML-encoded for the attribute.
                            htmString.Append("   <td class=""header1 ekHeader1"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value="" " + Me.EkMsgRef.GetMessageForLanguage("lbl proceed", RequestInformationRef.ContentLanguage) + " "" class=""pbutton"" onclick=""javascript:window.location.href='" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(Jallavik.Cms.Common.EkFunctions.HtmlDecode(deleteRedirectURL))) & "'; return false;"" /></td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("</table>").Append(Environment.NewLine)

                        Else
                            ' Message view: from, to, sent date and subject rows, then the body,
                            ' then the reply and delete controls.
                            htmString.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                            htmString.Append("<tr>").Append(Environment.NewLine)
                            htmString.Append("<td class=""footer1"" colspan=""2"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl view message", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            ' From to date subject tr
                            htmString.Append("<tr class=""post"">").Append(Environment.NewLine)
                            htmString.Append("<td align=""right"" width=""20"">").Append(Me.EkMsgRef.GetMessageForLanguage("generic from label", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                            ' The sender's display name is HTML-encoded.
                            htmString.Append("<td>").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(newmsg.FromUserDisplayName)).Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("<tr class=""post"">").Append(Environment.NewLine)
                            htmString.Append("<td align=""right"" width=""20"">").Append(Me.EkMsgRef.GetMessageForLanguage("generic to label", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                            ' The recipient list is joined with ";".
                            htmString.Append("<td>").Append(newmsg.GetFormattedRecipientList(";")).Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("<tr class=""post"">").Append(Environment.NewLine)
                            htmString.Append("<td align=""right"" width=""20"">").Append(Me.EkMsgRef.GetMessageForLanguage("generic sent label", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                            ' The date part comes from GetLongDatePattern; the time is DateCreated
                            ' converted from UTC to the user's time zone.
                            htmString.Append("<td>").Append(Me.GetLongDatePattern(newmsg.DateCreated) + " " + Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(newmsg.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone).ToLongTimeString()).Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("<tr class=""post"">").Append(Environment.NewLine)
                            htmString.Append("<td align=""right"" width=""20"">").Append(Me.EkMsgRef.GetMessageForLanguage("generic subject label", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                            ' The subject is HTML-encoded.
                            htmString.Append("<td>").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(newmsg.Subject)).Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("<tr class=""post"">").Append(Environment.NewLine)
                            htmString.Append("<td colspan=""2"">").Append(newmsg.Message).Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("<tr class=""footer1"">").Append(Environment.NewLine)
                            htmString.Append("<td colspan=""2"">")
                            htmString.Append("<div class=""ekForumButtonWrapper"">").Append(Environment.NewLine)
                            ' The placeholder message gets no reply or delete controls.
                            If (newmsg.Id > 0) Then
                                ' Reply requires that the sender still exists and that the caller
                                ' is not the sole writer without being a recipient. The link opens
                                ' the "pmessage" view with u set to the sender and pm set to this
                                ' message.
                                If (Not fromSelfNotSent) AndAlso (Not newmsg.FromUserDeleted) Then
                                    htmString.Append("<a class=""ekForumButton ekForumButtonReply"" title=""" + Me.EkMsgRef.GetMessageForLanguage("lbl reply", RequestInformationRef.ContentLanguage) + """ href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "u", "pm"}, New String() {"pmessage", "", newmsg.FromUserID.ToString(), newmsg.Id}, urlparams)).Append(""">" + Me.EkMsgRef.GetMessageForLanguage("lbl reply", RequestInformationRef.ContentLanguage) + "</a>")
                                End If
                                ' setDeleteMessage sets the hidden delMessageFlag field to "true"
                                ' and submits the page's first form.
                                htmString.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                                htmString.Append("function setDeleteMessage(){").Append(Environment.NewLine)
                                htmString.Append("   var deleteFlag = document.getElementById('delMessageFlag');").Append(Environment.NewLine)
                                htmString.Append("   if (deleteFlag != null) {").Append(Environment.NewLine)
                                htmString.Append("       deleteFlag.value = ""true"";").Append(Environment.NewLine)
                                htmString.Append("   }").Append(Environment.NewLine)
                                htmString.Append("   document.forms[0].submit();").Append(Environment.NewLine)
                                htmString.Append("}").Append(Environment.NewLine)
                                htmString.Append("</script>").Append(Environment.NewLine)
                                htmString.Append("<input type=""hidden"" name=""delMessageFlag"" id=""delMessageFlag"" />")
                                ' The delete link points at the "messages" view with pm cleared,
                                ' and calls setDeleteMessage on click.
                                htmString.Append("<a class=""ekForumButton ekForumButtonDeleteMesssage"" href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "pm"}, New String() {"messages", ""}, urlparams)).Append(""" onclick=""setDeleteMessage();"" title=""" + Me.EkMsgRef.GetMessageForLanguage("generic delete title", RequestInformationRef.ContentLanguage) + """ >" + Me.EkMsgRef.GetMessageForLanguage("generic delete title", RequestInformationRef.ContentLanguage) + "</a>")
                                ' Hidden field named like the listing checkboxes
                                ' (forum_message_delcheck_ followed by the message id), with an
                                ' empty value.
                                htmString.Append("<input type=""hidden"" id=""forum_message_delcheck_").Append(newmsg.Id.ToString()).Append(""" name=""forum_message_delcheck_").Append(newmsg.Id.ToString()).Append(""" value="""" />")
                            End If
                            htmString.Append("</div>").Append(Environment.NewLine)
                            htmString.Append("</td>").Append(Environment.NewLine)
                            htmString.Append("</tr>").Append(Environment.NewLine)
                            htmString.Append("</table>").Append(Environment.NewLine)

                            ' Mark the message as read.
                            If (Not newmsg.IsReadByMe(RequestInformationRef.CallerId)) And (newmsg.IsARecipient(RequestInformationRef.CallerId)) Then
                                newmsg.SetRI(RequestInformationRef)
                                newmsg.MarkAsRead()
                            End If
                        End If
                    Else
                        ' Delete all selected messages.
                        If (CustomParams.GetItemByName("delmessages").DoesAtrributeExist) Then
                            ' Folder-mode deletion: each trimmed id in "delmessagelist" is matched
                            ' against the messages currently in this folder, so ids that are not
                            ' in this folder are ignored.
                            Dim idList As New System.Collections.ArrayList
                            Dim msgIdList As String() = Split((CustomParams.GetItemByName("delmessagelist").Value).ToString(), ",")
                            Dim i As Integer
                            Dim j As Integer
                            ' The outer loop runs over the folder's messages; the inner loop runs
                            ' over the requested ids.
                            For j = 0 To pmList.Length - 1
                                For i = 0 To msgIdList.Length - 1
                                    If (msgIdList(i).Trim() = pmList(j).Id.ToString()) Then
                                        idList.Add(pmList(j).Id)
                                        ' Leaving the inner loop at the first match adds each
                                        ' message at most once. For example, "12, 15,12" with 12
                                        ' and 15 in the folder gives {12, 15}.
                                        Exit For 'Unique ID, exit loop is the found message ID.
                                    End If
                                Next
                            Next
                            Dim idListArray As Long()
                            idListArray = CType(idList.ToArray(GetType(System.Int64)), Long())
                            Dim msglist As New PrivateMessage(RequestInformationRef)
                            ' True for sent items, as in single-message mode.
                            msglist.DeleteMessageList(idListArray, folderIDForMsgs = 1)
                            ' Fetched again so the table below no longer lists the deleted
                            ' messages.
                            pmList = msg.GetMessagesForMe(folderIDForMsgs, msgId)
                        End If

                        ' checkAllMsg copies the header checkbox state to every input whose id
                        ' starts with forum_message_delcheck, which are the row checkboxes written
                        ' below.
                        htmString.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                        htmString.Append("function checkAllMsg(master){").Append(Environment.NewLine)
                        htmString.Append("   var checked = master.checked;").Append(Environment.NewLine)
                        htmString.Append("   var col = document.getElementsByTagName('INPUT');").Append(Environment.NewLine)
                        htmString.Append("   for (var i=0; i < col.length; i++) {").Append(Environment.NewLine)
                        htmString.Append("       if (col[i].id.indexOf('forum_message_delcheck') == 0) { ").Append(Environment.NewLine)
                        htmString.Append("           col[i].checked = checked;").Append(Environment.NewLine)
                        htmString.Append("       }").Append(Environment.NewLine)
                        htmString.Append("   }").Append(Environment.NewLine)
                        htmString.Append("}").Append(Environment.NewLine)
                        htmString.Append("</script>").Append(Environment.NewLine)

                        htmString.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                        htmString.Append("<tr>").Append(Environment.NewLine)
                        ' The heading follows the folder: "sent items" for 1, "inbox" for any
                        ' other value.
                        If (folderIDForMsgs = 1) Then
                            htmString.Append("<td class=""footer1"" colspan=""6"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl sent items", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                        Else
                            htmString.Append("<td class=""footer1"" colspan=""6"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl inbox", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                        End If
                        htmString.Append("</tr>").Append(Environment.NewLine)
                        htmString.Append("<tr class=""header2"">").Append(Environment.NewLine)
                        htmString.Append("<td>&nbsp;</td>").Append(Environment.NewLine)
                        htmString.Append("<td>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl generic subject", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                        ' Sent items show the recipients; every other folder shows the sender.
                        If (folderIDForMsgs = 1) Then ' Sentbox
                            htmString.Append("<td>").Append(Me.EkMsgRef.GetMessageForLanguage("lbl generic to", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                        Else
                            htmString.Append("<td> ").Append(Me.EkMsgRef.GetMessageForLanguage("lbl generic from", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                        End If
                        htmString.Append("<td> ").Append(Me.EkMsgRef.GetMessageForLanguage("lbl generic date", RequestInformationRef.ContentLanguage)).Append("</td>").Append(Environment.NewLine)
                        ' Header checkbox that drives checkAllMsg.
                        htmString.Append("<td align=""center""><input type=""checkbox"" id=""ekdelallmsg"" name=""ekdelallmsg"" onclick=""javascript:checkAllMsg(this);"" /></td>").Append(Environment.NewLine)
                        htmString.Append("</tr>").Append(Environment.NewLine)
                        If (pmList.Length > 0) Then
                            Dim i As Integer
                            For i = 0 To pmList.Length - 1
                                htmString.Append("<tr class=""post"">").Append(Environment.NewLine)
                                htmString.Append("<td align=""center"">")
                                ' Outside sent items, unread messages get email-icon-read.gif and
                                ' read ones get email-icon.gif; in sent items every row gets
                                ' email-icon.gif. Both images are taken from themePath.
                                If Not pmList(i).IsReadByMe(RequestInformationRef.CallerId) And folderIDForMsgs <> 1 Then
                                    htmString.Append("<img src='").Append(themePath).Append("email-icon-read.gif'/>")
                                Else
                                    htmString.Append("<img src='").Append(themePath).Append("email-icon.gif'/>")
                                End If
                                htmString.Append("</td>").Append(Environment.NewLine)

                                ' Msg-Subject
                                htmString.Append("<td><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {"folder", "pm"}, New String() {IIf((folderIDForMsgs = 1), "1", ""), CStr(pmList(i).Id)}, urlparams)).Append(""">").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(pmList(i).Subject)).Append("</a></td>").Append(Environment.NewLine)
                                ' To/From-Label.
                                If (folderIDForMsgs = 1) Then ' for "To:" use Data.Recipients[] info.
                                    ' Sent items get one profile link per recipient, separated by
                                    ' "; " with none after the last; for example, three recipients
                                    ' give "A; B; C".
                                    htmString.Append("<td>")
                                    Dim k As Integer = 0
                                    For k = 0 To pmList(i).Recipients.Length - 1
                                        htmString.Append("<a target=""" + ProfileTarget + """ href=""")
                                        If UseDefaultLink = True Then
                                            ' Default profile view for the recipient; the alias
                                            ' lookup used for the caller's own link is not applied
                                            ' to these rows.
                                            htmString.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "u"}, New String() {"profile", "", pmList(i).Recipients(k).ToUserID.ToString()}, urlparams))
                                        Else
                                            htmString.Append(String.Format(ProfileLink, pmList(i).Recipients(k).ToUserID.ToString()))
                                        End If
                                        ' Recipient names are HTML-encoded, and the separator is
                                        ' appended after every recipient except the last.
                                        htmString.Append(""">").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(pmList(i).Recipients(k).ToUserDisplayName)).Append("</a>" & IIf(k < pmList(i).Recipients.Length - 1, "; ", ""))
                                    Next
                                    htmString.Append("</td>").Append(Environment.NewLine)
                                Else ' All other folders, use Data.FromUserID info
                                    ' A sender whose account is deleted is shown as plain encoded
                                    ' text, with no reply or profile link.
                                    If pmList(i).FromUserDeleted Then
                                        htmString.Append("<td>").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(pmList(i).FromUserDisplayName)).Append("</td>").Append(Environment.NewLine)
                                    Else
                                        ' The reply icon opens the "pmessage" view with u set to
                                        ' the sender and pm set to this message; the sender's
                                        ' profile link follows it.
                                        htmString.Append("<td><a title=""" + Me.EkMsgRef.GetMessageForLanguage("lbl reply", RequestInformationRef.ContentLanguage) + """ href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "u", "pm"}, New String() {"pmessage", "", pmList(i).FromUserID.ToString(), pmList(i).Id}, urlparams)).Append("""><img alt="""" src='" & themePath & "email-reply.gif'/></a>&nbsp;<a target=""" + ProfileTarget + """ href=""")
                                        If UseDefaultLink = True Then
                                            htmString.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", "u"}, New String() {"profile", "", pmList(i).FromUserID.ToString()}, urlparams))
                                        Else
                                            htmString.Append(String.Format(ProfileLink, pmList(i).FromUserID.ToString()))
                                        End If
                                        ' Sender name is HTML-encoded inside the profile link.
                                        htmString.Append(""">").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(pmList(i).FromUserDisplayName)).Append("</a></td>").Append(Environment.NewLine)
                                    End If

                                End If
                                ' Same date and time format as the single-message view.
                                htmString.Append("<td>").Append(Me.GetLongDatePattern(pmList(i).DateCreated)).Append(" ").Append(Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(pmList(i).DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone).ToLongTimeString()).Append("</td>").Append(Environment.NewLine)
                                ' Checkbox named forum_message_delcheck_ plus the id; checkAllMsg
                                ' and validatechk find these boxes by that id prefix.
                                htmString.Append("<td align=""center""><input id=""forum_message_delcheck_").Append(pmList(i).Id.ToString()).Append(""" type=""checkbox"" name=""forum_message_delcheck_").Append(pmList(i).Id.ToString()).Append(""" /></td>").Append(Environment.NewLine)
                                htmString.Append("</tr>").Append(Environment.NewLine)
                            Next
                        Else
                            htmString.Append("<tr class=""post"">").Append(Environment.NewLine)
                            ' Five cells across, matching the five header columns.
                            htmString.Append("<td>&nbsp;</td><td colspan=""3"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl no msgs", RequestInformationRef.ContentLanguage)).Append("</td><td>&nbsp;</td>")
                            htmString.Append("</tr>").Append(Environment.NewLine)
                        End If

                        ' validatechk sets x to 1 when any forum_message_delcheck box is checked.
                        ' It then asks for confirmation, or shows an alert and returns false when
                        ' none is checked, which cancels the submit.
                        htmString.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                        htmString.Append("function validatechk(){").Append(Environment.NewLine)
                        htmString.Append("  var x;").Append(Environment.NewLine)
                        htmString.Append("   var col = document.getElementsByTagName('INPUT');").Append(Environment.NewLine)
                        htmString.Append("   for (var i=0; i < col.length; i++) {").Append(Environment.NewLine)
                        htmString.Append("       if (col[i].id.indexOf('forum_message_delcheck') == 0) { ").Append(Environment.NewLine)
                        htmString.Append("       if (col[i].checked == true){").Append(Environment.NewLine)
                        htmString.Append("   x = 1;").Append(Environment.NewLine)
                        htmString.Append("           }").Append(Environment.NewLine)
                        htmString.Append("       }").Append(Environment.NewLine)
                        htmString.Append("   }").Append(Environment.NewLine)
                        htmString.Append("if(x==1){if(confirm('" & Me.EkMsgRef.GetMessageForLanguage("js del all selected message", RequestInformationRef.ContentLanguage) & "')== false) { return false;}}").Append(Environment.NewLine)
                        htmString.Append("if(x!=1){").Append(Environment.NewLine)
                        htmString.Append(" alert('No messages selected'); return false;").Append(Environment.NewLine)
                        htmString.Append("       }").Append(Environment.NewLine)
                        htmString.Append("   return true;}").Append(Environment.NewLine)
                        htmString.Append("</script>").Append(Environment.NewLine)
                        htmString.Append("<tr class=""footer1"">").Append(Environment.NewLine)
                        ' Submit button named delmessages, the same key this method checks in
                        ' CustomParams before drawing the listing; its click runs validatechk
                        ' first.
                        htmString.Append("<td colspan=""6"" align=""right""><input type=""submit"" name=""delmessages"" value=""" & Me.EkMsgRef.GetMessageForLanguage("lbl del sel", RequestInformationRef.ContentLanguage) & """ onclick=""return validatechk()"" /></td>").Append(Environment.NewLine)
                        htmString.Append("</tr>").Append(Environment.NewLine)
                        htmString.Append("</table>").Append(Environment.NewLine)

                    End If


                    ' Closes the right-hand cell, then ends the outer table with an empty footer
                    ' row.
                    htmString.Append("</td>").Append(Environment.NewLine)
                    htmString.Append("</tr>").Append(Environment.NewLine)
                    htmString.Append("<tr>").Append(Environment.NewLine)
                    htmString.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    htmString.Append("</tr>").Append(Environment.NewLine)
                    htmString.Append("</tbody></table>").Append(Environment.NewLine)

                Else 'user not logged in
                    ' Anonymous callers see only a localized notice; no messages are fetched and
                    ' no deletion runs.
                    htmString.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(Environment.NewLine)
                    htmString.Append("<tbody>").Append(Environment.NewLine)
                    htmString.Append("<tr>").Append(Environment.NewLine)
                    htmString.Append("<td class=""header1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    htmString.Append("</tr>").Append(Environment.NewLine)
                    htmString.Append("<tr>").Append(Environment.NewLine)
                    htmString.Append("<td class=""post ekPostBoardMessage"">&nbsp;</td><td class=""post ekPostBoardMessage"">").Append(Environment.NewLine)
                    htmString.Append(Me.EkMsgRef.GetMessageForLanguage("lbl must be logged in to view messages", RequestInformationRef.ContentLanguage)).Append(Environment.NewLine)
                    htmString.Append("</td>").Append(Environment.NewLine)
                    htmString.Append("</tr>").Append(Environment.NewLine)
                    htmString.Append("<tr>").Append(Environment.NewLine)
                    htmString.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    htmString.Append("</tr>").Append(Environment.NewLine)
                    htmString.Append("</tbody></table>").Append(Environment.NewLine)

                End If
            Else
                ' An unknown board, or one without categories, renders nothing.
                htmString.Append("")
            End If
        Catch ex As Exception
            ' Any failure above, such as a non-numeric folderid or messageid, is passed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try


        ' Returns the markup built so far.
        Return htmString.ToString

    End Function

End Class
