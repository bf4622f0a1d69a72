Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Private Functions"

    ''' <summary>
    ''' Emails each moderator of the topic that Reply belongs to. A stored notification template for
    ''' the moderator's language is used when one exists; otherwise a fallback HTML subject and body
    ''' are built from Reply's fields. noticetype picks the template and wording: "reportmessage"
    ''' selects the report template, and any other value selects the add-topic template. "update"
    ''' additionally changes the fallback subject. The optional board is passed into the template
    ''' replacement and is loaded from the topic when the caller omits it.
    ''' </summary>
    Private Sub NotifyModerators(ByVal Reply As EkTask, ByVal noticetype As String, Optional ByVal board As DiscussionBoard = Nothing)
        Dim contentDdata As DataIO.EkContentRW
        Dim modlist As New List(Of UserData)
        Dim mailobj As Common.EkMailService
        Dim MessageData As Jallavik.Cms.EmailMessagesData = Nothing
        Dim siteObj As New Site.EkSite(m_RequestInfo)
        Dim sitevarlist As Hashtable

        Try
            sitevarlist = siteObj.GetSiteVariables()
            ' Mail goes out only when the site enables messaging, a system sender address is
            ' configured and an SMTP server name is set; otherwise the method returns without any
            ' lookups.
            If CBool(sitevarlist("EnableMessaging")) And Len(sitevarlist("SystemEmail")) And (m_RequestInfo.SMTPServerName.Length > 0) Then
                contentDdata = New DataIO.EkContentRW(m_RequestInfo)
                ' Moderators are resolved from the topic's content ID. An empty list ends the
                ' method before a mail service is created.
                modlist = contentDdata.GetModeratorsForTopic(Reply.ContentID)
                If modlist.Count > 0 Then
                    mailobj = New Common.EkMailService(m_RequestInfo)
                    Dim strHttp As String = EkFunctions.TellaraGetHttpType(m_RequestInfo)


                    If IsReference(mailobj) Then

                        Dim i As Integer
                        If board Is Nothing Then
                            ' The board is fetched here only when the caller did not pass one, so
                            ' callers that already hold it avoid a second lookup.
                            board = contentDdata.GetTopic(Reply.ContentID, False, Nothing)
                        End If
                        If Reply.CreatedByUserID > 0 Then
                            Dim AddedByUser As UserData = contentDdata.GetCommunityUserByID(Reply.CreatedByUserID)
                        End If
                        Dim message As String = ""
                        ' The comparison is case-insensitive, so "ReportMessage" and
                        ' "reportmessage" both pick the report template. "update" and every other
                        ' value fall to the add-topic template and subject.
                        If noticetype.ToLower = "reportmessage" Then
                            message = GetMessage("msg report post subject")
                            MessageData = GetNotifyMessagesByType(EkEnumeration.EmailMessageTypes.ReportMessage)
                        Else

                            message = GetMessage("msg new topic post subject")
                            MessageData = GetNotifyMessagesByType(EkEnumeration.EmailMessageTypes.AddTopic)
                        End If
                        For i = 0 To (modlist.Count - 1)
                            ' Moderators whose address fails the format check are skipped
                            ' silently. The remaining moderators still receive mail.
                            If EkFunctions.IsEmailFormatValid(modlist(i).Email) Then
                                Dim langID As Integer
                                ' A moderator with no language (0) gets the site's default content
                                ' language. For example, LanguageId 0 becomes
                                ' DefaultContentLanguage, while 1033 stays 1033. This ID selects
                                ' the template translation below.
                                langID = CInt(IIf(modlist(i).LanguageId = 0, RequestInformation.DefaultContentLanguage, modlist(i).LanguageId))
                                'get current community language
                                mailobj.MailFrom = sitevarlist("SystemEmail")
                                ' One mail service object is reused for every moderator. Sender,
                                ' recipient, subject and body are overwritten on each pass before
                                ' SendMail.
                                mailobj.MailTo = modlist(i).Email
                                ' MessageData was chosen once before the loop by notice type; only
                                ' the language varies per moderator.
                                Dim emailData As Cms.EmailMessageData = MessageData.GetMessage(langID)

                                ' A positive template Id means a stored template exists for this
                                ' language. Its subject and text have their placeholders filled
                                ' from the board, the moderator and the reply.
                                If (emailData.Id > 0) Then
                                    mailobj.MailSubject = ReplaceBoardNotificationValues(board, emailData.Subject, modlist(i), Reply, False)
                                    mailobj.MailBodyText = ReplaceBoardNotificationValues(board, emailData.Text, modlist(i), Reply, False)

                                Else

                                    ' In the fallback path an "update" notice puts the title
                                    ' before the "updated" wording. Other notices put the chosen
                                    ' subject wording before the title.
                                    If noticetype.ToLower = "update" Then
                                        message = GetMessage("msg updated topic post subject")
                                        mailobj.MailSubject = Reply.ContentTitle & " " & message
                                    Else
                                        mailobj.MailSubject = message & " " & Reply.ContentTitle
                                    End If

                                    'all data in body has to be nowrap. otherwise the outlook wraps it at 80 chars.

                                    mailobj.MailBodyText = GetMessage("generic from label") & " " & Reply.CommentDisplayName & "<br/><br />"
                                    mailobj.MailBodyText &= "This thread is located at:<br />"
                                    mailobj.MailBodyText &= Reply.ContentTitle & "<br/>"


                                    ' When the reply carries a group, the link points into that
                                    ' group's page as
                                    ' ?<GroupParameter>=<GroupID>&g=posts&t=<ContentID>&m=<TaskID>.
                                    ' Otherwise only the g, t and m parameters are used. The same
                                    ' URL is written as both the href and the visible text.
                                    If (Reply.GroupID <> -1) AndAlso (Reply.GroupParameter <> "") Then
                                        mailobj.MailBodyText &= ("<a href=""" & strHttp & Reply.HostURL & Reply.URLpath & "?" & Reply.GroupParameter & "=" & Reply.GroupID & _
                                        "&g=posts&t=" & Reply.ContentID.ToString & "&m=" & Reply.TaskID.ToString & """>" & strHttp & Reply.HostURL & Reply.URLpath & "?" & Reply.GroupParameter & "=" & Reply.GroupID & "&g=posts&t=" & _
                                                Reply.ContentID.ToString & "&m=" & Reply.TaskID.ToString & "</a>")
                                    Else
                                        mailobj.MailBodyText &= ("<a href=""" & strHttp & Reply.HostURL & Reply.URLpath & "?g=posts&t=" & Reply.ContentID.ToString & "&m=" & Reply.TaskID.ToString & """>" & strHttp & Reply.HostURL & Reply.URLpath & "?g=posts&t=" & _
                                                Reply.ContentID.ToString & "&m=" & Reply.TaskID.ToString & "</a>")
                                    End If

                                    mailobj.MailBodyText &= ("<br/><br/>" & Reply.Description)
                                    ' Only the fallback subject and body are HTML-decoded here;
                                    ' template output is sent as returned by
                                    ' ReplaceBoardNotificationValues.
                                    mailobj.MailSubject = EkFunctions.HtmlDecode(mailobj.MailSubject)
                                    mailobj.MailBodyText = EkFunctions.HtmlDecode(mailobj.MailBodyText)

                                End If

                                ' Sent once per moderator with a valid address, whichever path
                                ' built the content.
                                mailobj.SendMail()
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, including one part-way through the moderator loop, is handed to
            ' EkException.ThrowException. Moderators earlier in the list may already have been
            ' mailed.
            EkException.ThrowException(ex)
        End Try
    End Sub

    ' SEARCH FUNCTIONS -----------------------------------------------------------------

#End Region

#Region "Public Forum Functions"
    ''' <summary>
    ''' Searches the replies for the provided <paramref name="SearchTerms"/>
    ''' </summary>
    ''' <returns>A list of tasks that potentially contain the provided <paramref name="SearchTerms"/></returns>
    ''' <remarks></remarks>
    Public Function SearchReplies(ByVal boardid As Long, ByVal ForumIDs() As Long, ByVal SearchTerms() As String, ByVal stType As Common.EkEnumeration.SearchTypes) As EkTasks
        ' Collects the matching replies as tasks. It stays empty when the search returns no rows.
        Dim mytasks As New EkTasks(m_RequestInfo)
        Dim i As Integer
        Dim myTask As EkTask
        Dim RepliesCol As New ArrayList(0)
        Dim Reply As ArrayList
        Try
            Dim contentData As DataIO.EkContentRW

            contentData = New DataIO.EkContentRW(m_RequestInfo)
            ' Each returned row is an ArrayList of column values read by position below. The
            ' column order of the data layer's query must match these indexes.
            RepliesCol = contentData.SearchReplies(boardid, ForumIDs, SearchTerms, stType)

            For i = 0 To (RepliesCol.Count - 1)
                Reply = RepliesCol(i)
                myTask = New EkTask()
                myTask.TaskID = CLng(Reply(0))
                ' The assigning user ID is read as a number and stored as its string form.
                myTask.AssignedByUserID = CStr(CLng(Reply(1)))
                myTask.Priority = DirectCast(CInt(Reply(2)), EkEnumeration.TaskPriority)
                myTask.Description = CType(Reply(3), String)
                myTask.DateCreated = CType(EkFunctions.ReadDbDate(Reply(4)), String)
                myTask.CreatedByUserID = CLng(Reply(5))
                ' State is stored as the string form of the numeric column, for example 3 becomes
                ' "3".
                myTask.State = CType(CInt(Reply(6)), String)
                myTask.ParentID = CLng(Reply(7))
                myTask.CommentURI = CType(Reply(8), String)
                myTask.CommentEmail = CType(Reply(9), String)
                myTask.CommentDisplayName = CType(Reply(10), String)
                ' Every result is typed as a topic reply regardless of the row; column 11 is not
                ' read.
                myTask.TaskTypeID = EkEnumeration.TaskType.TopicReply
                ' The topic's content ID comes from column 12, converted to text and then to Long.
                myTask.ContentID = CLng(CType(Reply(12), String))
                myTask.TaskID = CLng(Reply(0))
                mytasks.Add(myTask)
            Next i
        Catch ex As Exception
            ' Failures are passed to EkException.ThrowException; the collection built so far is
            ' returned if control comes back.
            EkException.ThrowException(ex)
        End Try
        Return mytasks
    End Function

    Public Function GetBoard(ByVal boardpath As String) As DiscussionBoard
        Dim myboard As New DiscussionBoard
        Dim folderid As Long
        Dim contentdata As DataIO.EkContentRW

        Try
            ' The board is located by turning the folder path into a folder ID first. A path that
            ' yields no positive ID returns an empty DiscussionBoard, not Nothing.
            folderid = GetFolderID(boardpath)
            contentdata = New DataIO.EkContentRW(m_RequestInfo)
            If folderid > 0 Then
                ' The second argument True is passed unchanged to the data layer's board lookup.
                myboard = contentdata.GetBoard(folderid, True)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myboard
    End Function

    ' Gets the most recent topics for the given board
    Public Function GetRecentTopics(ByVal boardid As Long, ByVal maxnumber As Integer) As DiscussionTopic()
        ' Dim with upper bound 0 creates a one-element array holding Nothing. For a non-positive
        ' boardid the caller therefore gets length 1, not an empty array.
        Dim DiscussionTopicsArray(0) As DiscussionTopic

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            If (boardid > 0) Then
                ' maxnumber is handed to the data layer unchanged as the result limit.
                DiscussionTopicsArray = contentData.GetRecentTopics(boardid, maxnumber)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return DiscussionTopicsArray
    End Function

    ' Gets the most active topics for the given board
    Public Function GetActiveTopics(ByVal boardid As Long, ByVal maxnumber As Integer) As DiscussionTopic()
        ' As in GetRecentTopics, a non-positive boardid returns a single-element array whose
        ' element is Nothing.
        Dim DiscussionTopicsArray(0) As DiscussionTopic

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            If (boardid > 0) Then
                DiscussionTopicsArray = contentData.GetActiveTopics(boardid, maxnumber)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return DiscussionTopicsArray
    End Function

    ' Gets the most active users for the given board
    Public Function GetActiveUsers(ByVal boardid As Long, ByVal maxnumber As Integer, ByVal timeSpan As TimeSpan) As UserData()
        ' A non-positive boardid returns a one-element array containing Nothing.
        Dim UsersArray(0) As UserData

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            If (boardid > 0) Then
                ' timeSpan is passed through to bound the activity window the data layer
                ' considers.
                UsersArray = contentData.GetActiveUsers(boardid, maxnumber, timeSpan)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return UsersArray
    End Function

    ' Gets the most active topics for the given board
    Public Function GetActiveTopics(ByVal boardid As Long, ByVal maxnumber As Integer, ByVal timeSpan As TimeSpan) As DiscussionTopic()
        ' This overload differs from the two-argument one only in passing timeSpan to the data
        ' layer.
        Dim DiscussionTopicsArray(0) As DiscussionTopic

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            If (boardid > 0) Then
                DiscussionTopicsArray = contentData.GetActiveTopics(boardid, maxnumber, timeSpan)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return DiscussionTopicsArray
    End Function

    ' Gets the most active topics for the given forum
    Public Function GetActiveTopicsForForum(ByVal forumId As Long, ByVal maxNumber As Integer) As DiscussionTopic()
        Dim DiscussionTopicsArray(0) As DiscussionTopic

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            ' The forum is loaded first, as page 1 with the default paging size, to confirm it
            ' exists. Topics are queried only when that returns a forum with a positive Id.
            Dim forum As DiscussionBoard = Me.GetForumbyID(forumId)
            If forum IsNot Nothing AndAlso forum.Id > 0 Then
                DiscussionTopicsArray = contentData.GetActiveTopicsForForum(forumId, maxNumber)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return DiscussionTopicsArray
    End Function

    ''' <summary>
    ''' boardid arrives as a string and is compared and passed as a number through Visual Basic's
    ''' implicit conversion, so a non-numeric value fails at the comparison.
    ''' </summary>
    Public Function GetBoardbyID(ByVal boardid As String) As DiscussionBoard
        Dim myboard As New DiscussionBoard

        Try
            Dim contentdata As New DataIO.EkContentRW(m_RequestInfo)
            If (boardid > 0) Then
                ' Only reached for a positive ID; otherwise the new, empty DiscussionBoard is
                ' returned.
                myboard = contentdata.GetBoard(boardid, True)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myboard
    End Function

    ''' <summary>
    ''' Shortest overload: loads page 1 and discards the page count that the next overload reports
    ''' through totalpages.
    ''' </summary>
    Public Function GetForumbyID(ByVal forumid As String) As DiscussionBoard
        Dim myForum As New DiscussionBoard
        Dim totalpages As Integer = 1
        Try

            ' CDbl fails on a non-numeric ID. That failure goes to EkException.ThrowException
            ' instead of returning the empty forum.
            If (CDbl(forumid) > 0) Then
                myForum = GetForumbyID(forumid, CInt(1), totalpages)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myForum
    End Function

    Public Function GetForumbyID(ByVal forumid As String, ByVal CurrentPage As Integer, ByRef totalpages As Integer) As DiscussionBoard
        Dim myForum As New DiscussionBoard
        Try

            If (CDbl(forumid) > 0) Then
                ' Fills in no moderation, no ordering (empty string) and the request's paging
                ' size, then delegates.
                myForum = GetForumbyID(forumid, False, CurrentPage, totalpages, "", m_RequestInfo.PagingSize)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myForum
    End Function

    Public Function GetForumbyID(ByVal forumid As String, ByVal bMod As Boolean, ByVal CurrentPage As Integer, ByRef totalpages As Integer, ByVal orderby As String, ByVal ipagesize As Integer) As DiscussionBoard
        ' Adds the request's current content language and delegates to the full overload, which is
        ' the only one that reaches the data layer.
        Return GetForumbyID(forumid, bMod, CurrentPage, totalpages, orderby, ipagesize, m_RequestInfo.ContentLanguage)
    End Function

    Public Function GetForumbyID(ByVal forumid As String, ByVal bMod As Boolean, ByVal CurrentPage As Integer, ByRef totalpages As Integer, ByVal orderby As String, ByVal ipagesize As Integer, ByVal LanguageId As Integer) As DiscussionBoard
        Dim myForum As New DiscussionBoard
        Try
            Dim contentData As DataIO.EkContentRW

            contentData = New DataIO.EkContentRW(m_RequestInfo)
            If (CDbl(forumid) > 0) Then
                ' The data layer sets totalpages through the ByRef argument, so callers read the
                ' page count after this call. The third argument False is passed unchanged.
                myForum = contentData.GetForum(CLng(forumid), bMod, False, CurrentPage, totalpages, orderby, ipagesize, LanguageId)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myForum
    End Function

    ''' <summary>
    ''' Reads the topic without moderation; like the other read overloads, it also counts a view.
    ''' </summary>
    Public Function GetTopicbyID(ByVal topicid As String) As DiscussionBoard
        Return GetTopicbyID(topicid, False)
    End Function

    Public Function GetTopicbyID(ByVal topicid As String, ByVal bModerate As Boolean) As DiscussionBoard
        ' Nothing converts to 0 for the Integer langID, so this overload passes language 0 to the
        ' data layer.
        Return GetTopicbyID(topicid, bModerate, Nothing)
    End Function

    Public Function GetTopicbyID(ByVal topicid As String, ByVal bModerate As Boolean, ByVal langID As Integer) As DiscussionBoard
        Dim myboard As New DiscussionBoard
        Try
            Dim contentData As DataIO.EkContentRW

            contentData = New DataIO.EkContentRW(m_RequestInfo)
            If (CDbl(topicid) > 0) Then
                ' The topic is loaded before the view counter is updated, so the returned board
                ' does not depend on this request's update.
                myboard = contentData.GetTopic(CLng(topicid), bModerate, langID)
                ' Each successful read through these overloads updates the topic's view count. The
                ' edit variants below skip this so editing does not count as a view.
                contentData.UpdateDiscussionTopicViews(CLng(topicid), True)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myboard
    End Function

    Public Function GetLanguageByTopicID(ByVal TopicID As Long) As Integer
        Dim LanguageId As Integer
        Try
            Dim contentData As DataIO.EkContentRW

            contentData = New DataIO.EkContentRW(m_RequestInfo)
            If (TopicID > 0) Then
                ' Returns 0 when TopicID is not positive, since LanguageId is never assigned on
                ' that path.
                LanguageId = contentData.GetLanguageByTopicID(TopicID)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return LanguageId
    End Function

    Public Function GetTopicbyIDForEdit(ByVal topicid As String) As DiscussionBoard
        ' Language 0 is passed, as in the shorter GetTopicbyID overloads.
        Return GetTopicbyIDForEdit(topicid, Nothing)
    End Function

    Public Function GetTopicbyIDForEdit(ByVal topicid As String, ByVal langID As Integer) As DiscussionBoard
        Dim myboard As New DiscussionBoard
        Try
            Dim contentData As DataIO.EkContentRW

            contentData = New DataIO.EkContentRW(m_RequestInfo)
            If (CDbl(topicid) > 0) Then
                ' Always loads with moderation True and, unlike GetTopicbyID, leaves the view
                ' count unchanged.
                myboard = contentData.GetTopic(CLng(topicid), True, langID)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myboard
    End Function

    Public Function UpdateForum(ByVal forum As DiscussionForum) As DiscussionForum

        Try
            ' OrElse short-circuits, so a non-positive Id is rejected without any permission
            ' lookups. Otherwise the caller needs either the EditFolders permission on the forum
            ' folder or the AdminFolderUsers role for it.
            If forum.Id < 1 OrElse (Not IsAllowed(forum.Id, 0, "folder", "EditFolders", 0) AndAlso Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, forum.Id, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                Return pUpdateForum(forum)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Reached only if EkException.ThrowException returns; the caller then receives
            ' Nothing.
            Return Nothing
        End Try

    End Function

    Public Function UpdateForum(ByVal forum As DiscussionForum, ByVal groupID As Long) As DiscussionForum
        Dim status As EkEnumeration.GroupMemberStatus

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            ' The caller's membership status in the group decides whether the group-administrator
            ' path below is considered.
            status = contentData.GetGroupMemberStatus(groupID, m_RequestInfo.UserId)
            ' The group's administrator may update only a forum of the group's own board.
            Dim boardId As Long = If(status = EkEnumeration.GroupMemberStatus.Administrator, contentData.GetParentIdByFolderId(forum.Id), 0)
            ' For a group administrator, boardId is the forum's parent folder. A match with the
            ' group's board lets the update skip folder permissions. For non-administrators
            ' boardId is 0, and they fall through to the same checks as the one-argument overload.
            If boardId > 0 AndAlso boardId = ObjectFactory.GetCommunityGroup(m_RequestInfo).GetCommunityGroupBoard(groupID) Then
                Return pUpdateForum(forum)
            ElseIf forum.Id < 1 OrElse (Not IsAllowed(forum.Id, 0, "folder", "EditFolders", 0) AndAlso Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, forum.Id, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                Return pUpdateForum(forum)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns False both for non-forum folders and when the lookup fails, because the exception is
    ''' swallowed here rather than passed on.
    ''' </summary>
    Public Function IsForumFolder(ByVal FolderID As Long) As Boolean
        Dim contentData As DataIO.EkContentRW
        Dim isForum As Boolean

        Try
            contentData = New DataIO.EkContentRW(m_RequestInfo)
            isForum = contentData.IsForumFolder(FolderID)
        Catch ex As Exception
            isForum = False
        End Try
        Return isForum
    End Function

    Public Function UpdateBoard(ByVal board As DiscussionBoard) As DiscussionBoard

        Try
            If board.Id < 1 OrElse (Not IsAllowed(board.Id, 0, "folder", "EditFolders", 0) AndAlso Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, board.Id, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                Return pUpdateBoard(board)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function

    Public Function UpdateBoard(ByVal board As DiscussionBoard, ByVal groupID As Long) As DiscussionBoard
        Dim status As EkEnumeration.GroupMemberStatus

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            status = contentData.GetGroupMemberStatus(groupID, m_RequestInfo.UserId)
            ' The group's administrator may update only the group's own board.
            If status = EkEnumeration.GroupMemberStatus.Administrator AndAlso board.Id > 0 AndAlso board.Id = ObjectFactory.GetCommunityGroup(m_RequestInfo).GetCommunityGroupBoard(groupID) Then
                Return pUpdateBoard(board)
            ElseIf board.Id < 1 OrElse (Not IsAllowed(board.Id, 0, "folder", "EditFolders", 0) AndAlso Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, board.Id, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                Return pUpdateBoard(board)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Performs no permission checks itself; the UpdateForum overloads run them before calling. It
    ''' returns whatever the data layer's UpdateForum returns, with False passed as its second
    ''' argument.
    ''' </summary>
    Public Function pUpdateForum(ByVal forum As DiscussionForum) As DiscussionForum
        Dim contentData As DataIO.EkContentRW

        Try
            contentData = New DataIO.EkContentRW(m_RequestInfo)
            Return contentData.UpdateForum(forum, False)

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Also checks no permissions; the UpdateBoard overloads run them first. The same board object
    ''' passed in is returned, not a reloaded copy.
    ''' </summary>
    Public Function pUpdateBoard(ByVal board As DiscussionBoard) As DiscussionBoard
        Dim contentData As DataIO.EkContentRW

        Try
            contentData = New DataIO.EkContentRW(m_RequestInfo)
            contentData.UpdateBoard(board)
            Return board
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function

    Public Function GetForumProperties(ByVal ForumID As Long) As DiscussionForum
        Dim contentData As DataIO.EkContentRW
        Dim forumObj As New DiscussionForum
        Try
            ' Any one of read, library read or traverse permission on the folder allows the
            ' properties to be loaded.
            If IsAllowed(ForumID, 0, "folder", "ReadOnly", 0) OrElse IsAllowed(ForumID, 0, "folder", "ReadOnlyLib", 0) OrElse IsAllowed(ForumID, 0, "folder", "TransverseFolder", 0) Then
                contentData = New DataIO.EkContentRW(m_RequestInfo)
                forumObj = contentData.GetForumProperties(ForumID)
            ElseIf Not IsAllowed(ForumID, 0, "folder", "TransverseFolder", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Return forumObj
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ' Gets all the categories for the given board
    Public Function GetCategoriesforBoard(ByVal Boardid As Long) As DiscussionCategory()

        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
            ' A non-positive Boardid returns Nothing rather than an empty array.
            If Boardid > 0 Then
                Return contentData.GetCategoriesforBoard(Boardid)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return Nothing
    End Function

    ' Gets all the forums for the given board
    Public Function GetForumsforBoard(ByVal Boardid As Long) As DiscussionForum()
        Try
            Dim contentData As New DataIO.EkContentRW(m_RequestInfo)

            If Boardid > 0 Then
                ' As with categories, a non-positive Boardid yields Nothing.
                Return contentData.GetForumsforBoard(Boardid)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return Nothing
    End Function

    Public Function GetRepliesForTopics(ByVal ForumID As Long) As ArrayList
        Dim DiscussionRepliesList As New ArrayList
        Try
            ' A non-positive ForumID returns the new, empty ArrayList; Nothing comes back only
            ' after a failure, if EkException.ThrowException returns.
            If ForumID > 0 Then
                Dim contentData As New DataIO.EkContentRW(m_RequestInfo)
                DiscussionRepliesList = contentData.GetRepliesForTopics(ForumID)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

        Return DiscussionRepliesList
    End Function

#End Region
End Class
