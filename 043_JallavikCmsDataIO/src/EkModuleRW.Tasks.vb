Imports Jallavik.Cms.Common

''' <summary>
''' Reads and writes the tasks module's rows of the tasks table (and their task_history rows on
''' delete). A task Collection is keyed TaskID, TaskTitle, AssignedToUserID,
''' AssignedToUserGroupID, AssignedByUserID, ContentID, ContentLanguage, Priority, Status,
''' Description, StartDate, DueDate, State, TaskType, LanguageID, CreatedBy and DateCreated; an
''' id column that is NULL reads as -1, a date that is NULL as "". Every value goes into the SQL
''' as a parameter.
''' </summary>
Partial Public Class EkModuleRW

    Private Const TaskSelect As String = "SELECT task_id, task_title, assigned_to_user_id, assigned_to_usergroup_id, assigned_by_user_id, content_id, content_language, priority, status, description, start_date, due_date, state, task_type_id, language_id, created_by, date_created FROM tasks "

    ''' <summary>The task, or an empty Collection when no task has this id.</summary>
    Public Function GetTaskByID(ByVal TaskID As Long) As Collection
        Return ReadLibraryRow(AddressOf ReadTask, TaskSelect & "WHERE task_id = @task_id", "@task_id", TaskID)
    End Function

    ''' <summary>
    ''' Stores a new task from the keys of TaskObj (TaskTitle, ContentID, AssignedToUserID,
    ''' AssignedToUserGroupID, AssignedByUserID, Priority, Status, StartDate, DueDate,
    ''' Description), not started, created by the caller, and gives its id.
    ''' </summary>
    Public Function AddTask(ByVal TaskObj As Collection) As Long
        Dim taskId As Long = GetTableMaxID("tasks", 1)
        Dim contentId As Object = TaskIdValue(TaskObj, "ContentID")
        ExecLibrarySql("INSERT INTO tasks (task_id, task_title, assigned_to_user_id, assigned_to_usergroup_id, assigned_by_user_id, content_id, content_language, priority, status, description, start_date, due_date, state, language_id, created_by, date_created, date_modified) " &
                       "VALUES (@task_id, @task_title, @assigned_to_user_id, @assigned_to_usergroup_id, @assigned_by_user_id, @content_id, @content_language, @priority, @status, @description, @start_date, @due_date, @state, @language_id, @created_by, @date_created, @date_created)",
                       "@task_id", taskId, "@task_title", TaskText(TaskObj, "TaskTitle"),
                       "@assigned_to_user_id", TaskIdValue(TaskObj, "AssignedToUserID"), "@assigned_to_usergroup_id", TaskIdValue(TaskObj, "AssignedToUserGroupID"),
                       "@assigned_by_user_id", TaskIdValue(TaskObj, "AssignedByUserID"), "@content_id", contentId,
                       "@content_language", If(IsDBNull(contentId), CObj(DBNull.Value), GetValidLanguage(m_RequestInfo.ContentLanguage)),
                       "@priority", TaskText(TaskObj, "Priority"), "@status", TaskText(TaskObj, "Status"), "@description", TaskText(TaskObj, "Description"),
                       "@start_date", TaskDate(TaskObj, "StartDate"), "@due_date", TaskDate(TaskObj, "DueDate"),
                       "@state", CInt(EkEnumeration.TaskState.NotStarted), "@language_id", GetValidLanguage(m_RequestInfo.ContentLanguage),
                       "@created_by", m_RequestInfo.CallerId, "@date_created", DateTime.UtcNow)
        Return taskId
    End Function

    ''' <summary>Writes the keys of TaskObj (as AddTask takes them) over the task TaskObj("TaskID").</summary>
    Public Function UpdateTaskByID(ByVal TaskObj As Collection) As Boolean
        Return ExecLibrarySql("UPDATE tasks SET task_title = @task_title, assigned_to_user_id = @assigned_to_user_id, assigned_to_usergroup_id = @assigned_to_usergroup_id, assigned_by_user_id = @assigned_by_user_id, " &
                              "content_id = @content_id, priority = @priority, status = @status, description = @description, start_date = @start_date, due_date = @due_date, date_modified = @date_modified WHERE task_id = @task_id",
                              "@task_title", TaskText(TaskObj, "TaskTitle"),
                              "@assigned_to_user_id", TaskIdValue(TaskObj, "AssignedToUserID"), "@assigned_to_usergroup_id", TaskIdValue(TaskObj, "AssignedToUserGroupID"),
                              "@assigned_by_user_id", TaskIdValue(TaskObj, "AssignedByUserID"), "@content_id", TaskIdValue(TaskObj, "ContentID"),
                              "@priority", TaskText(TaskObj, "Priority"), "@status", TaskText(TaskObj, "Status"), "@description", TaskText(TaskObj, "Description"),
                              "@start_date", TaskDate(TaskObj, "StartDate"), "@due_date", TaskDate(TaskObj, "DueDate"),
                              "@date_modified", DateTime.UtcNow, "@task_id", CLng(TaskObj("TaskID"))) > 0
    End Function

    ''' <summary>Deletes the tasks of the comma-separated id list, with their history.</summary>
    Public Function DeleteTasks(ByVal TaskIDs As String) As Boolean
        Dim ids As String = GetValididatedLongIntList(If(TaskIDs, ""))
        ExecLibrarySql("DELETE FROM task_history WHERE task_id IN (SELECT id FROM SplitId(@task_ids, ',')); DELETE FROM tasks WHERE task_id IN (SELECT id FROM SplitId(@task_ids, ','))", "@task_ids", ids)
        Return True
    End Function

    Private Shared Function ReadTask(ByVal dr As IDataRecord) As Collection
        Dim task As New Collection
        task.Add(CLng(dr("task_id")), "TaskID")
        task.Add(EkFunctions.ReadDbString(dr("task_title")), "TaskTitle")
        task.Add(ReadTaskId(dr("assigned_to_user_id")), "AssignedToUserID")
        task.Add(ReadTaskId(dr("assigned_to_usergroup_id")), "AssignedToUserGroupID")
        task.Add(ReadTaskId(dr("assigned_by_user_id")), "AssignedByUserID")
        task.Add(ReadTaskId(dr("content_id")), "ContentID")
        task.Add(ReadTaskId(dr("content_language")), "ContentLanguage")
        task.Add(EkFunctions.ReadDbString(dr("priority")), "Priority")
        task.Add(EkFunctions.ReadDbString(dr("status")), "Status")
        task.Add(EkFunctions.ReadDbString(dr("description")), "Description")
        task.Add(If(IsDBNull(dr("start_date")), "", CStr(dr("start_date"))), "StartDate")
        task.Add(If(IsDBNull(dr("due_date")), "", CStr(dr("due_date"))), "DueDate")
        task.Add(ReadTaskId(dr("state")), "State")
        task.Add(ReadTaskId(dr("task_type_id")), "TaskType")
        task.Add(ReadTaskId(dr("language_id")), "LanguageID")
        task.Add(ReadTaskId(dr("created_by")), "CreatedBy")
        task.Add(dr("date_created"), "DateCreated")
        Return task
    End Function

    Private Shared Function ReadTaskId(ByVal value As Object) As Long
        Return If(IsDBNull(value), -1L, Convert.ToInt64(value))
    End Function

    ''' <summary>A numeric id of zero or more, else NULL (no user, group or content).</summary>
    Private Shared Function TaskIdValue(ByVal TaskObj As Collection, ByVal Key As String) As Object
        If EkFunctions.DoesKeyExist(TaskObj, Key) AndAlso EkFunctions.IsNumeric(TaskObj(Key)) AndAlso CLng(TaskObj(Key)) >= 0 Then
            Return CLng(TaskObj(Key))
        End If
        Return DBNull.Value
    End Function

    Private Shared Function TaskText(ByVal TaskObj As Collection, ByVal Key As String) As String
        If EkFunctions.DoesKeyExist(TaskObj, Key) Then
            Return EkFunctions.GetDbString(CStr(TaskObj(Key)), -1, False)
        End If
        Return ""
    End Function

    Private Shared Function TaskDate(ByVal TaskObj As Collection, ByVal Key As String) As Object
        Dim value As DateTime
        If EkFunctions.DoesKeyExist(TaskObj, Key) AndAlso DateTime.TryParse(CStr(TaskObj(Key)), value) Then
            Return value
        End If
        Return DBNull.Value
    End Function

End Class
