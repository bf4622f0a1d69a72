' Wraps discussion-board operations of the content layer for the partial ContentAPI class. It adds
' boards, forums, topics and replies, fetches boards, active or recent topics and active users,
' deletes boards and forums, and renders HTML fragments. Most methods make one call on
' EkContentRef and pass any exception to EkException.ThrowException. The two topic-list methods
' turn topic arrays into `<ul>` link lists whose query-string names come from CustomParams.
' GetSubscriptionString reads the current user under an elevated caller id, loads the board, forum
' or topic and the user's watch on it, and emits a subscribe form or an explanatory message.
Imports System.Collections.Generic
Imports Jallavik.Cms.Framework.Content
Imports System.Text
Imports System.Collections.Specialized
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Workarea
Imports System.Drawing.Imaging


Partial Public Class ContentAPI
    Inherits CommonApi
    ''' <summary>
    ''' Builds an unordered list of links to recent topics. Each href has the form
    ''' urlpath?{group}=posts&amp;{thread}={id}. For example, urlpath "forum.aspx",
    ''' DynamicGroupParam "g", DynamicThreadParam "t" and topic 42 give
    ''' "forum.aspx?g=posts&amp;t=42". CustomParams is read without a null check once a non-null
    ''' topic is found, so callers must pass one holding both items whenever the board has topics.
    ''' </summary>
    Public Function GetRecentTopicsString(ByVal boardID As Long, ByVal MaxNumber As Integer, ByVal urlpath As String, Optional ByVal CustomParams As CustomAttributeList = Nothing) As String
        Dim sbBuilder As New StringBuilder
        Dim arrtopics() As DiscussionTopic = Array.CreateInstance(GetType(DiscussionTopic), 0)
        Try
            ' The topic array comes from GetRecentTopics for this board, capped at MaxNumber.
            arrtopics = Me.GetRecentTopics(boardID, MaxNumber)
            sbBuilder.Append("<ul>")

            For n As Integer = 0 To arrtopics.Length - 1
                ' Null entries are skipped, so the list can hold fewer items than the array has
                ' slots.
                If Not (arrtopics(n) Is Nothing) Then
                    ' Topics with replies show the date of their last post; topics with no replies
                    ' show their creation date. The two branches differ only in that date.
                    If (arrtopics(n).Replies > 0) Then
                        ' Only urlpath and the title are HTML-encoded. The parameter names from
                        ' CustomParams are inserted as given, and the id is numeric.
                        sbBuilder.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append("?").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("=posts&").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("=" & arrtopics(n).Id.ToString() & """>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(arrtopics(n).Title) & " (" & Me.GetShortDatePattern(arrtopics(n).LastPostedDate) & ")</a></li>")
                    Else
                        sbBuilder.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append("?").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("=posts&").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("=" & arrtopics(n).Id.ToString() & """>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(arrtopics(n).Title) & " (" & Me.GetShortDatePattern(arrtopics(n).DateCreated) & ")</a></li>")
                    End If
                End If
            Next
            ' The closing tag is written even when there are no topics, which gives "<ul></ul>".
            sbBuilder.Append("</ul>")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sbBuilder.ToString
    End Function
    ''' <summary>
    ''' Returns the id that the content layer reports for the new topic in the given forum and
    ''' language.
    ''' </summary>
    Public Function AddDiscussionTopic(ByVal ForumID As Long, ByVal Title As String, ByVal Message As String, ByVal LanguageId As Integer) As Long
        Try
            Return (EkContentRef.AddDiscussionTopic(ForumID, Title, Message, LanguageId))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Same as the overload above, but passes -1 as the language id.
    ''' </summary>
    Public Function AddDiscussionTopic(ByVal ForumID As Long, ByVal Title As String, ByVal Message As String) As Long
        Try
            Return (EkContentRef.AddDiscussionTopic(ForumID, Title, Message, -1))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Passes every argument through unchanged, including the explicit post date, the approval and
    ''' anonymous flags, the IP address and the attachments, and returns the content layer's reply
    ''' id.
    ''' </summary>
    Public Function AddDiscussionReply(ByVal TopicID As Long, ByVal Message As String, ByVal ForUserID As Long, ByVal ReplyToPost As Long, ByVal PostDate As DateTime, ByVal Approved As Boolean, ByVal Anonymous As Boolean, ByVal IPAddress As String, ByVal FileAttachments() As FileAttachment) As Long
        Try
            Return (EkContentRef.AddDiscussionReply(TopicID, Message, ForUserID, ReplyToPost, PostDate, Approved, Anonymous, IPAddress, FileAttachments))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Creates a board under ParentID with the given stylesheet and category names, and returns the
    ''' id that the content layer reports.
    ''' </summary>
    Public Function AddBoard(ByVal ParentID As Long, ByVal Name As String, ByVal Title As String, ByVal RequiresAuthentication As Boolean, ByVal StyleSheet As String, ByVal Categories As String()) As Long
        Try
            Return (EkContentRef.AddBoard(ParentID, Name, Title, RequiresAuthentication, StyleSheet, Categories))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Creates a forum on BoardID. Moderation, locking, sort position and category are handed
    ''' straight to the content layer.
    ''' </summary>
    Public Function AddForum(ByVal BoardID As Long, ByVal Name As String, ByVal Description As String, ByVal ModeratePosts As Boolean, ByVal LockForum As Boolean, ByVal SortOrder As Integer, ByVal CategoryID As Long) As Long
        Try
            Return (EkContentRef.AddForum(BoardID, Name, Description, ModeratePosts, LockForum, SortOrder, CategoryID))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function
    ''' <summary>
    ''' The one-element array declared here is replaced by the content layer's result when the call
    ''' succeeds.
    ''' </summary>
    Public Function GetActiveTopics(ByVal boardID As Long, ByVal MaxNumber As Integer) As DiscussionTopic()
        Dim arrTopics(0) As DiscussionTopic
        Try
            arrTopics = EkContentRef.GetActiveTopics(boardID, MaxNumber)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (arrTopics)
    End Function
    ''' <summary>
    ''' Returns users active on the board within the given timespan, at most MaxNumber of them, as
    ''' reported by the content layer.
    ''' </summary>
    Public Function GetActiveUsers(ByVal boardID As Long, ByVal MaxNumber As Integer, ByVal timespan As TimeSpan) As UserData()
        Dim arrUsers(0) As UserData
        Try
            arrUsers = EkContentRef.GetActiveUsers(boardID, MaxNumber, timespan)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (arrUsers)
    End Function
    ''' <summary>
    ''' Overload that limits active topics to those within the given timespan.
    ''' </summary>
    Public Function GetActiveTopics(ByVal boardID As Long, ByVal MaxNumber As Integer, ByVal timespan As TimeSpan) As DiscussionTopic()
        Dim arrTopics(0) As DiscussionTopic
        Try
            arrTopics = EkContentRef.GetActiveTopics(boardID, MaxNumber, timespan)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (arrTopics)
    End Function
    ''' <summary>
    ''' Scopes the active-topic query to a single forum instead of a whole board.
    ''' </summary>
    Public Function GetActiveTopicsForForum(ByVal forumId As Long, ByVal MaxNumber As Integer) As DiscussionTopic()
        Dim arrTopics(0) As DiscussionTopic
        Try
            arrTopics = EkContentRef.GetActiveTopicsForForum(forumId, MaxNumber)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (arrTopics)
    End Function
    ''' <summary>
    ''' Produces the same markup as GetRecentTopicsString, but from GetActiveTopics, with the same
    ''' CustomParams requirement. Keep the two in step when the link format changes.
    ''' </summary>
    Public Function GetActiveTopicsString(ByVal boardID As Long, ByVal MaxNumber As Integer, ByVal urlpath As String, Optional ByVal CustomParams As CustomAttributeList = Nothing) As String
        Dim sbBuilder As New StringBuilder
        Dim arrtopics() As DiscussionTopic = Array.CreateInstance(GetType(DiscussionTopic), 0)
        Try
            arrtopics = Me.GetActiveTopics(boardID, MaxNumber)
            sbBuilder.Append("<ul>")

            For n As Integer = 0 To arrtopics.Length - 1
                If Not (arrtopics(n) Is Nothing) Then
                    If (arrtopics(n).Replies > 0) Then
                        sbBuilder.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append("?").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("=posts&").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("=" & arrtopics(n).Id.ToString() & """>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(arrtopics(n).Title) & " (" & Me.GetShortDatePattern(arrtopics(n).LastPostedDate) & ")</a></li>")
                    Else
                        sbBuilder.Append("<li><a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(urlpath)).Append("?").Append(CustomParams.GetItemByName("DynamicGroupParam").Value).Append("=posts&").Append(CustomParams.GetItemByName("DynamicThreadParam").Value).Append("=" & arrtopics(n).Id.ToString() & """>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(arrtopics(n).Title) & " (" & Me.GetShortDatePattern(arrtopics(n).DateCreated) & ")</a></li>")
                    End If
                End If
            Next
            sbBuilder.Append("</ul>")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sbBuilder.ToString
    End Function
    ''' <summary>
    ''' Looks a board up by its path rather than by numeric id.
    ''' </summary>
    Public Function GetDiscussionBoard(ByVal boardpath As String) As DiscussionBoard
        Dim discussionboard As DiscussionBoard = Nothing
        Try
            discussionboard = EkContentRef.GetBoard(boardpath)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (discussionboard)
    End Function
    ''' <summary>
    ''' Removes the board through the content layer; the empty Finally block has no effect.
    ''' </summary>
    Public Sub DeleteBoard(ByVal BoardID As Long)
        Try
            EkContentRef.DeleteBoard(BoardID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Removes the forum through the content layer; the empty Finally block has no effect.
    ''' </summary>
    Public Sub DeleteForum(ByVal forumID As Long)
        Try
            EkContentRef.DeleteForum(forumID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Looks a board up by its numeric id.
    ''' </summary>
    Public Function GetDiscussionBoardbyID(ByVal boardID As Long) As DiscussionBoard
        Dim discussionboard As DiscussionBoard = Nothing
        Try
            discussionboard = EkContentRef.GetBoardbyID(boardID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (discussionboard)
    End Function

    ''' <summary>
    ''' Overload that always writes the stylesheet link tag (addLinkTag = True).
    ''' </summary>
    Public Function GetSubscriptionString(ByVal boardID As Long, ByVal URLpath As String, ByVal objectID As Long, ByVal objecttype As EkEnumeration.CMSObjectTypes, ByVal urlparams As NameValueCollection, Optional ByVal CustomParams As CustomAttributeList = Nothing) As String
        Return GetSubscriptionString(boardID, URLpath, objectID, objecttype, urlparams, True, CustomParams)
    End Function

    ''' <summary>
    ''' Renders the subscription form for the current user on a board, forum or topic. It returns an
    ''' empty string when the object is not found or the user is not logged in. When messaging is on
    ''' and the user has a usable email, the result is a form with a notification-type select, and
    ''' an unsubscribe checkbox if a watch exists. Otherwise it is a message row explaining why
    ''' subscribing is unavailable.
    ''' </summary>
    Public Function GetSubscriptionString(ByVal boardID As Long, ByVal URLpath As String, ByVal objectID As Long, ByVal objecttype As EkEnumeration.CMSObjectTypes, ByVal urlparams As NameValueCollection, ByVal addLinkTag As Boolean, Optional ByVal CustomParams As CustomAttributeList = Nothing) As String
        Dim board As DiscussionBoard = Nothing
        Dim watch As ObjectWatch = Nothing
        Dim forumRef As Jallavik.Cms.Content.EkContent
        Dim strhtml As New StringBuilder
        Dim result As Boolean = False
        Dim forumnotifyFormAction As String = ""
        Dim emailEnabled As Boolean = False
        Dim languageID As Integer
        Try
            forumRef = EkContentRef

            ' The user record is read only to check email and messaging flags further down.
            Dim userApiApi As New UserAPI
            Dim userObj As UserData = Nothing
            'get email address
            Dim tempCallerId As Long = userApiApi.RequestInformationRef.CallerId
            ' The caller id is switched to InternalAdmin for the lookup and restored on both the
            ' success and failure paths, so later calls on this API run as the original caller. If
            ' the lookup fails, userObj stays Nothing, and the form later shows the email-required
            ' message when messaging is enabled.
            Try
                userApiApi.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                userObj = userApiApi.GetUserById(Me.UserId, False, False)
                userApiApi.RequestInformationRef.CallerId = tempCallerId
            Catch ex As Exception
                userApiApi.RequestInformationRef.CallerId = tempCallerId
            End Try

            ' languageID stays 0 unless CustomParams supplies a LanguageID item. It is used only
            ' for the topic lookup.
            If (CustomParams IsNot Nothing AndAlso CustomParams.GetItemByName("LanguageID").DoesAtrributeExist) Then
                languageID = CustomParams.GetItemByName("LanguageID").Value
            End If

            ' For forums and topics, "board" holds the object returned by GetForumbyID or
            ' GetTopicbyIDForEdit. Later code expects the target forum at Forums(0) and the target
            ' topic at Forums(0).Topics(0). Any other object type leaves watch as Nothing.
            Select Case objecttype
                Case EkEnumeration.CMSObjectTypes.DiscussionBoard
                    board = forumRef.GetBoardbyID(boardID)
                    ' The board case watches boardID, while the forum and topic cases watch
                    ' objectID; objectID is ignored for boards.
                    watch = forumRef.GetWatch(boardID, objecttype, Me.UserId, -1)
                Case EkEnumeration.CMSObjectTypes.Forum
                    board = forumRef.GetForumbyID(objectID)
                    watch = forumRef.GetWatch(objectID, objecttype, Me.UserId, -1)
                Case EkEnumeration.CMSObjectTypes.Topic
                    board = forumRef.GetTopicbyIDForEdit(objectID, languageID)
                    watch = forumRef.GetWatch(objectID, objecttype, Me.UserId, -1)
            End Select

            ' True when the user already has a watch on the object. It drives the preselected
            ' option, the unsubscribe checkbox and the submit button label.
            result = watch.DoesExist
            Dim EkSiteVariables As Hashtable = EkSiteRef.GetSiteVariables()
            Dim l_sitepath As String = SitePath
            Dim ApplicationPath As String = AppPath
            ' Both conditions use And, so both are evaluated. With no object found or a UserId of
            ' 0 or less, nothing is written and the result is empty.
            If Not board Is Nothing And Me.UserId > 0 Then
                ' The EnableMessaging site variable is converted to a number; only a value equal
                ' to 1 turns email subscriptions on.
                If CDbl(CStr(EkSiteVariables("EnableMessaging"))) = 1 Then
                    emailEnabled = True
                End If
                Dim categories As DiscussionCategory() = board.Categories
                Dim forums As DiscussionForum() = board.Forums

                ' The stylesheet href is SitePath followed by the board's StyleSheet, e.g.
                ' "/site/" + "forum.css" gives "/site/forum.css".
                If (addLinkTag) Then
                    strhtml.Append("<link href=""" & l_sitepath & board.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />")
                End If
                strhtml.Append("<p class='navlinks'>").Append(Environment.NewLine)
                If Not (CustomParams Is Nothing) Then
                    ' The breadcrumb back to the board is written only when CustomParams is given.
                    ' geturlstring receives the same nine-name list and empty value list used for
                    ' the board form action below, so both point to the same address.
                    strhtml.Append("   <a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(URLpath)).Append(geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "u", "m", CustomParams.GetItemByName("DynamicThreadParam").Value, "tellara"}, New String() {}, urlparams)).Append("""" & ">" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(board.Name) & "</a>").Append(Environment.NewLine)
                End If

                ' &#187; is the » separator. The second crumb is a label that cancels navigation
                ' by returning false.
                strhtml.Append("&#187;").Append(Environment.NewLine)
                strhtml.Append("<a href='#' onclick='return false;'>" & Me.EkMsgRef.GetMessageForLanguage("lbl sub unsub", Me.RequestInformationRef.ContentLanguage) & "</a>").Append(Environment.NewLine)
                strhtml.Append("</p>").Append(Environment.NewLine)

                strhtml.Append("<table class=""content ekContent"" cellspacing=""0"" cellpadding=""0"">").Append(Environment.NewLine)
                strhtml.Append("<tr>").Append(Environment.NewLine)
                strhtml.Append("   <td class=""header1 ekHeader1"" colspan=""2"">" & Me.EkMsgRef.GetMessageForLanguage("lbl sub unsub", Me.RequestInformationRef.ContentLanguage) & "</td>").Append(Environment.NewLine)
                strhtml.Append("</tr>").Append(Environment.NewLine)
                'double checks if memebership is required for profiles
                If (emailEnabled AndAlso userObj IsNot Nothing AndAlso userObj.Email.Length > 0 AndAlso (userObj.IsMemberShip Or (Not (userObj.IsMemberShip) And Not (userObj.IsDisableMessage)))) Then
                    ' This branch runs only when messaging is on, the user record was read and has
                    ' a non-empty email, and the user is either a membership user or a
                    ' non-membership user who has not disabled messages.
                    strhtml.Append("<tr>").Append(Environment.NewLine)

                    ' The form action starts from the encoded URLpath; each object type then
                    ' appends its own query string.
                    forumnotifyFormAction = Jallavik.Cms.Common.EkFunctions.HtmlEncode(URLpath)
                    Select Case objecttype
                        Case EkEnumeration.CMSObjectTypes.DiscussionBoard
                            strhtml.Append("   <td class=""postformheader ekPostFormHeader"">Board:</td>").Append(Environment.NewLine)
                            strhtml.Append("   <td class=""post ekPostSubscribe"">").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(board.Name)).Append("</td>").Append(Environment.NewLine)
                            forumnotifyFormAction &= geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "u", "m", CustomParams.GetItemByName("DynamicThreadParam").Value, "tellara"}, New String() {}, urlparams)
                        Case EkEnumeration.CMSObjectTypes.Forum
                            strhtml.Append("   <td class=""postformheader ekPostFormHeader"">Forum:</td>").Append(Environment.NewLine)
                            strhtml.Append("   <td class=""post ekPostSubscribe"">").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(board.Name)).Append(" &#187; ").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(board.Forums(0).Name)).Append("</td>").Append(Environment.NewLine)
                            ' For a forum, the value list is "topics" and the forum id, so the
                            ' form posts back to that forum's topic view. Example: forum 7 gives
                            ' the values {"topics", "7"}.
                            forumnotifyFormAction &= geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "u", "m", CustomParams.GetItemByName("DynamicThreadParam").Value, "tellara"}, New String() {"topics", board.Forums(0).Id.ToString()}, urlparams)
                        Case EkEnumeration.CMSObjectTypes.Topic
                            strhtml.Append("   <td class=""postformheader ekPostFormHeader"">Topic:</td>").Append(Environment.NewLine)
                            strhtml.Append("   <td class=""post ekPostSubscribe"">").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(board.Name)).Append(" &#187; ").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(board.Forums(0).Name)).Append(" &#187; ").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(board.Forums(0).Topics(0).Title)).Append("</td>").Append(Environment.NewLine)
                            ' For a topic, the thread and forum parameter names trade places in
                            ' the list, and the values are "posts" and the topic id, pointing back
                            ' at the topic's posts.
                            forumnotifyFormAction &= geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicThreadParam").Value, "objectid", "objecttype", "page", "u", "m", CustomParams.GetItemByName("DynamicForumParam").Value, "tellara"}, New String() {"posts", board.Forums(0).Topics(0).Id.ToString()}, urlparams)
                    End Select
                    strhtml.Append("</tr>").Append(Environment.NewLine)
                    strhtml.Append("<tr>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""postformheader ekPostFormHeader"">" & Me.EkMsgRef.GetMessageForLanguage("lbl notification type", Me.RequestInformationRef.ContentLanguage) & ":</td>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""post ekPostSubscribe"">")
                    strhtml.Append("<select id=""eknotificationtypes"" name=""eknotificationtypes"" class=""pbutton"">")
                    ' With an existing watch, the option matching its WatchType is marked
                    ' selected. Otherwise neither option is marked, and the browser shows the
                    ' first one.
                    If (result) Then

                        strhtml.Append("<option " & IIf(watch.WatchType = EkEnumeration.ActivityActionType.Add, "selected ", "") & "value=""").Append(EkEnumeration.ActivityActionType.Add).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype all", Me.RequestInformationRef.ContentLanguage)).Append("</option>")
                        strhtml.Append("<option " & IIf(watch.WatchType = EkEnumeration.ActivityActionType.RepliesAdded, "selected ", "") & "value=""").Append(EkEnumeration.ActivityActionType.RepliesAdded).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype replies", Me.RequestInformationRef.ContentLanguage)).Append("</option>")
                    Else
                        strhtml.Append("<option value=""").Append(EkEnumeration.ActivityActionType.Add).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype all", Me.RequestInformationRef.ContentLanguage)).Append("</option>")
                        strhtml.Append("<option value=""").Append(EkEnumeration.ActivityActionType.RepliesAdded).Append(""">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl notificationtype replies", Me.RequestInformationRef.ContentLanguage)).Append("</option>")
                    End If
                    strhtml.Append("</select>").Append(Environment.NewLine)
                    strhtml.Append("   </td>").Append(Environment.NewLine)
                    strhtml.Append("</tr>").Append(Environment.NewLine)

                    ' The unsubscribe checkbox appears only for an existing watch. Ticking it
                    ' disables the notification select through its onclick.
                    If (result) Then
                        strhtml.Append("<tr>").Append(Environment.NewLine)
                        strhtml.Append("   <td class=""postformheader ekPostFormHeader"">" & Me.EkMsgRef.GetMessageForLanguage("res_mem_unsub", Me.RequestInformationRef.ContentLanguage) & ":</td>").Append(Environment.NewLine)
                        strhtml.Append("   <td class=""post ekPostSubscribe""><input type=""checkbox"" id=""ekunsub"" name=""ekunsub"" onclick=""javascript: (document.getElementById('eknotificationtypes')).disabled = this.checked; return true;"" /></td>").Append(Environment.NewLine)
                        strhtml.Append("</tr>").Append(Environment.NewLine)
                    End If

                    strhtml.Append("<tr>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""header1 ekHeader1"" colspan=""2"">").Append(Environment.NewLine)
                    ' The submit button's label depends on whether a watch exists: update for an
                    ' existing subscription, add for a new one.
                    strhtml.Append("       <input type=""submit"" name=""ekforumnotifications"" value="" " & IIf(result, Me.EkMsgRef.GetMessageForLanguage("update subscription title", Me.RequestInformationRef.ContentLanguage), Me.EkMsgRef.GetMessageForLanguage("add subscription page title", Me.RequestInformationRef.ContentLanguage)) & " "" class=""pbutton"" />").Append(Environment.NewLine)
                    ' Cancel does not submit; it steps back one entry in the browser history.
                    strhtml.Append("       &nbsp;&nbsp;<input type=""button"" name=""eknotifcancel"" value="" " & Me.EkMsgRef.GetMessageForLanguage("generic cancel", Me.RequestInformationRef.ContentLanguage) & " "" class=""pbutton"" onclick=""javascript:history.go(-1);"" />").Append(Environment.NewLine)
                    strhtml.Append("   </td>").Append(Environment.NewLine)
                    strhtml.Append("</tr>").Append(Environment.NewLine)

                ElseIf Not (emailEnabled) Then 'email not enabled
                    ' Messaging is off site-wide, so an error row replaces the form.
                    strhtml.Append("<tr>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""postformheader ekPostFormHeader"">").Append(Me.EkMsgRef.GetMessageForLanguage("err forum notify", Me.RequestInformationRef.ContentLanguage)).Append(":</td>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""post ekPostSubscribe"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl sys email req", Me.RequestInformationRef.ContentLanguage)).Append("<br/><br/></td>").Append(Environment.NewLine)
                    strhtml.Append("</tr>").Append(Environment.NewLine)

                    strhtml.Append("<tr>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""header1 ekHeader1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    strhtml.Append("</tr>").Append(Environment.NewLine)

                Else
                    'email required
                    strhtml.Append("<tr>").Append(Environment.NewLine)
                    ' Messaging is on, but the user record is missing, has no email, or belongs to
                    ' a non-membership user who disabled messages.
                    strhtml.Append("   <td class=""postformheader ekPostFormHeader"">").Append(Me.EkMsgRef.GetMessageForLanguage("err forum notify", Me.RequestInformationRef.ContentLanguage)).Append(":</td>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""post ekPostSubscribe"">").Append(Me.EkMsgRef.GetMessageForLanguage("lbl email required", Me.RequestInformationRef.ContentLanguage)).Append("<br/><br/></td>").Append(Environment.NewLine)
                    strhtml.Append("</tr>").Append(Environment.NewLine)

                    strhtml.Append("<tr>").Append(Environment.NewLine)
                    strhtml.Append("   <td class=""header1 ekHeader1"" colspan=""2"">&nbsp;</td>").Append(Environment.NewLine)
                    strhtml.Append("</tr>").Append(Environment.NewLine)
                End If

                ' The table is closed in all three branches.
                strhtml.Append("</table>").Append(Environment.NewLine)
            Else
                ' Appending an empty string adds nothing, so this path returns "".
                strhtml.Append("")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return strhtml.ToString
    End Function
    ''' <summary>
    ''' Returns True for "use default" in any letter case, or for a value that is empty or only
    ''' whitespace. The "use default" test does not trim, so " use default" returns False.
    ''' ProfileLink must not be Nothing, since it is dereferenced directly.
    ''' </summary>
    Private Function UseDefaultProfileLink(ByVal ProfileLink As String) As Boolean
        Return ProfileLink.ToLower = "use default" OrElse ProfileLink.Trim = ""
    End Function
End Class
