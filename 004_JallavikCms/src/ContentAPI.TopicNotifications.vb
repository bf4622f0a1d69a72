' Builds the HTML for a discussion board's "manage notifications" page, removes the watches a user
' selected, and records which topics the user has opened in the current session.
' GetDiscussionBoard_ManageNotification reads options from CustomParams, loads the board and the
' user's permissions, and writes the navigation links and the control panel. It then either
' deletes the listed watches and writes a page that redirects after a delay, or draws the user's
' watches through BuildNotificationPanel. The checkbox names that BuildNotificationPanel writes
' use the same b_, f_ and t_ prefixes that the delete branch parses. TopicViewed, HasViewedTopic
' and ConditionalNewForTopic all share one Long array kept in Session("ek_topicsViewed").
#Region "Imports"

Imports System
Imports System.ApplicationServices
Imports System.Data.OracleClient
Imports System.IO
Imports System.Web
Imports System.Web.HttpContext
Imports System.Text
Imports Jallavik.Cms.BusinessObjects.Context.Syndication
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.ModuleAPI
Imports Jallavik.Cms.XmlConfigAPI
Imports Jallavik.Cms.Framework.Applications.PageBuilder
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.BusinessObjects.Tagging.Aggregation
Imports Jallavik.Cms.BusinessObjects.Tagging
Imports System.Transactions
Imports Jallavik.Cms.EntityStatistics
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Api
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Framework.Personalization
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Framework.Settings.DiffMatchPatch

