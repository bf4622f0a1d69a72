Imports System.Data.SqlClient

''' <summary>
''' Tasks (tasks, with their attachments in attachment_tbl and the replies' ranks in
''' user_rank_tbl) and their history (task_history, task_history_note), as EkTask, EkTasks and
''' EkTaskHistory read and write them. The task objects build their own insert and update through
''' ISerializeData; the lists are handed to IGetTasks / IGetTaskHistoryCol as open readers.
''' </summary>
Partial Public Class EkModuleRW

    Private Const TaskListSelect As String = "SELECT 1 AS valid, t.task_id, t.task_title, t.assigned_to_user_id, t.assigned_to_usergroup_id, t.assigned_by_user_id, t.content_id, t.priority, t.status, t.description, t.start_date, t.due_date, t.date_created, t.date_modified, t.state, t.created_by, t.language_id, t.content_language, t.display_name, t.email, t.uri, t.parentid, t.folder_id, t.task_type_id, t.current_reply_count, c.content_title, c.content_type, l.language_name, au.user_name AS assignedtousername, ab.user_name AS assignedbyusername, cb.user_name AS createdbyusername, g.usergroup_name AS assignedtogroupname, t.description AS comment_text, a.attachment_id, a.file_name AS File_name, a.file_path AS File_path, a.file_size, a.mime_type FROM tasks t LEFT JOIN content c ON c.content_id = t.content_id AND c.content_language = t.content_language LEFT JOIN language_type l ON l.language_id = t.language_id LEFT JOIN users au ON au.user_id = t.assigned_to_user_id LEFT JOIN users ab ON ab.user_id = t.assigned_by_user_id LEFT JOIN users cb ON cb.user_id = t.created_by LEFT JOIN usergroups g ON g.usergroup_id = t.assigned_to_usergroup_id LEFT JOIN attachment_tbl a ON a.reply_id = t.task_id "

    ''' <summary>Runs the object's own insert (SerializeAddSqlData fills the command).</summary>
    Public Sub AddSerializeData(ByVal data As ISerializeData)
        RunSerialized(AddressOf data.SerializeAddSqlData)
    End Sub

    ''' <summary>Runs the object's own update (SerializeUpdateSqlData fills the command).</summary>
    Public Sub UpdateSerializeData(ByVal data As ISerializeData)
        RunSerialized(AddressOf data.SerializeUpdateSqlData)
    End Sub

    Private Delegate Sub SerializeCommand(ByRef cmd As SqlCommand)

    Private Sub RunSerialized(ByVal fill As SerializeCommand)
        Using conn As New SqlConnection(m_objRI.ConnectionString)
            Dim cmd As New SqlCommand() With {.Connection = conn, .CommandTimeout = Me.CommandTimeout}
            fill(cmd)
            cmd.Connection = conn
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The where-clause of a task list: ReturnType.Tasks takes the task (secondId) or the tasks
    ''' assigned to a user (firstId); ContentTasks the tasks of a content item (firstId) in a state
    ''' (secondId, a number or a comma list) and of a user (thirdId); the group kinds the tasks of the
    ''' groups listed (with thirdId as state for the WithState kinds, and secondId as the user for the
    ''' AssignedToMe kinds); AssignedToUserForPreApproval a content item's tasks assigned to a user;
    ''' BlogPosts the blog comments (task type 12); any other kind a content item's tasks of that type.
    ''' </summary>
    Private Shared Function TaskFilter(ByVal firstId As Long, ByVal secondId As Object, ByVal thirdId As Long, ByVal groups As String, ByVal itemType As Integer, ByVal parameters As List(Of Object)) As String
        Dim second As String = Convert.ToString(secondId)
        parameters.AddRange({"@first", firstId, "@second", second, "@third", thirdId, "@groups", If(groups, "")})
        Const states As String = "(@second = '' OR @second = '-1' OR t.state IN (SELECT id FROM dbo.splitid(@second, ',')))"
        Select Case itemType
            Case EkEnumeration.ReturnType.Tasks
                Return "WHERE ((@second <> '-1' AND t.task_id = CAST(@second AS bigint)) OR (@second = '-1' AND (@first = -1 OR t.assigned_to_user_id = @first))) AND (@third = -1 OR t.state = @third)"
            Case EkEnumeration.ReturnType.ContentTasks
                Return "WHERE t.content_id = @first AND " & states & " AND (@third = -1 OR t.assigned_to_user_id = @third)"
            Case EkEnumeration.ReturnType.GroupTasks, EkEnumeration.ReturnType.GroupTasksWithState
                Return "WHERE t.assigned_to_usergroup_id IN (SELECT id FROM dbo.splitid(@groups, ',')) AND (@third = -1 OR t.state = @third)"
            Case EkEnumeration.ReturnType.GroupTasksAssignedToMe, EkEnumeration.ReturnType.GroupTasksAssignedToMeWithState
                Return "WHERE (t.assigned_to_user_id = CAST(@second AS bigint) OR t.assigned_to_usergroup_id IN (SELECT id FROM dbo.splitid(@groups, ','))) AND (@third = -1 OR t.state = @third)"
            Case EkEnumeration.ReturnType.AssignedToUserForPreApproval
                Return "WHERE t.content_id = @first AND t.assigned_to_user_id = CAST(@second AS bigint) AND (@third = -1 OR t.state = @third)"
            Case EkEnumeration.ReturnType.BlogPosts
                Return "WHERE t.task_type_id = 12 AND (@first = -1 OR t.content_id = @first)"
            Case Else
                parameters.AddRange({"@type", itemType})
                Return "WHERE t.content_id = @first AND t.task_type_id = @type AND " & states
        End Select
    End Function

    ''' <summary>Hands the tasks the filter selects (one row per attachment) to the list, in the given order.</summary>
    Public Sub GetTaskCollection(ByVal firstId As Long, ByVal secondId As Long, ByVal thirdId As Long, ByVal groups As String, ByVal tasks As IGetTasks, ByVal itemType As Integer, ByVal orderBy As String, ByVal pageData As PageRequestData, ByVal folderIdList As String)
        Dim parameters As New List(Of Object)
        Dim sql As String = TaskListSelect & TaskFilter(firstId, secondId, thirdId, groups, itemType, parameters)
        If Not String.IsNullOrEmpty(folderIdList) Then
            sql &= " AND t.folder_id IN (SELECT id FROM dbo.splitid(@folders, ','))"
            parameters.AddRange({"@folders", folderIdList})
        End If
        sql &= " ORDER BY " & If(String.Equals(orderBy, "date", StringComparison.OrdinalIgnoreCase), "t.date_created DESC", "t.task_id") & ", a.attachment_id"
        ReadTasks(sql, parameters, Sub(dr) tasks.GetTasksCollection(dr, m_objRI.UserId, False))
    End Sub

    Private Sub ReadTasks(ByVal sql As String, ByVal parameters As List(Of Object), ByVal handOn As Action(Of IDataReader))
        Using conn As New SqlConnection(m_objRI.ConnectionString), cmd As New SqlCommand(sql, conn)
            cmd.CommandTimeout = Me.CommandTimeout
            For i As Integer = 0 To parameters.Count - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
            Next
            conn.Open()
            Using dr As SqlDataReader = cmd.ExecuteReader()
                handOn(dr)
            End Using
        End Using
    End Sub

    ''' <summary>The ids (a comma list) of the tasks the filter selects; contentOnly keeps the tasks of content items.</summary>
    Public Function GetTaskIDs(ByVal firstId As Long, ByVal secondId As Object, ByVal thirdId As Long, ByVal itemType As Integer, ByVal contentOnly As Boolean) As String
        Dim parameters As New List(Of Object)
        Dim sql As String = "SELECT t.task_id FROM tasks t " & TaskFilter(firstId, secondId, thirdId, "", itemType, parameters) & If(contentOnly, " AND t.content_id > 0", "") & " ORDER BY t.task_id"
        Dim ids As New List(Of String)
        ReadTasks(sql, parameters, Sub(dr)
                                       While dr.Read()
                                           ids.Add(Convert.ToString(dr(0)))
                                       End While
                                   End Sub)
        Return String.Join(",", ids)
    End Function

    Public Function SetStateForTasks(ByVal taskIds As String, ByVal state As Integer) As Boolean
        Return ExecLibrarySql("UPDATE tasks SET state = @state, date_modified = GETUTCDATE() WHERE task_id IN (SELECT id FROM dbo.splitid(@ids, ','))", "@state", state, "@ids", If(taskIds, "")) > 0
    End Function

    ''' <summary>Assigns the tasks to a user (userType 0) or a group (1); gives the rows changed.</summary>
    Public Function SetUserForTasks(ByVal taskIds As String, ByVal userType As Integer, ByVal user As Long, ByVal assignedBy As Long) As Integer
        Dim column As String = If(userType = EkEnumeration.TaskUserType.IsGroup, "assigned_to_usergroup_id = @user, assigned_to_user_id = NULL", "assigned_to_user_id = @user, assigned_to_usergroup_id = NULL")
        Return ExecLibrarySql("UPDATE tasks SET " & column & ", assigned_by_user_id = @by, date_modified = GETUTCDATE() WHERE task_id IN (SELECT id FROM dbo.splitid(@ids, ','))", "@user", user, "@by", assignedBy, "@ids", If(taskIds, ""))
    End Function

    Public Function UnAssignContentForTasks(ByVal taskIds As String) As Integer
        Return ExecLibrarySql("UPDATE tasks SET content_id = -1, date_modified = GETUTCDATE() WHERE task_id IN (SELECT id FROM dbo.splitid(@ids, ','))", "@ids", If(taskIds, ""))
    End Function

    ''' <summary>Marks the topic as just edited and counts its replies.</summary>
    Public Sub UpdateLastEditForTopic(ByVal topicId As Long, ByVal languageId As Integer)
        ExecLibrarySql("UPDATE content SET last_edit_date = GETUTCDATE() WHERE content_id = @id AND content_language = @language; UPDATE tasks SET current_reply_count = (SELECT COUNT(*) FROM tasks r WHERE r.content_id = @id AND r.task_type_id = 13) WHERE content_id = @id AND task_type_id = 13", "@id", topicId, "@language", languageId)
    End Sub

    ''' <summary>
    ''' A page of a topic's replies (the page holding messageId when it is above 0), with each reply's
    ''' attachments and its author's rank, handed to the list; moderated leaves out unapproved replies.
    ''' </summary>
    Public Sub GetTopicReplies(ByVal topicId As Long, ByVal boardId As Long, ByRef currentPage As Integer, ByVal messageId As Long, ByVal pageSize As Integer, ByRef totalPages As Integer, ByVal moderated As Boolean, ByVal replies As IGetTasks, ByVal languageId As Integer)
        Dim total As Long = EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT COUNT(*) FROM tasks WHERE content_id = @topic AND task_type_id = 13 AND (@language = 0 OR content_language = @language) AND (@moderated = 0 OR state <> @pending)", "@topic", topicId, "@language", languageId, "@moderated", moderated, "@pending", CInt(EkEnumeration.TaskState.Pending)))
        If pageSize <= 0 Then pageSize = Math.Max(1, CInt(total))
        totalPages = CInt(Math.Max(1, Math.Ceiling(total / pageSize)))
        If messageId > 0 Then
            Dim position As Long = EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT COUNT(*) FROM tasks WHERE content_id = @topic AND task_type_id = 13 AND task_id <= @message", "@topic", topicId, "@message", messageId))
            currentPage = CInt(Math.Max(1, Math.Ceiling(position / pageSize)))
        End If
        currentPage = Math.Min(Math.Max(1, currentPage), totalPages)
        Dim sql As String = "SELECT p.task_id, p.task_title, p.assigned_to_user_id, p.assigned_to_usergroup_id, p.assigned_by_user_id, p.content_id, p.priority, p.status, p.description, p.start_date AS start_date_date, p.due_date AS due_date_date, p.date_created AS date_created_date, p.date_modified AS date_modified_date, p.state, p.created_by, p.language_id, p.content_language, p.display_name, p.email, p.uri, p.parentid, p.current_reply_count, r.user_rank_id, r.rank_name, r.icon_image, a.attachment_id, a.file_name AS File_name, a.file_path AS File_path, a.file_size, a.mime_type " &
            "FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY task_id) AS row_number FROM tasks WHERE content_id = @topic AND task_type_id = 13 AND (@language = 0 OR content_language = @language) AND (@moderated = 0 OR state <> @pending)) p " &
            "LEFT JOIN applies_to_tbl x ON x.obj_id = p.created_by AND x.obj_type = @user_type AND x.target_type = @rank_type AND x.target_id IN (SELECT b.obj_id FROM applies_to_tbl b WHERE b.obj_type = @rank_type AND b.target_id = @board) LEFT JOIN user_rank_tbl r ON r.user_rank_id = x.target_id " &
            "LEFT JOIN attachment_tbl a ON a.reply_id = p.task_id WHERE p.row_number BETWEEN @first AND @last ORDER BY p.task_id, a.attachment_id"
        Dim parameters As New List(Of Object) From {"@topic", topicId, "@language", languageId, "@moderated", moderated, "@pending", CInt(EkEnumeration.TaskState.Pending), "@user_type", CInt(EkEnumeration.CMSObjectTypes.User), "@rank_type", CInt(EkEnumeration.CMSObjectTypes.UserRank), "@board", boardId, "@first", (currentPage - 1) * pageSize + 1, "@last", currentPage * pageSize}
        ReadTasks(sql, parameters, Sub(dr) replies.GetTopicReplies(dr))
    End Sub

