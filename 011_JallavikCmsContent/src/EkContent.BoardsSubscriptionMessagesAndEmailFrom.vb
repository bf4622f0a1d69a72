Imports Jallavik.Cms.DataIO

''' <summary>The mode an EkContent reads content in (its UserOperationMode); FOR_USER reads it as the user sees it.</summary>
Public Enum EnumUserOperationMode
    FOR_USER = 1
End Enum

''' <summary>
''' EkContent members that the ContentAPI (004) calls and no file defines: discussion boards and
''' forums, moderation and notification lists, subscription email messages, email-from addresses
''' and item permissions.
''' </summary>
Partial Public Class EkContent

#Region "Discussion boards"
    ''' <summary>The board, with the number of replies the user posted on it in posts.</summary>
    Public Function GetNumberofPosts(ByVal userId As Long, ByVal boardId As Long, ByRef posts As Integer) As DiscussionBoard
        posts = New EkContentRW(m_RequestInfo).CountPostsForUser(userId, boardId)
        Return GetBoardbyID(CStr(boardId))
    End Function

    ''' <summary>The user's replies on the board, newest first; all of them when maxNumber is below 1.</summary>
    Public Function GetPostsForUser(ByVal userId As Long, ByVal boardId As Long, ByVal maxNumber As Integer) As EkTasks
        Dim posts As New EkTasks(m_RequestInfo)
        For Each reply As TaskData In New EkContentRW(m_RequestInfo).GetPostsForUser(userId, boardId, maxNumber)
            Dim task As New EkTask(m_RequestInfo)
            task.TaskID = reply.TaskID
            task.TaskTitle = reply.TaskTitle
            task.ContentID = reply.ContentID
            task.ContentLanguage = reply.ContentLanguage
            task.Description = reply.Description
            task.CreatedByUserID = reply.CreatedByUserID
            task.CommentDisplayName = reply.CommentDisplayName
            task.DateCreated = reply.DateCreated
            task.State = reply.State
            posts.Add(task)
        Next
        Return posts
    End Function

    ''' <summary>Adds a discussion board under the folder and gives its id; its categories are named in order.</summary>
    Public Function AddBoard(ByVal parentId As Long, ByVal name As String, ByVal title As String, ByVal requiresAuthentication As Boolean, ByVal styleSheet As String, ByVal categories As String()) As Long
        Return AddBoard(parentId, name, title, requiresAuthentication, styleSheet, categories, "", True, "")
    End Function

    ''' <summary>
    ''' Adds a discussion board with its own XML configurations (a comma-separated id list) unless it
    ''' inherits them, and its template (the parent's when none is named).
    ''' </summary>
    Public Function AddBoard(ByVal parentId As Long, ByVal name As String, ByVal title As String, ByVal requiresAuthentication As Boolean, ByVal styleSheet As String, ByVal categories As String(), ByVal xmlConfiguration As String, ByVal xmlInherited As Boolean, ByVal templateFileName As String) As Long
        Dim board As Collection = BoardFolder(parentId, name, title, styleSheet, xmlConfiguration, xmlInherited, templateFileName)
        board.Add(True, "IsDiscussionBoard")
        board.Add(False, "CommentModerate")
        board.Add(requiresAuthentication, "CommentRequire")
        board.Add(String.Join(";", If(categories, New String() {})), "DiscussionBoardCategories")
        AddContentFolderv2_0(board)
        Return CLng(board("FolderID"))
    End Function

    ''' <summary>Adds a forum to the board, in the category and place given, and gives its id.</summary>
    Public Function AddForum(ByVal boardId As Long, ByVal name As String, ByVal description As String, ByVal moderatePosts As Boolean, ByVal lockForum As Boolean, ByVal sortOrder As Integer, ByVal categoryId As Long) As Long
        Return AddForum(boardId, name, description, moderatePosts, lockForum, sortOrder, categoryId, True)
    End Function

    ''' <summary>Adds a forum; xmlInherited False leaves it without the board's XML configurations.</summary>
    Public Function AddForum(ByVal boardId As Long, ByVal name As String, ByVal description As String, ByVal moderatePosts As Boolean, ByVal lockForum As Boolean, ByVal sortOrder As Integer, ByVal categoryId As Long, ByVal xmlInherited As Boolean) As Long
        Dim forum As Collection = BoardFolder(boardId, name, description, "", "", xmlInherited, "")
        forum.Add(True, "IsDiscussionForum")
        forum.Add(moderatePosts, "CommentModerate")
        forum.Add(lockForum, "LockForum")
        forum.Add(sortOrder, "SortOrder")
        forum.Add(categoryId, "CategoryID")
        AddContentFolderv2_0(forum)
        Return CLng(forum("FolderID"))
    End Function

    ''' <summary>The folder settings a board or forum is added with (metadata inherited).</summary>
    Private Shared Function BoardFolder(ByVal parentId As Long, ByVal name As String, ByVal description As String, ByVal styleSheet As String, ByVal xmlConfiguration As String, ByVal xmlInherited As Boolean, ByVal templateFileName As String) As Collection
        Dim folder As New Collection From {{parentId, "ParentID"}, {name, "FolderName"}, {If(description, ""), "FolderDescription"}, {If(styleSheet, ""), "StyleSheet"},
            {xmlInherited, "XmlInherited"}, {False, "PublishPdfActive"}, {True, "viaAPI"}}
        If Not xmlInherited AndAlso Not String.IsNullOrEmpty(xmlConfiguration) Then folder.Add(xmlConfiguration, "XmlConfiguration")
        If Not String.IsNullOrEmpty(templateFileName) Then folder.Add(templateFileName, "TemplateFileName")
        Return folder
    End Function

    ''' <summary>Deletes the forum (a folder of the board) as DeleteBoard deletes a board.</summary>
    Public Sub DeleteForum(ByVal forumId As Long)
        If forumId > 0 Then DeleteContentFolderv2_0(New Collection From {{forumId, "folderID"}})
    End Sub

    ''' <summary>Per topic of the board with replies in that approval state: see EkContentRW.GetModeratedTotals.</summary>
    Public Function GetModeratedTotals(ByVal boardId As Long, ByVal approved As Boolean) As ArrayList
        Return New EkContentRW(m_RequestInfo).GetModeratedTotals(boardId, approved)
    End Function

    ''' <summary>
    ''' Moves a topic (with its replies) to another forum, when the caller found the move allowed, and
    ''' carries its counts over. languageId and the last flag (every caller passes False) do not narrow
    ''' it: the topic moves in every language.
    ''' </summary>
    Public Sub MoveContentCommunityDocument(ByVal contentId As Long, ByVal languageId As Integer, ByVal targetForumId As Long, ByVal allowed As Boolean, ByVal keepOriginal As Boolean)
        If Not allowed Then Throw New Exception(GetMessage("com: user does not have permission"))
        Dim rw As New EkContentRW(m_RequestInfo)
        Dim sourceForumId As Long = rw.GetFolderIdForContentId(contentId)
        rw.MoveContentToFolder(contentId, targetForumId, keepOriginal)
        rw.DoMoveThreadAccounting(contentId, sourceForumId, targetForumId)
    End Sub

    ''' <summary>The user's watches on the board, its forums and topics: see EkContentRW.GetUserNotifications.</summary>
    Public Function GetUserNotifications(ByVal boardId As Long, ByVal userId As Long) As ArrayList
        Return New EkContentRW(m_RequestInfo).GetUserNotifications(boardId, userId)
    End Function
#End Region

#Region "Subscription messages"
    ''' <summary>Every subscription email message, each a Collection: ID, Name, Subject, Text, language, Type, IsDefault.</summary>
    Public Function GetAllSubscriptionMessages() As Collection
        Return MessageRows(SubscriptionMessages(Nothing))
    End Function

    Public Function GetSubscriptionMessagesByType(ByVal type As EkEnumeration.EmailMessageTypes) As Collection
        Return MessageRows(SubscriptionMessages(type))
    End Function

    ''' <summary>Adds the message a Collection with the keys GetAllSubscriptionMessages gives carries.</summary>
    Public Sub AddSubscriptionMessage(ByVal data As Collection)
        Call New EmailMessages(m_RequestInfo).AddEmailMessage(MessageFrom(data))
    End Sub

    Public Sub UpdateSubscriptionMessage(ByVal data As Collection)
        Call New EmailMessages(m_RequestInfo).UpdateEmailMessage(MessageFrom(data))
    End Sub

    Public Sub DeleteSubscriptionMessage(ByVal data As Collection)
        Call New EmailMessages(m_RequestInfo).DeleteEmailMessage(CLng(data("ID")))
    End Sub

    ''' <summary>The messages (of the type, when one is given), by title.</summary>
    Private Function SubscriptionMessages(ByVal type As EkEnumeration.EmailMessageTypes?) As List(Of EmailMessageData)
        Dim criteria As New Criteria(Of EmailMessageProperty)(EmailMessageProperty.Title) With {.PagingInfo = New PagingInfo(0)}
        If type.HasValue Then criteria.AddFilter(EmailMessageProperty.Type, CriteriaFilterOperator.EqualTo, CInt(type.Value))
        Return New EmailMessages(m_RequestInfo).GetEmailMessageList(criteria)
    End Function

    Private Shared Function MessageRows(ByVal messages As List(Of EmailMessageData)) As Collection
        Dim rows As New Collection
        For Each message As EmailMessageData In messages
            rows.Add(New Collection From {{message.Id, "ID"}, {message.Title, "Name"}, {message.Subject, "Subject"}, {message.Text, "Text"},
                {message.LanguageId, "language"}, {CInt(message.Type), "Type"}, {Convert.ToInt32(message.IsDefault), "IsDefault"}})
        Next
        Return rows
    End Function

    Private Function MessageFrom(ByVal data As Collection) As EmailMessageData
        Dim keyOr = Function(key As String, fallback As Object) If(EkFunctions.DoesKeyExist(data, key), data(key), fallback)
        Return New EmailMessageData With {.Id = CLng(keyOr("ID", 0)), .Title = CStr(keyOr("Name", "")), .Subject = CStr(keyOr("Subject", "")), .Text = CStr(keyOr("Text", "")),
            .LanguageId = CInt(keyOr("language", m_RequestInfo.ContentLanguage)), .Type = CType(CInt(keyOr("Type", 0)), EkEnumeration.EmailMessageTypes), .IsDefault = EkFunctions.ReadDbBool(keyOr("IsDefault", False))}
    End Function
#End Region

#Region "Email from addresses"
    ''' <summary>Every address the subscription messages may be sent from, each a Collection: ID, Email.</summary>
    Public Function GetAllEmailFrom() As Collection
        Return New EkContentRW(m_RequestInfo).GetAllEmailFrom()
    End Function

    Public Function GetEmailFromByID(ByVal id As Long) As Collection
        Return New EkContentRW(m_RequestInfo).GetEmailFromByID(id)
    End Function

    ''' <summary>Adds the address in data("Email").</summary>
    Public Sub AddEmailFrom(ByVal data As Collection)
        Call New EkContentRW(m_RequestInfo).AddEmailFrom(CStr(data("Email")))
    End Sub

    ''' <summary>Sets the address of data("ID") to data("Email").</summary>
    Public Sub UpdateEmailFrom(ByVal data As Collection)
        Call New EkContentRW(m_RequestInfo).UpdateEmailFrom(CLng(data("ID")), CStr(data("Email")))
    End Sub

    Public Sub DeleteEmailFrom(ByVal data As Collection)
        Call New EkContentRW(m_RequestInfo).DeleteEmailFrom(CLng(data("ID")))
    End Sub
#End Region

    ''' <summary>
    ''' Adds the permission row (FolderID or ContentID, UserID or UserGroupID, the flags by name) when
    ''' the caller may edit the item's permissions, as UpdateItemPermissionv2_0 checks.
    ''' </summary>
    Public Function AddItemPermission(ByVal permission As Collection) As Boolean
        Dim contentId As Long = If(EkFunctions.IsNumeric(permission("ContentID")), CLng(permission("ContentID")), 0)
        Dim itemId As Long = If(contentId > 0, contentId, CLng(permission("FolderID")))
        Dim allowed As Boolean = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse If(contentId > 0, IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, itemId, m_RequestInfo.CallerId, False), IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, itemId, m_RequestInfo.CallerId, False))
        If Not allowed Then Throw New Exception(GetMessage("com: user does not have permission"))
        If contentId > 0 AndAlso permission.Contains("FolderID") Then permission.Remove("FolderID")
        Return New EkContentRW(m_RequestInfo).AddItemPermission(permission)
    End Function

End Class
