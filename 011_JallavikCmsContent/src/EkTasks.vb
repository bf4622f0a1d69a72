' Holds a 1-based list of EkTask objects and fills it from data readers passed in through the
' IGetTasks interface. The public constructor validates the request information and copies the
' caller, site and XML path from it. The request's languages and user time zone then drive the
' date formatting done while rows are read. GetTasksCollection turns each valid row of a task
' result set into one task with one attachment entry, then reads a total from a second result set
' into RecordsAffected. GetTopicReplies instead folds consecutive rows that share a task id into
' one task, collecting an attachment per row and poster details from the group's first row.
' Callers read the results through Item, Count and RecordsAffected.
Option Explicit On

Imports System.Runtime.CompilerServices
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.DataIO

Public Class EkTasks
    Implements Cms.DataIO.IGetTasks

#Region " Member Variables "

    ''' <summary>
    ''' A Microsoft.VisualBasic.Collection, so positions run from 1 to Count, and Add, Remove, Item
    ''' and Clear all work with that 1-based numbering.
    ''' </summary>
    Private m_colTasks As Collection
    ''' <summary>
    ''' Request context handed in by the public constructor; the reader methods use it to build each
    ''' EkTask and EkContent and to choose the display language and time zone.
    ''' </summary>
    Private m_RequestInfo As Common.EkRequestInformation = Nothing
    Private m_iCallerId As Long = 0
    Private Site As String = ""
    Private m_strXmlPath As String = ""
    Const InternalAdmin As Long = 18611864
    ''' <summary>
    ''' Set only by GetTasksCollection from the second result set; it stays 0 until that method
    ''' finds a row there.
    ''' </summary>
    Private m_RecordsAffected As Integer = 0
    Const m_cintInitial_Numeric As Integer = -1
    ''' <summary>
    ''' Column name shared by both reader methods; the value is checked for null and blank text
    ''' before conversion instead of going through a ReadDb helper.
    ''' </summary>
    Const m_cstrTblTasks_ColTaskTypeID As String = "task_type_id"

#End Region