#Region "History"
    ''' <summary>Stores a history note and gives its id (-1 for an empty note).</summary>
    Public Function AddTaskHitoryChangeNote(ByVal note As String) As Long
        If String.IsNullOrEmpty(note) Then Return -1
        Dim id As Long = GetTableMaxID("task_history_note", 1)
        ExecLibrarySql("INSERT INTO task_history_note (entry_id, history_note) VALUES (@id, @note)", "@id", id, "@note", note)
        Return id
    End Function

    ''' <summary>One history entry (with the note, when there is one) for each task listed.</summary>
    Public Sub AddHistoryAndNoteForTasks(ByVal taskIds As String, ByVal actionById As Long, ByVal changeType As Integer, ByVal changeData As Long, ByVal note As String)
        Dim noteId As Long = AddTaskHitoryChangeNote(note)
        For Each taskId As String In (If(taskIds, "")).Split(","c).Where(Function(s) s.Trim().Length > 0)
            ExecLibrarySql("INSERT INTO task_history (entry_id, task_id, action_by_id, change_type, change_data, change_date, change_note_id) VALUES (@entry, @task, @by, @type, @data, GETUTCDATE(), @note)",
                "@entry", GetTableMaxID("task_history", 1), "@task", CLng(taskId.Trim()), "@by", actionById, "@type", changeType, "@data", changeData, "@note", noteId)
        Next
    End Sub

    Public Function DeleteTaskHistory(ByVal taskId As Long) As Boolean
        ExecLibrarySql("DELETE FROM task_history WHERE task_id = @id", "@id", taskId)
        Return True
    End Function

    ''' <summary>Hands the task's history, in the given order (default: by date), to the list.</summary>
    Public Sub GetTaskHistoryForTaskID(ByVal taskId As Long, ByVal history As IGetTaskHistoryCol, ByVal orderBy As String)
        Dim order As String = If(String.Equals(orderBy, "change_type", StringComparison.OrdinalIgnoreCase), "change_type", If(String.Equals(orderBy, "action_by_id", StringComparison.OrdinalIgnoreCase), "action_by_id", "change_date"))
        ReadTasks("SELECT entry_id, task_id, action_by_id, change_type, change_data, change_date, change_note_id FROM task_history WHERE task_id = @id ORDER BY " & order, New List(Of Object) From {"@id", taskId}, Sub(dr) history.GetTaskHistoryCollection(dr))
    End Sub
#End Region

    ''' <summary>The content item's title in the request's language, "" when there is none.</summary>
    Public Function GetContentTitle(ByVal contentId As Long) As String
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT content_title FROM content WHERE content_id = @id AND content_language = @language", "@id", contentId, "@language", m_objRI.ContentLanguage))
    End Function
End Class