#End Region

Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Public Methods"
    ''' <summary>
    ''' Build "Manage Notifications" panel for Discussion Forums Framework Control
    ''' </summary>
    ''' <param name="boardID"></param>
    ''' <param name="scUniqueID"></param>
    ''' <param name="ShowMode"></param>
    ''' <param name="urlpath"></param>
    ''' <param name="urlparams"></param>
    ''' <param name="CustomParams"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDiscussionBoard_ManageNotification(ByVal boardID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String

        ' The markup is built in one StringBuilder and returned as a single string. Every error
        ' inside the Try is passed to EkException.ThrowException. When the board id does not
        ' resolve, the result is an empty string.
        Dim output As New StringBuilder
        Dim perms As New PermissionData
        Dim content As Jallavik.Cms.Content.EkContent
        Dim board As DiscussionBoard
        Dim canupload As Boolean = False
        Dim notifications As New ArrayList
        Dim usestandardhead As Boolean = True
        Dim usedeletenotify As Boolean = False
        Dim foundItems As Boolean = False
        Dim profileLink As String = "Use Default"  ' javascript string format (e.g. javascript:displayProfile("{0}", this))
        Dim profileTarget As String = "_self"
        Dim useDefaultProfile As Boolean = True
        Try
            ' The profilelink and profilelinktarget options are optional and default to "Use
            ' Default" and "_self". The value of profileLink is later used as a String.Format
            ' template that receives the user id.
            If CustomParams.GetItemByName("profilelink").DoesAtrributeExist Then
                profileLink = CustomParams.GetItemByName("profilelink").Value
            End If
            If CustomParams.GetItemByName("profilelinktarget").DoesAtrributeExist Then
                profileTarget = CustomParams.GetItemByName("profilelinktarget").Value
            End If
            ' The result of this call decides, further down, whether the profile link is built
            ' from urlpath or formatted from profileLink.
            useDefaultProfile = UseDefaultProfileLink(profileLink)

            content = Me.EkContentRef
            ' Every later step depends on this lookup, so a missing board skips all rendering and
            ' falls through to the empty Else branch near the end.
            board = content.GetBoardbyID(boardID)
            Dim currentSitePath As String = SitePath

            Dim theme As String = ""
            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                theme = CustomParams.GetItemByName("theme").Value
            End If
            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                ' Convert.ToBoolean accepts only "true" or "false", in any letter case. Any other
                ' addlinktag text throws and ends in the outer Catch.
                usestandardhead = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If
            If Not board Is Nothing Then

                ' Anonymous users (UserId of zero or less) keep the empty PermissionData created
                ' above, so canupload stays False for them.
                If Me.UserId > 0 Then
                    perms = Me.LoadPermissions(boardID, "folder", ContentAPI.PermissionResultType.Common)
                    If perms.CanAddToImageLib Then
                        canupload = True
                    End If
                End If

                If usestandardhead Then
                    ' The board is treated as FolderData to reach its StyleSheet and Name. The
                    ' stylesheet link is prefixed with SitePath.
                    output.Append("<link href=""" & currentSitePath & CType(board, FolderData).StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If

                ' The stylesheet option is created when it is absent and then always overwritten
                ' with the board's stylesheet, so the caller sees the board's value in
                ' CustomParams after the call.
                If Not CustomParams.GetItemByName("stylesheet").DoesAtrributeExist Then
                    CustomParams.Add("stylesheet")
                End If
                CustomParams.GetItemByName("stylesheet").Value = CType(board, FolderData).StyleSheet

                ' Only the presence of delnotify is checked. Its value is never read, and
                ' delnotifylist supplies the items to delete.
                If CustomParams.GetItemByName("delnotify").DoesAtrributeExist Then
                    usedeletenotify = True
                End If

                Dim newtheme As String
                ' The theme path is resolved in order: the named theme from GetTheme, then the
                ' folder holding the board's stylesheet, then the default themes folder under
                ' AppPath. For example, the stylesheet "forum/blue/site.css" yields "forum/blue"
                ' from GetDirectoryName, which becomes "forum/blue/" and is prefixed with
                ' SitePath. A stylesheet with no folder part gives an empty directory, so newtheme
                ' is just SitePath.
                Dim themepath As String = Me.GetTheme(theme)
                If themepath.Length <= 0 Then
                    If CType(board, Jallavik.Cms.FolderData).StyleSheet <> "" Then
                        Try
                            themepath = System.IO.Path.GetDirectoryName(CType(board, Jallavik.Cms.FolderData).StyleSheet)
                            If themepath.Length > 0 Then
                                themepath = themepath.Replace("\", "/")
                                themepath = themepath & "/"
                            End If
                            newtheme = SitePath & themepath
                        Catch ex As Exception
                            ' GetDirectoryName throws on paths it cannot parse, and this Catch
                            ' falls back to the default themes folder instead of failing the whole
                            ' page.
                            newtheme = AppPath & "/threadeddisc/themes/"
                        End Try
                    Else
                        newtheme = AppPath & "/threadeddisc/themes/"
                    End If
                Else
                    newtheme = themepath
                End If

                ' Breadcrumb link back to the board. urlpath is HTML-encoded and the query string
                ' comes from geturlstring with the current urlparams.
                output.Append("<p class='navlinks'>").Append(Environment.NewLine)
                output.Append("   <a href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {}, urlparams) & """>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(CType(board, FolderData).Name) & "</a>")
                output.Append(Environment.NewLine)
                output.Append("</p>").Append(Environment.NewLine)

                output.Append("<table class=""command ekCommand"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                output.Append("<tr>").Append(Environment.NewLine)
                output.Append("<td align=""right"">").Append(Environment.NewLine)
                output.Append("<div class=""ekForumButtonWrapper"">").Append(Environment.NewLine)
                ' The control panel button needs a signed-in user and the image-library add
                ' permission. The search button below is written for everyone.
                If (Me.UserId > 0) And (Not perms Is Nothing) Then
                    If perms.CanAddToImageLib Then
                        output.Append("<a class=""ekForumButton ekForumButtonControlPanel"" title=""" & Me.EkMsgRef.GetMessageForLanguage("alt controlpanel", Me.RequestInformationRef.ContentLanguage) & """ href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"messages"}, urlparams) & """>" & Me.EkMsgRef.GetMessageForLanguage("caption controlpanel", Me.RequestInformationRef.ContentLanguage) & "</a>")
                        output.Append(Environment.NewLine)
                    End If
                End If
                output.Append("<a class=""ekForumButton ekForumButtonSearch"" title=""" & Me.EkMsgRef.GetMessageForLanguage("alt search forum", Me.RequestInformationRef.ContentLanguage) & """ href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", "u", "objectid", "objecttype", "page", "tellara", "pm"}, New String() {"search"}, urlparams) & """>" & Me.EkMsgRef.GetMessageForLanguage("caption search forum", Me.RequestInformationRef.ContentLanguage) & "</a>")
                output.Append(Environment.NewLine)
                output.Append("</div>").Append(Environment.NewLine)

                output.Append("</td>").Append(Environment.NewLine)
                output.Append("</tr>").Append(Environment.NewLine)
                output.Append("</table>").Append(Environment.NewLine)

                ' Only signed-in users get the messaging links, the quick links and the
                ' notification table. Everyone else gets the short message in the Else branch.
                If Me.UserId > 0 Then

                    output.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(Environment.NewLine)
                    output.Append("<tbody>").Append(Environment.NewLine)
                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td colspan=""2"" class=""header1"">" & Me.EkMsgRef.GetMessageForLanguage("lbl control panel", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td class=""post ekPostNotify"">").Append(Environment.NewLine)
                    output.Append("<table width=""100%"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                    output.Append("<tr class=""header2""><td>" & Me.EkMsgRef.GetMessageForLanguage("lbl messaging", Me.RequestInformationRef.ContentLanguage) & ":</td></tr>").Append(Environment.NewLine)
                    output.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(Environment.NewLine)
                    ' The Inbox and Sent Items links differ only in the second value passed to
                    ' geturlstring: an empty string for the inbox and "1" for sent items.
                    output.Append("<li><a href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "folder", "pm", "u"}, New String() {"messages", "", "", ""}, urlparams) & """>" & Me.EkMsgRef.GetMessageForLanguage("lbl inbox", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(Environment.NewLine)
                    output.Append("<li><a href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "folder", "pm", "u"}, New String() {"messages", "1", "", ""}, urlparams) & """>" & Me.EkMsgRef.GetMessageForLanguage("lbl sent items", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(Environment.NewLine)
                    output.Append("</ul></td></tr>").Append(Environment.NewLine)
                    output.Append("<tr><td>&nbsp;</td></tr>").Append(Environment.NewLine)
                    output.Append("<tr class='header2'><td>" & Me.EkMsgRef.GetMessageForLanguage("lbl quick link", Me.RequestInformationRef.ContentLanguage) & ":</td></tr>").Append(Environment.NewLine)
                    output.Append("<tr><td><ul class=""ekMessagingLinks"">").Append(Environment.NewLine)
                    ' The moderate link uses the same permission that enables the control panel
                    ' button.
                    If canupload Then
                        output.Append("<li><a href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "folder", "pm", "u"}, New String() {"moderate", "", "", ""}, urlparams) & """>" & Me.EkMsgRef.GetMessageForLanguage("lbl perm moderate", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(Environment.NewLine)
                    End If
                    ' Watches are always fetched here, but they are only rendered when the page is
                    ' not in delete mode.
                    notifications = content.GetUserNotifications(boardID, Me.UserId)
                    output.Append("<li><a target=""" & profileTarget & """ href=""")
                    If useDefaultProfile Then
                        output.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "folder", "pm", "u"}, New String() {"profile", "", "", Me.UserId.ToString}, urlparams))
                    Else
                        ' The profile template receives only the user id. For example, the
                        ' template javascript:displayProfile("{0}", this) with user 42 becomes
                        ' javascript:displayProfile("42", this). Braces other than a placeholder
                        ' in the template make String.Format throw.
                        output.Append(String.Format(profileLink, Me.UserId.ToString))
                    End If
                    output.Append(""">" & Me.EkMsgRef.GetMessageForLanguage("lbl profile", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(Environment.NewLine)

                    output.Append("<li><a href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "folder", "pm", "u"}, New String() {"managenotification", "", "", ""}, urlparams) & """>" & Me.EkMsgRef.GetMessageForLanguage("lbl manage notify", Me.RequestInformationRef.ContentLanguage) & "</a></li>").Append(Environment.NewLine)
                    output.Append("</ul></td></tr>").Append(Environment.NewLine)
                    output.Append("</table>").Append(Environment.NewLine)
                    output.Append("</td>").Append(Environment.NewLine)

                    output.Append("<td class=""post ekPostManageNotify"">").Append(Environment.NewLine)
                    output.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td class=""footer1"" colspan=""4"">" & Me.EkMsgRef.GetMessageForLanguage("lbl manage notify", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    ' Delete mode runs in two steps: first each listed watch is removed, then a
                    ' confirmation with a timed redirect back to the manage view is written. No
                    ' delete button is offered in this mode because foundItems stays False.
                    If usedeletenotify Then
                        Dim sendLink As String = ""
                        ' first process delete request
                        Dim aryList As String() = CType(Array.CreateInstance(GetType(String), 0), String())
                        ' delnotifylist is split on commas. Blank entries, such as the one after a
                        ' trailing comma, are skipped by the Trim check below.
                        aryList = Split(CType(CustomParams.GetItemByName("delnotifylist").Value, String), ",")
                        If Not aryList Is Nothing AndAlso aryList.Length > 0 Then
                            For i As Integer = 0 To aryList.Length - 1
                                If aryList(i).Trim.Length > 0 Then
                                    Dim itemId As Integer = -1
                                    Dim itemText As String = aryList(i)
                                    Dim itemType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes = EkEnumeration.CMSObjectTypes.ThreadedDiscussion
                                    ' Only entries whose prefix is b_, f_ or t_ (in any case) are
                                    ' processed. Any other entry is ignored.
                                    If aryList(i).ToLower.IndexOf("b_") = 0 Or aryList(i).ToLower.IndexOf("f_") = 0 Or aryList(i).ToLower.IndexOf("t_") = 0 Then
                                        ' The two-character prefix is stripped and the remainder
                                        ' must be numeric. For example, "f_12" gives itemText
                                        ' "12", itemId 12, and the letter "f" for the type check.
                                        ' A bare "b_" stays "b_" and fails the numeric test.
                                        If itemText.Length > 2 Then
                                            itemText = Mid(itemText, 3)
                                        End If
                                        If EkFunctions.IsNumeric(itemText) Then
                                            ' Convert.ToInt32 throws on a number outside the Int32
                                            ' range, and that exception reaches the outer Catch.
                                            itemId = Convert.ToInt32(itemText)
                                            itemText = Mid(aryList(i), 1, 1)
                                            ' The letter "b" is compared against a literal. The
                                            ' other two cases compare the letter with the current
                                            ' DynamicForumParam and DynamicThreadParam values.
                                            ' When nothing matches, the type keeps its
                                            ' ThreadedDiscussion default.
                                            Select Case itemText.ToLower
                                                Case "b"
                                                    itemType = Common.EkEnumeration.CMSObjectTypes.DiscussionBoard
                                                Case CustomParams.GetItemByName("DynamicForumParam").Value
                                                    itemType = Common.EkEnumeration.CMSObjectTypes.DiscussionForum
                                                Case CustomParams.GetItemByName("DynamicThreadParam").Value
                                                    itemType = Common.EkEnumeration.CMSObjectTypes.ThreadedDiscussion
                                            End Select
                                            ' Each parsed item is registered for the current user
                                            ' with NotificationType.Deleted. This happens once per
                                            ' list entry, so repeated entries produce repeated
                                            ' calls.
                                            Me.EkContentRef.AddWatch(itemId, itemType, Me.UserId, -1, Common.EkEnumeration.NotificationType.Deleted)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' next display deleted items
                        sendLink = Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath) & Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), "objectid", "objecttype", "page", "pm", "folder"}, New String() {"managenotification"}, urlparams)
                        ' sendLink, built just above, points back to the managenotification view
                        ' and is already HTML-encoded for use in href attributes.
                        output.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                        output.Append("<tr>").Append(Environment.NewLine)
                        output.Append("   <td class=""footer1"" align=""center"" colspan=""2"">" & Me.EkMsgRef.GetMessageForLanguage("lbl deleted notify", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(Environment.NewLine)
                        output.Append("</tr>").Append(Environment.NewLine)
                        output.Append("<tr>").Append(Environment.NewLine)
                        output.Append("   <td class=""postformheader ekPostFormHeader"">&nbsp;</td>").Append(Environment.NewLine)
                        output.Append("   <td class=""post ekPost"">")
                        output.Append("<div class=""ek_subaddtop"">" & Me.EkMsgRef.GetMessageForLanguage("lbl notify deleted", Me.RequestInformationRef.ContentLanguage) & "</div><br/>")
                        output.Append("<div class=""ek_subaddlink""><a href=""" & sendLink & """>" & Me.EkMsgRef.GetMessageForLanguage("lbl click proceed", Me.RequestInformationRef.ContentLanguage) & "</a></div>")
                        output.Append("<script type=""text/javascript"" language=""Javascript"">").Append(Environment.NewLine)
                        ' The link is decoded from its HTML form and then JavaScript-encoded
                        ' twice. It sits inside a single-quoted string that is itself inside the
                        ' double-quoted string given to setTimeout, so each level of parsing
                        ' removes one layer. The 5000 ms delay leaves the confirmation visible for
                        ' five seconds.
                        output.Append("   setTimeout(""location.href='" & HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode(Jallavik.Cms.Common.EkFunctions.HtmlDecode(sendLink))) & "'"",5000); ").Append(Environment.NewLine)
                        output.Append("</script>").Append(Environment.NewLine)
                        output.Append("</td>").Append(Environment.NewLine)
                        output.Append("</tr>").Append(Environment.NewLine)
                        output.Append("<tr>").Append(Environment.NewLine)
                        ' Inside an onclick attribute there is one JavaScript string level plus
                        ' the HTML attribute. The link is therefore decoded, JavaScript-encoded
                        ' once and then HTML-encoded.
                        output.Append("   <td class=""header1 ekHeader1"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value="" " & Me.EkMsgRef.GetMessageForLanguage("lbl proceed", Me.RequestInformationRef.ContentLanguage) & " "" class=""pbutton"" onclick=""javascript:window.location.href='" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(HttpUtility.JavaScriptStringEncode(Jallavik.Cms.Common.EkFunctions.HtmlDecode(sendLink))) & "'; return false;"" /></td>").Append(Environment.NewLine)
                        output.Append("</tr>").Append(Environment.NewLine)
                        output.Append("</table>").Append(Environment.NewLine)
                    Else
                        ' In normal mode the watch list fills the panel. foundItems is passed
                        ' ByRef and becomes True only if at least one watch type is "0" or "1".
                        output.Append("<tr class=""post""><td colspan=""4"">" & BuildNotificationPanel(notifications, newtheme, foundItems) & "</td></tr>")
                    End If
                    output.Append("<tr>").Append(Environment.NewLine)
                    ' The delete-selected submit button appears only when the panel set
                    ' foundItems. Its id and name are derived from scUniqueID so the posting
                    ' control can recognise it.
                    output.Append("<td class=""footer1"" colspan=""4"" align=""right"">" & IIf(foundItems, "<input type=""submit"" id=""" & scUniqueID & "_del_notify"" name=""" & scUniqueID & "_del_notify"" value=""" & Me.EkMsgRef.GetMessageForLanguage("lbl del sel", Me.RequestInformationRef.ContentLanguage) & """ onclick=""return confirm('" & Me.EkMsgRef.GetMessageForLanguage("js del notify confirm", Me.RequestInformationRef.ContentLanguage) & "')"" />", "") & "&nbsp;</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    output.Append("</table>").Append(Environment.NewLine)
                    output.Append("</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    output.Append("</tbody></table>").Append(Environment.NewLine)
                Else
                    ' Anonymous view: an otherwise empty table containing a fixed English message,
                    ' with no notification data loaded.
                    output.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">").Append(Environment.NewLine)
                    output.Append("<tbody>").Append(Environment.NewLine)
                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td class=""header1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td class=""post ekPostManageNotify"">&nbsp;</td><td class=""post ekPostManageNotify"">").Append(Environment.NewLine)
                    output.Append("You need to be logged in to manage notifications.").Append(Environment.NewLine)
                    output.Append("</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                    output.Append("</tbody></table>").Append(Environment.NewLine)
                End If
            Else
                ' Board not found: nothing is appended, so the method returns an empty string.
                output.Append("")
            End If
        Catch ex As Exception
            ' Failures anywhere above are passed to EkException.ThrowException, including
            ' permission loading, parameter conversion and the delete calls.
            EkException.ThrowException(ex)
        End Try
        Return output.ToString
    End Function

    ''' <summary>
    ''' Returns an icon file name that callers append to the theme path. True selects the "new"
    ''' variant and False selects the plain one.
    ''' </summary>
    Private Function GetTopicIcon(ByVal newTopic As Boolean) As String
        If newTopic Then
            Return "new_message.png"
        End If
        Return "message.png"
    End Function

    ''' <summary>Add a topic's Id to the session to track whether the user has viewed that topic</summary>
    ''' <param name="TopicID">Topic ID of the Topic Viewed</param>
    ''' <returns>None</returns>
    ''' <remarks>This is stored as an array of Topic ID's in Session("ek_topicsViewed")</remarks>
    Public Sub TopicViewed(ByVal TopicID As Long)

        ' Checking first keeps each topic id stored at most once in the session array.
        If (HasViewedTopic(TopicID)) Then
            Return
        End If

        ' Without a usable HTTP context nothing is recorded. The first viewed topic creates a
        ' one-element array, and later topics copy the array into one that is one slot longer.
        If Not EkFunctions.IsContextValid Then
            Return
        ElseIf HttpContext.Current.Session("ek_topicsViewed") Is Nothing Then
            HttpContext.Current.Session.Add("ek_topicsViewed", New Long() {TopicID})
        Else
            Dim CurrentArray As Long() = CType(HttpContext.Current.Session("ek_topicsViewed"), Long())
            Dim newArray As Long()
            ' ReDim takes the upper bound, not the length, so the new array has
            ' CurrentArray.Length + 1 slots. With 3 stored ids the upper bound is 3, giving 4
            ' slots: indices 0 to 2 hold the copies and the new id goes at index 3.
            ReDim newArray(CurrentArray.Length)
            Dim i As Integer = 0
            For Each item As Long In CurrentArray
                newArray(i) = item
                i += 1
            Next
            newArray(CurrentArray.Length) = TopicID
            ' The context is checked again before the grown array is written back to the session.
            If EkFunctions.IsContextValid Then
                HttpContext.Current.Session("ek_topicsViewed") = newArray
            End If
        End If
    End Sub
    ''' <summary>
    ''' Linear scan of the session array. The result is False when there is no valid context or
    ''' nothing has been recorded yet.
    ''' </summary>
    Public Function HasViewedTopic(ByVal TopicID As Long) As Boolean
        If EkFunctions.IsContextValid AndAlso HttpContext.Current.Session("ek_topicsViewed") IsNot Nothing Then
            Dim CurrentArray As Long() = CType(HttpContext.Current.Session("ek_topicsViewed"), Long())
            For Each item As Long In CurrentArray
                If (item = TopicID) Then
                    Return True
                End If
            Next
            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the "new_" prefix only for a topic not yet viewed in this session and only when
    ''' override is True. For example, a viewed topic gives "" whatever override is, and an unviewed
    ''' topic with override False also gives "".
    ''' </summary>
    Public Function ConditionalNewForTopic(ByVal TopicID As Long, ByVal override As Boolean) As String

        If Me.HasViewedTopic(TopicID) Then
            Return ""
        End If
        If (Not override) Then
            Return ""
        End If
        Return "new_"
    End Function
    ''' <summary>
    ''' Each entry of NotificationInfo is an ArrayList read by position. Index 0 is a row count, 1
    ''' and 2 are the board id and name, 3 and 4 the forum id and name, 5 and 6 the thread id and
    ''' name, and 7, 8 and 9 are the board, forum and thread watch types. HasItems is only ever set
    ''' to True here, never reset.
    ''' </summary>
    Private Function BuildNotificationPanel(ByVal NotificationInfo As ArrayList, ByVal themepath As String, ByRef HasItems As Boolean) As String
        Dim output As New StringBuilder
        Dim cntr As Integer = 0
        Dim currentBoardId As Long = 0
        Dim currentBoardName As String = ""
        Dim currentForumId As Long = 0
        Dim currentForumName As String = ""
        Dim currentThreadId As Long = 0
        Dim currentThreadName As String = ""
        Dim rowCnt As Integer = 0
        Dim ar As New ArrayList
        Dim watchType As String = ""
        Dim noFilters As Boolean = True

        output.Append("<table width=""100%"">").Append(Environment.NewLine)
        ' First pass: the list counts as set up only if some row has a non-empty watch type at any
        ' of the three levels. A Nothing or empty list leaves noFilters True.
        If Not NotificationInfo Is Nothing AndAlso NotificationInfo.Count > 0 Then
            For index As Integer = 0 To NotificationInfo.Count - 1
                ar = CType(NotificationInfo(index), ArrayList)
                If ar(7).ToString.Length > 0 OrElse ar(8).ToString.Length > 0 OrElse ar(9).ToString.Length > 0 Then
                    noFilters = False
                    Exit For
                End If
            Next
        End If

        ' With no watches at all, a single "not set up" row is written and the table is closed
        ' early. The second loop is therefore only reached with a non-empty list.
        If noFilters Then
            output.Append("<tr>").Append(Environment.NewLine)
            output.Append("<td class=""post ekPostNotifyPanel"">" & Me.EkMsgRef.GetMessageForLanguage("lbl notify not setup", Me.RequestInformationRef.ContentLanguage) & "</td>")
            output.Append("</tr>").Append(Environment.NewLine)
            output.Append("</table>").Append(Environment.NewLine)
            Return output.ToString
        End If

        ' Second pass: rows with no watch type at any level are skipped. Grouping relies on rows
        ' for the same board and forum arriving next to each other.
        For index As Integer = 0 To NotificationInfo.Count - 1
            ar = CType(NotificationInfo(index), ArrayList)
            If ar(7).ToString.Length > 0 OrElse ar(8).ToString.Length > 0 OrElse ar(9).ToString.Length > 0 Then
                rowCnt = CType(ar(0), Integer)
                ' A board header row is written only when the board id differs from the previous
                ' row's. For example, rows for board 5 with forums 9, 9 and 10 give one board
                ' header, a header for forum 9 with two thread rows under it, and a header for
                ' forum 10 with one thread row.
                If ar(1) <> currentBoardId Then
                    If currentBoardId > 0 Then
                        output.Append("<br/>")
                    End If
                    currentBoardId = ar(1)
                    currentBoardName = ar(2)
                    watchType = ar(7)
                    ' Watch type "1" is shown with the replies label and "0" with the all label,
                    ' and both mark HasItems. Any other non-empty value is shown as it is and
                    ' still gets a checkbox, but it does not set HasItems.
                    If watchType = "1" Then
                        watchType = Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype replies", Me.RequestInformationRef.ContentLanguage)
                        HasItems = True
                    ElseIf watchType = "0" Then
                        watchType = Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype all", Me.RequestInformationRef.ContentLanguage)
                        HasItems = True
                    End If

                    output.Append("<tr>").Append(Environment.NewLine)
                    output.Append("<td class=""header2 ekHeader2Notify""><img title=""" & Me.EkMsgRef.GetMessageForLanguage("lbl board", Me.RequestInformationRef.ContentLanguage) & """ src=""" & themepath & GetTopicIcon(False) & """></td>").Append(Environment.NewLine)
                    output.Append("<td class=""header2 ekHeader2NotifyAlignBoardName"" colspan=""3"">" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(currentBoardName) & "</td>").Append(Environment.NewLine)
                    output.Append("<td class=""header2 ekHeader2NotifyWatchType"">" & watchType & "</td>").Append(Environment.NewLine)
                    ' The checkbox is named b_ plus the board id, the same form the delete branch
                    ' parses. It is omitted when the board itself has no watch type.
                    output.Append("<td class=""header2 ekHeader2NotifyWatchTypeCheck"">" & IIf(watchType.Length > 0, "<input type=""checkbox"" name=""b_" & currentBoardId & """/>", "") & "</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                End If
                ' Forum headers follow the same change-of-id rule as boards and use the forum
                ' watch type in column 8, with checkboxes named f_ plus the forum id.
                If ar(3) <> currentForumId Then
                    currentForumId = ar(3)
                    currentForumName = ar(4)
                    watchType = ar(8)

                    If watchType = "1" Then
                        watchType = Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype replies", Me.RequestInformationRef.ContentLanguage)
                        HasItems = True
                    ElseIf watchType = "0" Then
                        watchType = Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype all", Me.RequestInformationRef.ContentLanguage)
                        HasItems = True
                    End If
                    output.Append("<tr class=""post"">").Append(Environment.NewLine)
                    output.Append("<td>&nbsp;</td>").Append(Environment.NewLine)
                    output.Append("<td width=""1%""><img title=""" & Me.EkMsgRef.GetMessageForLanguage("lbl forum", Me.RequestInformationRef.ContentLanguage) & """ src=""" & themepath & GetTopicIcon(False) & """/></td>").Append(Environment.NewLine)
                    output.Append("<td colspan=""2"">" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(currentForumName) & "</td>").Append(Environment.NewLine)
                    output.Append("<td align=""center"" width=""24%"">" & watchType & "</td>").Append(Environment.NewLine)
                    output.Append("<td align=""center"" width=""24%"">" & IIf(watchType.Length > 0, "<input type=""checkbox"" name=""f_" & currentForumId & """/>", "") & "</td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                End If
                ' Thread data is read for every row, but the row is written only when the thread
                ' has its own watch type. Rows that exist only to carry a board or forum watch add
                ' no thread line.
                currentThreadId = ar(5)
                currentThreadName = ar(6)
                watchType = ar(9)
                If watchType = "1" Then
                    watchType = Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype replies", Me.RequestInformationRef.ContentLanguage)
                    HasItems = True
                ElseIf watchType = "0" Then
                    watchType = Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype all", Me.RequestInformationRef.ContentLanguage)
                    HasItems = True
                End If
                If watchType.Length > 0 Then
                    output.Append("<tr class=""post"">").Append(Environment.NewLine)
                    output.Append("<td>&nbsp;</td>").Append(Environment.NewLine)
                    output.Append("<td>&nbsp;</td>").Append(Environment.NewLine)
                    output.Append("<td width=""1%""><img title=""" & Me.EkMsgRef.GetMessageForLanguage("topic text", Me.RequestInformationRef.ContentLanguage) & """ src=""" & themepath & GetTopicIcon(False) & """/></td>").Append(Environment.NewLine)
                    output.Append("<td>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(currentThreadName) & "</td>").Append(Environment.NewLine)
                    output.Append("<td align=""center"" width=""24%"">" & watchType & "</td>").Append(Environment.NewLine)
                    ' Thread checkboxes are always present on the rows that are written, named t_
                    ' plus the thread id for the delete parser.
                    output.Append("<td align=""center"" width=""24%""><input type=""checkbox"" name=""t_" & currentThreadId & """/></td>").Append(Environment.NewLine)
                    output.Append("</tr>").Append(Environment.NewLine)
                End If
                cntr += rowCnt
            End If
        Next
        output.Append("</table>").Append(Environment.NewLine)
        Return output.ToString
    End Function


#End Region

End Class