#Region " ctor "

    ''' <summary>
    ''' ValidateRI runs before any member of the request info is read, so an invalid context fails
    ''' here before the fields are copied.
    ''' </summary>
    Public Sub New(ByVal ReqInfo As Common.EkRequestInformation)
        m_RequestInfo = ReqInfo
        Common.EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        Site = m_RequestInfo.SitePath
        m_strXmlPath = m_RequestInfo.XmlPath
        m_colTasks = New Collection
    End Sub

    ''' <summary>
    ''' Only creates the empty collection; the request fields keep their declared defaults.
    ''' </summary>
    Private Sub New()
        m_colTasks = New Collection
    End Sub

#End Region

#Region "Helper Methods"
    ''' <summary>
    ''' Falls back to the default language when the request's content language is -1. For example, a
    ''' content language of 2 with a default of 1 gives 2, while -1 with a default of 1 gives 1.
    ''' </summary>
    Friend Function GetValidContentLanguage() As Integer
        Dim validLanguage As Integer
        validLanguage = m_RequestInfo.DefaultContentLanguage ' Use the default if all else fails
        ' Look for specific language in Request Info
        If m_RequestInfo.ContentLanguage <> -1 Then
            validLanguage = m_RequestInfo.ContentLanguage
        End If
        Return validLanguage
    End Function
#End Region

    ''' <summary>
    ''' The returned count is also the 1-based position of the task just appended.
    ''' </summary>
    Public Function Add(ByVal task As EkTask) As Integer
        m_colTasks.Add(task)
        Return m_colTasks.Count
    End Function

    ''' <summary>
    ''' Removes by 1-based position, so the tasks after it shift down by one.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        m_colTasks.Remove(index)

    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing when the index falls outside 1..Count. With 3 tasks,
    ''' Item(0) and Item(4) both give Nothing, and Item(3) gives the last task.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As EkTask
        Get
            If index > 0 Then
                If index <= m_colTasks.Count() Then
                    Return CType(m_colTasks(index), EkTask)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_colTasks.Count
        End Get
    End Property

    Public ReadOnly Property RecordsAffected As Integer
        Get
            Return m_RecordsAffected
        End Get
    End Property

    ''' <summary>
    ''' Count is read once when the loop starts, and removing position 1 each pass shifts the rest
    ''' down. With 3 tasks, three passes of Remove(1) empty the list.
    ''' </summary>
    Public Sub Clear()
        Dim x As Integer
        For x = 1 To Count
            Me.Remove(1)
        Next
    End Sub

    '**********************************************************************************
    'Name: IGetTasks_GetTasksCollection
    '
    'Description: Gets the collection of tasks based on the parameters set in the workarea
    '
    'Inputs
    'Input coll(object cast to datareader) - The datareader object containing the collection of tasks
    '
    'Outputs: none
    '
    '**********************************************************************************
    Private Sub GetTasksCollection(coll As Object, UserID As Long, checkForAllAuthors As Boolean) Implements Jallavik.Cms.DataIO.IGetTasks.GetTasksCollection
        ' Expects coll to be an open IDataReader whose first result set holds task rows and whose
        ' second result set holds a total in its first column; tasks are appended to any already
        ' in the list.
        Dim dr As IDataReader = Nothing
        Dim task As EkTask
        ' Never assigned, so it holds DateTime.MinValue, and the date checks below keep only
        ' values later than that.
        Dim dDefaultDate As DateTime
        ' Used only to strip HTML from each row's last comment text.
        Dim objContent As New EkContent(m_RequestInfo)
        Dim file As FileAttachment
        Try
            dr = CType(coll, IDataReader)
            While dr.Read
                ' Rows whose valid column is not 1 are skipped entirely, so the number of tasks
                ' added can be smaller than the number of rows read.
                If dr("valid") = 1 Then
                    task = New EkTask(m_RequestInfo)
                    ' Null task id and creator fall back to 0, while null user, group and content
                    ' ids fall back to -1.
                    task.TaskID = Common.EkFunctions.ReadDbLongNumber(dr("task_id"), 0)
                    task.TaskTitle = Common.EkFunctions.ReadDbString(dr("task_title"))
                    task.AssignedToUserID = Common.EkFunctions.ReadDbLongNumber(dr("assigned_to_user_id"), -1)
                    task.AssignToUserGroupID = Common.EkFunctions.ReadDbLongNumber(dr("assigned_to_usergroup_id"), -1)
                    task.AssignedByUserID = Common.EkFunctions.ReadDbLongNumber(dr("assigned_by_user_id"), -1)
                    task.ContentID = Common.EkFunctions.ReadDbLongNumber(dr("content_id"), -1)
                    ' Priority may arrive as a letter or a number. "L", "N" and "H" map to Low,
                    ' Normal and High, so "H" gives High. Any other value is read as a whole
                    ' number and cast, so "3" becomes priority 3.
                    If (Common.EkFunctions.ReadDbString(dr("priority")) = "L" OrElse Common.EkFunctions.ReadDbString(dr("priority")) = "N" OrElse Common.EkFunctions.ReadDbString(dr("priority")) = "H") Then
                        If Common.EkFunctions.ReadDbString(dr("priority")) = "L" Then
                            task.Priority = EkEnumeration.TaskPriority.Low
                        ElseIf Common.EkFunctions.ReadDbString(dr("priority")) = "H" Then
                            task.Priority = EkEnumeration.TaskPriority.High
                        Else
                            task.Priority = EkEnumeration.TaskPriority.Normal
                        End If
                    Else
                        task.Priority = CType(Common.EkFunctions.ReadDbWholeNumber(dr("priority")), EkEnumeration.TaskPriority)
                    End If
                    task.Status = Common.EkFunctions.ReadDbWholeNumber(dr("status"))
                    task.Description = Common.EkFunctions.ReadDbString(dr("description"))
                    task.State = Common.EkFunctions.ReadDbString(dr("state"))
                    task.CreatedByUserID = Common.EkFunctions.ReadDbLongNumber(dr("created_by"), 0)
                    task.LanguageID = Common.EkFunctions.ReadDbWholeNumber(dr("language_id"))
                    ' Null or whitespace-only task types become -1. Other text goes through CLng,
                    ' so non-numeric text raises an error that reaches the Catch below.
                    If Not (IsDBNull(dr(m_cstrTblTasks_ColTaskTypeID)) OrElse Trim(CStr(dr(m_cstrTblTasks_ColTaskTypeID))) = "") Then
                        task.TaskTypeID = CLng(dr(m_cstrTblTasks_ColTaskTypeID))
                    Else
                        task.TaskTypeID = -1
                    End If
                    task.ContentLanguage = Common.EkFunctions.ReadDbWholeNumber(dr("content_language"))
                    Dim dStart, dDue, dDateCreated, dDateModified As Object
                    dStart = Nothing : dDue = Nothing : dDateCreated = Nothing : dDateModified = Nothing
                    ' Each date is read only when the column is neither DBNull nor equal to
                    ' Nothing; otherwise the local stays Nothing.
                    If Not IsDBNull(dr("start_date")) AndAlso Not (dr("start_date") = Nothing) Then
                        dStart = Common.EkFunctions.ReadDbDate(dr("start_date"))
                    End If
                    If Not IsDBNull(dr("due_date")) AndAlso Not (dr("due_date") = Nothing) Then
                        dDue = Common.EkFunctions.ReadDbDate(dr("due_date"))
                    End If
                    If Not IsDBNull(dr("date_created")) AndAlso Not (dr("date_created") = Nothing) Then
                        dDateCreated = Common.EkFunctions.ReadDbDate(dr("date_created"))
                    End If
                    If Not IsDBNull(dr("date_modified")) AndAlso Not (dr("date_modified") = Nothing) Then
                        dDateModified = Common.EkFunctions.ReadDbDate(dr("date_modified"))
                    End If
                    ' Dates are stored on the task as strings, and only when they are later than
                    ' the default DateTime.
                    If (dStart > dDefaultDate) Then
                        task.StartDate = CStr(dStart)
                    End If
                    If (dDue > dDefaultDate) Then
                        task.DueDate = CStr(dDue)
                    End If
                    If (dDateCreated > dDefaultDate) Then
                        task.DateCreated = CStr(dDateCreated)
                        ' The display form uses the language from GetValidContentLanguage and the
                        ' request's user time zone.
                        task.DisplayDateCreated = EkFunctions.FormatDisplayDate(task.DateCreated, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    End If
                    If (dDateModified > dDefaultDate) Then
                        task.DateModified = CStr(dDateModified)
                        task.DisplayDateModified = EkFunctions.FormatDisplayDate(task.DateModified, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    End If
                    task.LastComment = Common.EkFunctions.ReadDbString(dr("comment_text"))
                    ' HTML is stripped only from non-empty comments, so an empty comment stays
                    ' empty without calling EkContent.
                    If (task.LastComment.Length <> 0) Then
                        task.LastComment = objContent.StripHTMLContent(task.LastComment)
                    End If
                    task.ContentTitle = Common.EkFunctions.ReadDbString(dr("content_title"))
                    ' When content_type is null, ContentType keeps whatever value the new EkTask
                    ' starts with.
                    If dr("content_type") IsNot DBNull.Value Then
                        task.ContentType = CType(Common.EkFunctions.ReadDbWholeNumber(dr("content_type")), EkEnumeration.CMSContentType)
                    End If
                    task.AssignedToUser = Common.EkFunctions.ReadDbString(dr("assignedtousername"))
                    task.CreatedByUser = Common.EkFunctions.ReadDbString(dr("createdbyusername"))
                    task.AssignedToUserGroup = Common.EkFunctions.ReadDbString(dr("assignedtogroupname"))
                    task.AssignedByUser = Common.EkFunctions.ReadDbString(dr("assignedbyusername"))
                    task.CommentDisplayName = Common.EkFunctions.ReadDbString(dr("display_name"))
                    task.CommentEmail = Common.EkFunctions.ReadDbString(dr("email"))
                    task.CommentURI = Common.EkFunctions.ReadDbString(dr("uri"))
                    task.ParentID = Common.EkFunctions.ReadDbLongNumber(dr("parentid"), 0)
                    task.FolderId = Common.EkFunctions.ReadDbLongNumber(dr("folder_id"), 0)
                    task.Language = Common.EkFunctions.ReadDbString(dr("language_name"))

                    'assign the attached file

                    file = New FileAttachment
                    ' Every task gets exactly one FileAttachment. DoesExist is false when the row
                    ' has no attachment id, so consumers should check DoesExist rather than count
                    ' the files.
                    If IsDBNull(dr("attachment_id")) Then
                        file.DoesExist = False
                    Else
                        file.DoesExist = True
                        ' ReplyID ties the attachment to the task read from this same row.
                        file.ReplyID = task.TaskID
                        file.SetID(Common.EkFunctions.ReadDbLongNumber(dr("attachment_id"), 0))
                        file.Filename = Common.EkFunctions.ReadDbString(dr("File_name"))
                        file.Filepath = Common.EkFunctions.ReadDbString(dr("File_path"))
                        file.FileSize = Common.EkFunctions.ReadDbWholeNumber(dr("file_size"))
                        file.MimeType = Common.EkFunctions.ReadDbString(dr("mime_type"))
                    End If
                    task.AddFile(file)

                    Me.Add(task)
                    task = Nothing
                End If
            End While
            ' Moves to the second result set. If it has a row, its first column (default 0)
            ' becomes RecordsAffected; if not, the earlier value stays.
            dr.NextResult()
            If (dr.Read) Then
                m_RecordsAffected = Common.EkFunctions.ReadIntegerValue(dr(0), 0)
            End If
            dr.Close()
            dr.Dispose()
            dr = Nothing

            Return
        Catch e As Exception
            ' On any failure the reader is closed and a new exception is raised with this method's
            ' tag appended to the message. Tasks added before the failure stay in the collection.
            If (Not (IsNothing(dr))) Then
                dr.Close()
                dr.Dispose()
            End If
            Throw New Exception(e.Message + " [EkTasks->IGetTasks_GetTasksCollection]")

        End Try

    End Sub 'GetTasksCollection


    '**********************************************************************************
    'Name: GetTopicReplies
    '
    'Description: Gets the collection of task replies based on the parameters set in the workarea
    '
    'Inputs
    'Input coll(object cast to datareader) - The datareader object containing the collection of tasks
    '
    'Outputs: none
    '
    '**********************************************************************************
    Private Sub GetTopicReplies(ByVal coll As Object) Implements Jallavik.Cms.DataIO.IGetTasks.GetTopicReplies
        ' Rows must arrive ordered so that all rows for one task_id sit next to each other. Rows
        ' for ids 7, 7, 9 yield task 7 with two attachment entries, then task 9 with one.
        Dim dr As IDataReader = Nothing
        Dim task As EkTask = New EkTask(m_RequestInfo)
        Dim file As New FileAttachment
        ' Zero means no group has started yet, so the first row always takes the branch that
        ' begins a new task.
        Dim lastTopicID As Long = 0
        Dim objContent As New EkContent(m_RequestInfo)
        Try
            Dim dDefaultDate As DateTime

            dr = CType(coll, IDataReader)
            While dr.Read
                ' Uses And, so both sides are evaluated. A null task_id reads as 0 and can never
                ' continue a group.
                If ((lastTopicID > 0) And (lastTopicID = Common.EkFunctions.ReadDbLongNumber(dr("task_id"), 0))) Then
                    ' A continuation row contributes only its attachment and, if still missing,
                    ' the poster's rank; the task fields come from the group's first row.
                    file = New FileAttachment

                    '*** 
                    '*** Assign File
                    '*** 

                    If IsDBNull(dr("attachment_id")) Then
                        file.DoesExist = False
                    Else
                        file.DoesExist = True
                        file.ReplyID = task.TaskID
                        file.SetID(Common.EkFunctions.ReadDbLongNumber(dr("attachment_id"), 0))
                        file.Filename = Common.EkFunctions.ReadDbString(dr("File_name"))
                        file.Filepath = Common.EkFunctions.ReadDbString(dr("File_path"))
                        file.FileSize = Common.EkFunctions.ReadDbWholeNumber(dr("file_size"))
                        file.MimeType = Common.EkFunctions.ReadDbString(dr("mime_type"))
                    End If
                    ' An entry is added for every continuation row, including ones whose DoesExist
                    ' is false.
                    task.AddFile(file)

                    '*** 
                    '*** Assign Task (User Info)
                    '*** 
                    If ((task.UserInfo.Rank.ID = 0) AndAlso (Not (IsDBNull(dr("user_rank_id"))))) Then
                        task.UserInfo.Rank.SetID(Common.EkFunctions.ReadDbLongNumber(dr("user_rank_id"), 0))
                        task.UserInfo.Rank.Name = Common.EkFunctions.ReadDbString(dr("rank_name"))
                        task.UserInfo.Rank.IconImage = Common.EkFunctions.ReadDbString(dr("icon_image"))
                    End If

                    '*** 
                    '*** End Assign UserInfo
                    '*** 
                Else
                    '*** 
                    '*** Assign Task (Add to collection)
                    '*** 

                    Add(task)
                    ' The previous group's task has already been added, so a fresh task is started
                    ' for the new id.
                    task = Nothing
                    task = New EkTask(m_RequestInfo)
                    task.TaskID = Common.EkFunctions.ReadDbLongNumber(dr("task_id"), 0)
                    ' Remembering the id lets the next rows with the same task_id be folded into
                    ' this task.
                    lastTopicID = task.TaskID
                    task.TaskTitle = Common.EkFunctions.ReadDbString(dr("task_title"))
                    task.AssignedToUserID = Common.EkFunctions.ReadDbLongNumber(dr("assigned_to_user_id"), -1)
                    task.AssignToUserGroupID = Common.EkFunctions.ReadDbLongNumber(dr("assigned_to_usergroup_id"), -1)
                    task.AssignedByUserID = Common.EkFunctions.ReadDbLongNumber(dr("assigned_by_user_id"), -1)
                    task.ContentID = Common.EkFunctions.ReadDbLongNumber(dr("content_id"), -1)
                    ' Unlike GetTasksCollection, priority is read only as a number here, with no
                    ' letter mapping.
                    task.Priority = CType(Common.EkFunctions.ReadDbWholeNumber(dr("priority")), EkEnumeration.TaskPriority)
                    task.Status = Common.EkFunctions.ReadDbWholeNumber(dr("status"))
                    task.Description = Common.EkFunctions.ReadDbString(dr("description"))
                    task.State = Common.EkFunctions.ReadDbString(dr("state"))
                    task.CreatedByUserID = Common.EkFunctions.ReadDbLongNumber(dr("created_by"), 0)
                    task.LanguageID = Common.EkFunctions.ReadDbWholeNumber(dr("language_id"))
                    ' If reading current_reply_count raises an error, for example because the
                    ' column is absent, the count becomes 0 instead of failing the whole read.
                    Try
                        task.CurrentReplyCount = Common.EkFunctions.ReadDbWholeNumber(dr("current_reply_count"))
                    Catch
                        task.CurrentReplyCount = 0
                    End Try
                    If Not (IsDBNull(dr(m_cstrTblTasks_ColTaskTypeID)) OrElse Trim(CStr(dr(m_cstrTblTasks_ColTaskTypeID))) = "") Then
                        task.TaskTypeID = CLng(dr(m_cstrTblTasks_ColTaskTypeID))
                    Else
                        task.TaskTypeID = -1
                    End If
                    task.ContentLanguage = Common.EkFunctions.ReadDbWholeNumber(dr("content_language"))
                    Dim dStart, dDue, dDateCreated, dDateModified As Object
                    dStart = Nothing : dDue = Nothing : dDateCreated = Nothing : dDateModified = Nothing
                    ' These columns carry a _date suffix, and a blank string counts as missing
                    ' just like DBNull.
                    If Not IsDBNull(dr("start_date_date")) AndAlso Not (dr("start_date_date") = "") Then
                        dStart = Common.EkFunctions.ReadDbDate(dr("start_date_date"))
                    End If
                    If Not IsDBNull(dr("due_date_date")) AndAlso Not (dr("due_date_date") = "") Then
                        dDue = Common.EkFunctions.ReadDbDate(dr("due_date_date"))
                    End If
                    If Not IsDBNull(dr("date_created_date")) AndAlso Not (dr("date_created_date") = "") Then
                        dDateCreated = Common.EkFunctions.ReadDbDate(dr("date_created_date"))
                    End If
                    If Not IsDBNull(dr("date_modified_date")) AndAlso Not (dr("date_modified_date") = "") Then
                        dDateModified = Common.EkFunctions.ReadDbDate(dr("date_modified_date"))
                    End If
                    If (dStart > dDefaultDate) Then
                        task.StartDate = CStr(dStart)
                    End If
                    If (dDue > dDefaultDate) Then
                        task.DueDate = CStr(dDue)
                    End If
                    If (dDateCreated > dDefaultDate) Then
                        task.DateCreated = CStr(dDateCreated)
                        task.DisplayDateCreated = EkFunctions.FormatDisplayDate(task.DateCreated, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    End If
                    If (dDateModified > dDefaultDate) Then
                        task.DateModified = CStr(dDateModified)
                        task.DisplayDateModified = EkFunctions.FormatDisplayDate(task.DateModified, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    End If
                    task.CommentDisplayName = Common.EkFunctions.ReadDbString(dr("display_name"))
                    task.CommentEmail = Common.EkFunctions.ReadDbString(dr("email"))
                    task.CommentURI = Common.EkFunctions.ReadDbString(dr("uri"))
                    task.ParentID = Common.EkFunctions.ReadDbLongNumber(dr("parentid"), 0)

                    '*** 
                    '*** Assign UserInfo
                    '*** 
                    If (Not (IsDBNull(dr("user_id")))) Then
                        task.UserInfo = New Jallavik.Cms.UserData()
                        task.UserInfo.Id = Common.EkFunctions.ReadDbLongNumber(dr("created_by"), 0)
                        task.UserInfo.Username = Common.EkFunctions.ReadDbString(dr("user_name"))
                        task.UserInfo.Signature = Common.EkFunctions.ReadDbString(dr("signature"))
                        ' The account creation date is formatted straight from the column, with
                        ' the same language and time zone rules as the task dates.
                        task.UserInfo.DateCreated = EkFunctions.FormatDisplayDate(dr("user_date_created"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                        If Not (IsDBNull(dr("accepted_terms"))) Then
                            task.UserInfo.AcceptedTerms = CBool(dr("accepted_terms"))
                        Else
                            task.UserInfo.AcceptedTerms = False
                        End If
                        task.UserInfo.DisplayName = Common.EkFunctions.ReadDbString(dr("user_display_name"))
                        ' A new rank starts with ID 0, and the continuation check above relies on
                        ' that to know whether a rank still needs filling.
                        task.UserInfo.Rank = New Jallavik.Cms.UserRank()
                        ' Any error while reading the rank columns is swallowed, leaving the rank
                        ' empty rather than stopping the read.
                        Try
                            If (Not (IsDBNull(dr("user_rank_id")))) Then
                                task.UserInfo.Rank.SetID(Common.EkFunctions.ReadDbLongNumber(dr("user_rank_id"), 0))
                                task.UserInfo.Rank.Name = Common.EkFunctions.ReadDbString(dr("rank_name"))
                                task.UserInfo.Rank.IconImage = Common.EkFunctions.ReadDbString(dr("icon_image"))
                            End If
                        Catch
                        End Try

                        If (IsDBNull(dr("avatar"))) Then
                            task.UserInfo.Avatar = ""
                        Else
                            task.UserInfo.Avatar = Common.EkFunctions.ReadDbString(dr("avatar"))
                        End If

                        ' The post count is stored on the rank object, with null read as 0.
                        If (IsDBNull(dr("num_posts"))) Then
                            task.UserInfo.Rank.Posts = 0
                        Else
                            task.UserInfo.Rank.Posts = Convert.ToInt32(dr("num_posts"))
                        End If
                    End If
                    file = New FileAttachment
                    If IsDBNull(dr("attachment_id")) Then
                        file.DoesExist = False
                    Else
                        file.DoesExist = True
                        file.ReplyID = task.TaskID
                        file.SetID(Common.EkFunctions.ReadDbLongNumber(dr("attachment_id"), 0))
                        file.Filename = Common.EkFunctions.ReadDbString(dr("File_name"))
                        file.Filepath = Common.EkFunctions.ReadDbString(dr("File_path"))
                        file.FileSize = Common.EkFunctions.ReadDbWholeNumber(dr("file_size"))
                        file.MimeType = Common.EkFunctions.ReadDbString(dr("mime_type"))
                    End If
                    task.AddFile(file)
                    '*** 
                    '*** End Assign Task (Add to collection)
                    '*** 
                End If
            End While
            ' The else branch adds a group only when the next id appears, so the last group has to
            ' be added here once the rows run out.
            If (lastTopicID > 0) Then
                Add(task)
                task = Nothing
            End If

            dr.Close()
            dr.Dispose()
            dr = Nothing

            Return
        Catch e As Exception
            If (Not (IsNothing(dr))) Then
                dr.Close()
                dr.Dispose()
            End If
            Throw New Exception(e.Message + " [EkTasks->IGetTasks_GetTasksCollection]")

        Finally
            ' Runs on success and on failure, closing and disposing the passed object through late
            ' binding after the reader handling above.
            If (Not (IsNothing(coll))) Then
                coll.Close()
                coll.Dispose()
            End If

        End Try

    End Sub 'GetTopicReplies
End Class 'EkTasks
