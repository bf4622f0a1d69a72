''' <summary>
''' What the ContentAPI calls of EkContent read and write and the first commit lacks: a user's
''' replies on a board, a board's moderation totals, a user's board notifications (watch_tbl) and
''' the email-from addresses (email_from_tbl). Every value goes into the SQL as a parameter.
''' </summary>
Partial Public Class EkContentRW

    Private Const BoardTopics As String = " FROM content c INNER JOIN content_folder_tbl forum ON forum.folder_id = c.folder_id INNER JOIN content_folder_tbl board ON board.folder_id = forum.parent_id "

#Region "Discussion boards"
    ''' <summary>The user's replies on the board's forums, newest first; all of them when maxNumber is below 1.</summary>
    Public Function GetPostsForUser(ByVal userId As Long, ByVal boardId As Long, ByVal maxNumber As Integer) As List(Of TaskData)
        Dim replies As List(Of TaskData) = ReadList(Of TaskData)(AddressOf ReadReply, ReplySelect & "INNER JOIN content_folder_tbl forum ON forum.folder_id = c.folder_id WHERE t.created_by = @user AND forum.parent_id = @board ORDER BY t.date_created DESC", "@user", userId, "@board", boardId)
        If maxNumber > 0 AndAlso replies.Count > maxNumber Then replies.RemoveRange(maxNumber, replies.Count - maxNumber)
        Return replies
    End Function

    ''' <summary>How many replies the user posted on the board's forums.</summary>
    Public Function CountPostsForUser(ByVal userId As Long, ByVal boardId As Long) As Integer
        Return CInt(ScalarLong("SELECT COUNT(*) FROM tasks t INNER JOIN content c ON c.content_id = t.content_id AND c.content_language = t.content_language INNER JOIN content_folder_tbl forum ON forum.folder_id = c.folder_id WHERE t.task_type_id = @reply AND t.created_by = @user AND forum.parent_id = @board", "@reply", ReplyType, "@user", userId, "@board", boardId))
    End Function

    ''' <summary>
    ''' Per topic of the board (in the request's language) with replies in the state asked for (the
    ''' approved ones, or those awaiting approval) or, for the latter, a topic not yet approved itself:
    ''' an ArrayList of the reply count, board id and name, forum id and name, topic id and title and
    ''' the topic's status, by forum and topic.
    ''' </summary>
    Public Function GetModeratedTotals(ByVal boardId As Long, ByVal approved As Boolean) As ArrayList
        Return New ArrayList(ReadList(Function(r) New ArrayList From {CInt(Num(r, "replies")), Num(r, "board_id"), Text(r, "board_name"), Num(r, "forum_id"), Text(r, "forum_name"), Num(r, "content_id"), Text(r, "content_title"), Text(r, "content_status")},
            "SELECT COUNT(t.task_id) AS replies, board.folder_id AS board_id, board.folder_name AS board_name, forum.folder_id AS forum_id, forum.folder_name AS forum_name, c.content_id, c.content_title, c.content_status" & BoardTopics &
            "LEFT JOIN tasks t ON t.content_id = c.content_id AND t.content_language = c.content_language AND t.task_type_id = @reply AND t.state = @state WHERE board.folder_id = @board AND c.content_language = @language " &
            "GROUP BY board.folder_id, board.folder_name, forum.folder_id, forum.folder_name, c.content_id, c.content_title, c.content_status HAVING COUNT(t.task_id) > 0 OR (@approved = 0 AND c.content_status <> 'A') ORDER BY forum.folder_id, c.content_id",
            "@reply", ReplyType, "@state", CInt(If(approved, EkEnumeration.TaskState.PostedToLive, EkEnumeration.TaskState.ResponseRequired)), "@board", boardId, "@language", m_objRI.ContentLanguage, "@approved", Convert.ToInt32(approved)))
    End Function

    ''' <summary>
    ''' The user's watches on the board, its forums and their topics (in the request's language): per
    ''' forum and topic an ArrayList of 1, board id and name, forum id and name, topic id and title
    ''' (0 and "" for a forum without topics), and the board's, forum's and topic's watch types ("" where
    ''' the user has none).
    ''' </summary>
    Public Function GetUserNotifications(ByVal boardId As Long, ByVal userId As Long) As ArrayList
        Return New ArrayList(ReadList(Function(r) New ArrayList From {1, Num(r, "board_id"), Text(r, "board_name"), Num(r, "forum_id"), Text(r, "forum_name"), Num(r, "content_id"), Text(r, "content_title"), Text(r, "board_watch"), Text(r, "forum_watch"), Text(r, "topic_watch")},
            "SELECT board.folder_id AS board_id, board.folder_name AS board_name, forum.folder_id AS forum_id, forum.folder_name AS forum_name, c.content_id, c.content_title, " &
            WatchOf("board.folder_id", "@board_type") & " AS board_watch, " & WatchOf("forum.folder_id", "@forum_type") & " AS forum_watch, " & WatchOf("c.content_id", "@topic_type, @thread_type, @post_type") & " AS topic_watch " &
            "FROM content_folder_tbl board INNER JOIN content_folder_tbl forum ON forum.parent_id = board.folder_id LEFT JOIN content c ON c.folder_id = forum.folder_id AND c.content_language = @language WHERE board.folder_id = @board ORDER BY forum.folder_id, c.content_id",
            "@user", userId, "@board", boardId, "@language", m_objRI.ContentLanguage, "@board_type", CInt(EkEnumeration.CMSObjectTypes.DiscussionBoard), "@forum_type", CInt(EkEnumeration.CMSObjectTypes.DiscussionForum),
            "@topic_type", CInt(EkEnumeration.CMSObjectTypes.DiscussionTopic), "@thread_type", CInt(EkEnumeration.CMSObjectTypes.ThreadedDiscussion), "@post_type", CInt(EkEnumeration.CMSObjectTypes.Post)))
    End Function

    Private Shared Function WatchOf(ByVal target As String, ByVal types As String) As String
        Return "(SELECT TOP 1 CAST(w.watch_type AS varchar(10)) FROM watch_tbl w WHERE w.user_id = @user AND w.target_id = " & target & " AND w.target_type IN (" & types & "))"
    End Function
#End Region

#Region "Email from addresses"
    Private Shared Function EmailFromRow(ByVal r As IDataRecord) As Collection
        Return New Collection From {{Num(r, "email_from_id"), "ID"}, {Text(r, "email_address"), "Email"}}
    End Function

    ''' <summary>Every address (each a Collection: ID, Email), by address.</summary>
    Public Function GetAllEmailFrom() As Collection
        Return ReadLibraryRows(AddressOf EmailFromRow, "SELECT email_from_id, email_address FROM email_from_tbl ORDER BY email_address")
    End Function

    ''' <summary>The address of that id (ID, Email); an empty Collection when there is none.</summary>
    Public Function GetEmailFromByID(ByVal id As Long) As Collection
        Return ReadLibraryRow(AddressOf EmailFromRow, "SELECT email_from_id, email_address FROM email_from_tbl WHERE email_from_id = @id", "@id", id)
    End Function

    Public Sub AddEmailFrom(ByVal email As String)
        ExecLibrarySql("INSERT INTO email_from_tbl (email_address) VALUES (@email)", "@email", email)
    End Sub

    Public Sub UpdateEmailFrom(ByVal id As Long, ByVal email As String)
        ExecLibrarySql("UPDATE email_from_tbl SET email_address = @email WHERE email_from_id = @id", "@id", id, "@email", email)
    End Sub

    Public Sub DeleteEmailFrom(ByVal id As Long)
        ExecLibrarySql("DELETE FROM email_from_tbl WHERE email_from_id = @id", "@id", id)
    End Sub
#End Region

End Class
