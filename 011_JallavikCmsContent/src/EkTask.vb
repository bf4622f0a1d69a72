Imports System.Text
Imports System.ComponentModel
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Extensibility
Imports Jallavik.Cms.Extensibility.Content
Imports Jallavik.Cms.ObjectFactory
Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
''' Represents one workflow task, blog comment or forum topic reply, and carries it through
''' creation, update, deletion and changes of state or assignee in the tasks table. Each public
''' operation builds its data-access and content helpers from the request information given to the
''' constructor. It then checks the caller's rights and lets EkModuleRW run the insert or update
''' that the two serialize methods fill in. After the write it adds history rows through
''' EkTaskHistory, sends notices or emails, and raises blog, forum or task strategy events. AddTask,
''' UpdateTask and DeleteTasksV2 may switch the language on this object and on the shared request
''' information for one call, and set it back in Finally. Permission checks go through
''' bTaskPermission, which compares the caller with the stored copy of the task.
''' </summary>
Public Class EkTask
    Inherits TaskData
    Implements ISerializeData

#Region "Members"

    ''' <summary>
    ''' Page URL of the blog post a comment belongs to. When it or HostURL is empty, AddTask and
    ''' UpdateTask build it from the folder's template file, and ConvertToComment hands it to
    ''' strategies as the comment's URI.
    ''' </summary>
    Private m_surlpath As String = ""
    ''' <summary>
    ''' Host for comment links. It is filled from the folder's production domain and, if that is
    ''' empty too, from the request's host URL.
    ''' </summary>
    Private m_hosturl As String = ""
    Private m_groupId As Long = -1
    Dim m_groupParameter As String = ""
    ''' <summary>
    ''' Compared with AssignedByUserID in SendEmailOnOperateTask. When they match, the assigner is
    ''' loaded with the second GetUserByID flag set to True; any other assigner is loaded with it
    ''' False.
    ''' </summary>
    Public Const InternalAdmin As Long = 18611864
    ''' <summary>
    ''' Passed as the third id to GetTaskIDs in the calls where no third filter applies.
    ''' </summary>
    Private Const Initial_Numeric As Integer = -1
    ''' <summary>
    ''' Request context from the constructor. Every helper object is built from it. AddTask,
    ''' UpdateTask, DeleteTasksV2 and SerializeUpdateSqlData change its ContentLanguage for part of
    ''' a call and then set it back, so helpers created in between read the switched language.
    ''' </summary>
    Dim m_RequestInfo As EkRequestInformation = Nothing ' request information object
    ''' <summary>
    ''' Caller id copied from the request at construction. It is the actor written into most history
    ''' rows and the identity that bTaskPermission tests.
    ''' </summary>
    Dim m_iCallerId As Long = 0
    Dim Site As String = ""
    Dim m_strXmlPath As String = ""
    Private Const m_cstrTaskTypeSetTo As String = " Task Type is set during "
    ''' <summary>
    ''' Title written into the task-type history row when TaskTypeID is zero or negative.
    ''' </summary>
    Private Const m_cstrUnassignedTaskType As String = "[Not Specified]"
    Private Const m_cstrTblTasks_ColTaskTypeID = "task_type_id"
    Private Const m_cstrTblTasks_ColDisplayName = "display_name"
    Private Const m_cstrTblTasks_ColEmail = "email"
    Private Const m_cstrTblTasks_ColURI = "uri"
    Private Const m_cstrTblTasks_ColParentID = "parentid"
    ''' <summary>
    ''' Key used to read the title out of the row that GetTaskTypeByID returns.
    ''' </summary>
    Private Const m_cstrTblTaskType_ColTaskTypeTitle = "task_type_title"

    ''' <summary>
    ''' Created only the first time a permission message is needed, then reused by later checks on
    ''' this instance.
    ''' </summary>
    Private m_refMsg As EkMessageHelper = Nothing
    ''' <summary>
    ''' Attachments for a forum post. The request constructor starts it as an empty array, GetPost
    ''' fills it from storage and AddFile grows it.
    ''' </summary>
    Private m_aFiles As FileAttachment() = Nothing

    ''' <summary>
    ''' Written to current_reply_count only when a topic reply is inserted.
    ''' </summary>
    Public CurrentReplyCount As Integer = 0

    Public Property URLpath() As String
        Get
            Return m_surlpath
        End Get
        Set(ByVal Value As String)
            m_surlpath = Value
        End Set
    End Property

    Public Property HostURL() As String
        Get
            Return m_hosturl
        End Get
        Set(ByVal Value As String)
            m_hosturl = Value
        End Set
    End Property

    Public Property FileAttachments() As FileAttachment()
        Get
            Return (m_aFiles)
        End Get
        Set(ByVal value As FileAttachment())
            m_aFiles = value
        End Set
    End Property

    Public Property GroupID() As Long
        Get
            Return m_groupId
        End Get
        Set(ByVal Value As Long)
            m_groupId = Value
        End Set
    End Property
    Public Property GroupParameter() As String
        Get
            Return m_groupParameter
        End Get
        Set(ByVal Value As String)
            m_groupParameter = Value
        End Set
    End Property

#End Region


#Region "Compatibility"

    ''' <summary>
    ''' Copies each listed task field from srcTask onto this instance's base data. After DeleteTasks
    ''' calls it, this object describes the task being deleted rather than what it held before.
    ''' Fields that are not listed, such as ParentID, FolderId, ImpersonateUser and the comment
    ''' name, email and URI, keep their old values.
    ''' </summary>
    Private Sub Interrogate(ByVal srcTask As EkTask)
        MyBase.AssignedByUser = srcTask.AssignedByUser
        MyBase.AssignedByUserID = srcTask.AssignedByUserID
        MyBase.AssignedToUser = srcTask.AssignedToUser
        MyBase.AssignedToUserGroup = srcTask.AssignedToUserGroup
        MyBase.AssignedToUserID = srcTask.AssignedToUserID
        MyBase.AssignToUserGroupID = srcTask.AssignToUserGroupID
        MyBase.ContentID = srcTask.ContentID
        MyBase.ContentTitle = srcTask.ContentTitle
        MyBase.DateCreated = srcTask.DateCreated
        MyBase.DateModified = srcTask.DateModified
        MyBase.Description = srcTask.Description
        MyBase.DisplayDateCreated = srcTask.DisplayDateCreated
        MyBase.DisplayDateModified = srcTask.DisplayDateModified
        MyBase.DueDate = srcTask.DueDate
        MyBase.LastComment = srcTask.LastComment
        MyBase.Priority = srcTask.Priority
        MyBase.StartDate = srcTask.StartDate
        MyBase.State = srcTask.State
        MyBase.Status = srcTask.Status
        MyBase.TaskID = srcTask.TaskID
        MyBase.TaskTitle = srcTask.TaskTitle
        MyBase.CreatedByUserID = srcTask.CreatedByUserID
        MyBase.CreatedByUser = srcTask.CreatedByUser
        MyBase.LanguageID = srcTask.LanguageID
        MyBase.Language = srcTask.Language
        MyBase.ContentLanguage = srcTask.ContentLanguage
        MyBase.ContentType = srcTask.ContentType
        MyBase.TaskTypeID = srcTask.TaskTypeID
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Leaves m_RequestInfo unset, so every member that reads the request information needs an
        ' instance built with the request constructor.
        MyBase.New()
    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="ReqInfo"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ReqInfo As EkRequestInformation)
        ' The request information is validated before any field is read from it. The assignments
        ' that follow give every id the -1 "not set" value that the add and update serializers
        ' test for.
        m_RequestInfo = ReqInfo
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        Me.Site = m_RequestInfo.SitePath
        m_strXmlPath = m_RequestInfo.XmlPath
        MyBase.TaskTitle = ""
        MyBase.AssignedToUserID = -1
        MyBase.AssignToUserGroupID = -1
        MyBase.AssignedByUserID = -1
        MyBase.State = TaskState.NotStarted
        MyBase.ContentID = -1
        MyBase.Status = 0
        MyBase.Priority = EkEnumeration.TaskPriority.Normal
        MyBase.Description = ""
        MyBase.TaskID = -1
        MyBase.DateCreated = ""
        MyBase.DueDate = ""
        MyBase.DateCreated = ""
        MyBase.DisplayDateCreated = ""
        MyBase.DateModified = ""
        MyBase.DisplayDateModified = ""
        MyBase.CreatedByUserID = -1
        MyBase.CreatedByUser = ""
        ' Task language and content language both start as the request's content language. AddTask
        ' and UpdateTask can override them for one call.
        MyBase.LanguageID = m_RequestInfo.ContentLanguage
        MyBase.Language = ""
        MyBase.ContentLanguage = m_RequestInfo.ContentLanguage
        MyBase.ContentType = EkEnumeration.CMSContentType.Content
        MyBase.TaskTypeID = -1
        MyBase.UserInfo = New UserData()

        ' A zero-length array, so callers can read FileAttachments.Length without testing for
        ' Nothing.
        m_aFiles = New FileAttachment(-1) {}

    End Sub

    ''' <summary>
    ''' Chooses the language used to format dates. It returns the request's content language unless
    ''' that is -1, in which case it returns the site default. For example, ContentLanguage -1 with
    ''' default 2 gives 2, and ContentLanguage 3 gives 3.
    ''' </summary>
    Friend Function GetValidContentLanguage() As Integer
        Dim iReturnLanguage As Integer = m_RequestInfo.DefaultContentLanguage
        If m_RequestInfo.ContentLanguage <> -1 Then
            iReturnLanguage = m_RequestInfo.ContentLanguage
        End If

        GetValidContentLanguage = iReturnLanguage
    End Function

    ''' <summary>
    ''' add task
    ''' </summary>
    ''' <returns>task id</returns>
    ''' <remarks></remarks>
    Public Function AddTask() As Boolean
        ' Zero keeps the current language; the overload switches languages only for a non-zero id.
        Return ((Me.AddTask(0)))
    End Function
    ''' <summary>
    ''' Inserts this task and records its creation. A non-zero LangID replaces the task, content and
    ''' request language for the whole call, and Finally restores the saved values whether the
    ''' insert succeeds or throws. The return value is the result of the last history or email step
    ''' that ran.
    ''' </summary>
    Public Function AddTask(ByVal LangID As Integer) As Boolean
        Dim oSContent As EkContent, iSavedLanguage As Integer, iSavedContLanguage As Integer, iSaveCL As Integer
        Dim objDA As EkModuleRW
        Dim objTaskHistory As EkTaskHistory
        Dim objRequestCallerId As Long = m_iCallerId
        Try
            If (LangID <> 0) Then
                iSavedLanguage = MyBase.LanguageID
                iSavedContLanguage = MyBase.ContentLanguage
                iSaveCL = m_RequestInfo.ContentLanguage
                MyBase.LanguageID = LangID
                MyBase.ContentLanguage = LangID
                ' The request's language is switched as well, so every helper built below,
                ' including the content and history objects, reads LangID.
                m_RequestInfo.ContentLanguage = LangID
            End If

            ' An impersonated add skips the login check and records the assigner, not the caller,
            ' as the actor of every history row below.
            If (MyBase.ImpersonateUser = True) Then
                objRequestCallerId = MyBase.AssignedByUserID
            Else
                oSContent = New EkContent(m_RequestInfo)
                ' Without impersonation, only a logged-in caller may add a task.
                If Not (oSContent.IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
                End If
            End If

            objDA = New EkModuleRW(m_RequestInfo)
            ' The new id comes from GetTableMaxID before the insert, so TaskID is already set when
            ' SerializeAddSqlData and the history rows read it.
            MyBase.TaskID = objDA.GetTableMaxID("tasks", 1)

            ' A content id of 0 is stored as -1, the "no content" value that makes the serializer
            ' leave out content_id and store a null content_language.
            If (MyBase.ContentID = 0) Then
                MyBase.ContentID = -1
            End If
            ' EkModuleRW calls back into SerializeAddSqlData to build the insert. That call may
            ' change AssignedByUserID, CreatedByUserID, Description and CommentDisplayName on this
            ' object before the steps below read them.
            objDA.AddSerializeData(Me)

            ' A pending forum reply that has a content title saves its attachments and goes to the
            ' moderators with "add". A reply already in Comment state is published at once:
            ' attachments, rank, watcher notices, board statistics and the topic's last-edit
            ' record are all updated.
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply AndAlso MyBase.State = TaskState.Pending AndAlso MyBase.ContentTitle <> "") Then
                oSContent = New EkContent(m_RequestInfo)
                oSContent.UpdateFileAttachments(Me)
                oSContent.NotifyModerators(Me, "add")
            ElseIf (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply AndAlso MyBase.State = TaskState.Comment) Then
                oSContent = New EkContent(m_RequestInfo)
                oSContent.UpdateFileAttachments(Me)
                ' Rank is left alone when the display name is "anonymous" in any letter case.
                If (MyBase.CommentDisplayName.ToLower() <> "anonymous") Then
                    oSContent.RecalculateRank(MyBase.CreatedByUserID, MyBase.ContentID)
                End If
                oSContent.NotifyWatchUsersforPost(Me)
                oSContent.UpdateBoardStats(MyBase.ContentID)
                objDA.UpdateLastEditForTopic(MyBase.ContentID, MyBase.ContentLanguage)
                ' A ParentID of -2 suppresses the after-add forum event. The serializer stores -2
                ' as parent 0 in the row, but this object still holds -2 here.
                If ((MyBase.ParentID <> -2)) Then
                    OnAfterAddTopicReply(Me)
                End If
            ElseIf (MyBase.TaskTypeID = EkEnumeration.TaskType.BlogPostComment) Then
                oSContent = New EkContent(m_RequestInfo)
                Dim strSContentTitle As String = oSContent.GetContentTitle(MyBase.ContentID)
                ' When either the URL or the host is missing, both are rebuilt from the folder.
                ' For SitePath "site/", template "blog.aspx", ContentID 42 and a non-default
                ' language 3, URLpath becomes "site/blog.aspx?id=42&langType=3". A template that
                ' already holds "?" gets "&id=42" instead, and the default language adds no
                ' langType.
                If (Me.URLpath = "" Or Me.HostURL = "") Then
                    Dim objFolderData As FolderData = Nothing
                    objFolderData = oSContent.GetFolderById(oSContent.GetFolderIdForContentId(MyBase.ContentID))
                    Me.URLpath = m_RequestInfo.SitePath & objFolderData.TemplateFileName
                    Me.URLpath = Me.URLpath & IIf(objFolderData.TemplateFileName.IndexOf("?") > -1, "&id=" & MyBase.ContentID.ToString(), "?id=" & MyBase.ContentID.ToString())
                    Me.URLpath = Me.URLpath & IIf(MyBase.ContentLanguage = m_RequestInfo.DefaultContentLanguage, "", "&langType=" & MyBase.ContentLanguage.ToString())
                    ' The host falls back first to the folder's production domain, then to the
                    ' request's host URL.
                    If (Me.HostURL = "") Then
                        Me.HostURL = objFolderData.DomainProduction
                    End If
                    If (Me.HostURL = "") Then
                        Me.HostURL = m_RequestInfo.HostUrl
                    End If
                End If
                ' The stored content title fills ContentTitle only when the caller left it empty.
                If (MyBase.ContentTitle = "") Then
                    MyBase.ContentTitle = strSContentTitle
                End If
                ' Watchers are told only about comments already in Comment state. A pending
                ' comment is announced later, by the UpdateTask call that moves it into Comment.
                If (MyBase.State = TaskState.Comment) Then
                    oSContent.NotifyWatchUsersforComment(Me)
                End If

                ' Blog strategies see every blog comment that is added, pending or not, with no
                ' transaction passed.
                OnAfterAddBlogComment(Me, Nothing)
            End If

            objTaskHistory = New EkTaskHistory(m_RequestInfo)
            ' The TaskCreated row is always written first. The rows after it record each
            ' non-default field as though it had been changed, all with objRequestCallerId as
            ' actor.
            objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.TaskCreated, 0, "")
            AddTask = objTaskHistory.AddTaskHistory()

            ' At most one assignment row is written. A user other than the assigner comes first;
            ' otherwise a group id other than -1 and 0; otherwise group 0, recorded as assigned to
            ' all authors. A task that is self-assigned and has no group writes no assignment row.
            If Not MyBase.AssignedByUserID = MyBase.AssignedToUserID And Not MyBase.AssignedToUserID = -1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ReassignedToUser, MyBase.AssignedToUserID, "")
                AddTask = objTaskHistory.AddTaskHistory()
            ElseIf Not MyBase.AssignToUserGroupID = -1 And Not MyBase.AssignToUserGroupID = 0 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ReassignedToUser, MyBase.AssignToUserGroupID, "Group")
                AddTask = objTaskHistory.AddTaskHistory()
            ElseIf MyBase.AssignToUserGroupID = 0 And Not MyBase.AssignToUserGroupID = -1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.AssignedToAllAuthors, MyBase.AssignToUserGroupID, "Task Assigned to All Authors")
                AddTask = objTaskHistory.AddTaskHistory()
            End If
            ' A task tied to content records the content here and its language further down.
            If MyBase.ContentID <> -1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ContentAssignedToContent, MyBase.ContentID, MyBase.LanguageID)
                AddTask = objTaskHistory.AddTaskHistory()
            End If
            If MyBase.StartDate <> "" Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.StartDateChanged, 0, "Date Set to " & MyBase.StartDate)
                AddTask = objTaskHistory.AddTaskHistory()
            End If
            If MyBase.DueDate <> "" Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.DueDateChanged, 0, "Date Set to " & MyBase.DueDate)
                AddTask = objTaskHistory.AddTaskHistory()
            End If
            ' Normal is the priority set by the constructor, so only Low or High adds a priority
            ' row.
            If Not MyBase.Priority = EkEnumeration.TaskPriority.Normal Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.PriorityChanged, CType(MyBase.Priority, Integer), "")
                AddTask = objTaskHistory.AddTaskHistory()
            End If
            If MyBase.ContentID <> -1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ContentLanguageChanged, MyBase.LanguageID, "")
                AddTask = objTaskHistory.AddTaskHistory()
            End If
            ' Every language id other than 1 also gets a language row, even when the task has no
            ' content.
            If MyBase.LanguageID <> 1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.LanguageChanged, MyBase.LanguageID, "")
                AddTask = objTaskHistory.AddTaskHistory()
            End If
            If MyBase.TaskTitle <> "" Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.TaskNameChanged, 0, MyBase.TaskTitle)
                AddTask = objTaskHistory.AddTaskHistory()
            End If

            Dim strTaskTypeName As String
            ' Task types above zero take their title from the task-type table; any other value is
            ' shown as "[Not Specified]". A type row is written on every add, including untyped
            ' tasks.
            If 0 < MyBase.TaskTypeID Then
                Dim objTaskTypes As EkTaskType = New EkTaskType(m_RequestInfo)
                strTaskTypeName = objTaskTypes.GetTaskTypeByID(MyBase.TaskTypeID)(m_cstrTblTaskType_ColTaskTypeTitle)
            Else
                strTaskTypeName = m_cstrUnassignedTaskType
            End If
            objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ChangedTaskType, MyBase.TaskTypeID, strTaskTypeName)
            AddTask = objTaskHistory.AddTaskHistory()

            ' Email goes only to tasks that are neither blog comments nor topic replies and are
            ' not pending. AddTask passes isAdd False, which selects the "assigned to you"
            ' subject, and the send result becomes the return value.
            If MyBase.TaskTypeID <> EkEnumeration.TaskType.BlogPostComment And MyBase.TaskTypeID <> EkEnumeration.TaskType.TopicReply AndAlso MyBase.State <> TaskState.Pending Then
                AddTask = SendEmailOnOperateTask(MyBase.TaskID, False, -1)
            End If
            Return AddTask
        Catch ex As Exception
            ' Errors are passed to EkException; the Finally block below still restores the
            ' languages.
            EkException.ThrowException(ex)
        Finally
            oSContent = Nothing
            objDA = Nothing
            objTaskHistory = Nothing
            ' Languages are restored only when this call switched them, because the saved locals
            ' hold nothing useful when LangID is 0.
            If (LangID <> 0) Then
                MyBase.LanguageID = iSavedLanguage
                MyBase.ContentLanguage = iSavedContLanguage
                m_RequestInfo.ContentLanguage = iSaveCL
            End If
        End Try

    End Function

    ''' <summary>
    ''' Changes the view count of the discussion topic named by this task's ContentID, passing
    ''' increment through unchanged. The attributes hide the member from editors, property grids and
    ''' data binding.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Browsable(False)> _
    <Bindable(False)> _
    Public Function UpdateDiscussionTopicViews(ByVal increment As Boolean)
        Try
            Dim content As New EkContent(m_RequestInfo)
            content.UpdateDiscussionTopicViews(Me.ContentID, increment)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' update task
    ''' </summary>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function UpdateTask() As Boolean
        Return ((Me.UpdateTask(0)))
    End Function
    ''' <summary>
    ''' Saves this task over its stored row and logs each difference. The stored copy is read first
    ''' and drives the permission check, the history diff and the old group id passed to the email
    ''' step, so it must be loaded before UpdateSerializeData overwrites the row. LangID works as it
    ''' does in AddTask.
    ''' </summary>
    Public Function UpdateTask(ByVal LangID As Integer) As Boolean
        Dim iSavedLanguage As Integer, iSavedContLanguage As Integer, iSaveCL As Integer
        Dim currenttask As EkTask
        Dim objTaskHistory As EkTaskHistory
        Dim objRequestCallerId As Long = m_iCallerId
        Dim strStateDisplayName As String
        Dim blnAddReactionNotification As Boolean = False
        Try
            If (LangID <> 0) Then
                iSavedLanguage = MyBase.LanguageID
                iSavedContLanguage = MyBase.ContentLanguage
                iSaveCL = m_RequestInfo.ContentLanguage
                MyBase.LanguageID = LangID
                MyBase.ContentLanguage = LangID
                m_RequestInfo.ContentLanguage = LangID
            End If

            ' The lookup uses the TaskID already on this object, so that id must be set before
            ' UpdateTask is called.
            currenttask = Me.GetTaskByID(MyBase.TaskID)
            ' Blog strategies get their before-update call before the permission check and before
            ' any write, with no transaction passed.
            If MyBase.TaskTypeID = EkEnumeration.TaskType.BlogPostComment AndAlso MyBase.State = TaskState.Comment Then
                OnBeforeUpdateBlogComment(Me, Nothing)
            End If

            If Not currenttask Is Nothing Then
                If Not Me.bTaskPermission(currenttask) Then
                    UpdateTask = True
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
                End If
            Else
                ' A task that cannot be found ends the update here.
                EkException.ThrowException(New Exception("The Task Does Not Exist In The System."))
            End If
            ' The stored group id is kept for SendEmailOnOperateTask, which compares it with the
            ' current assignment to decide whether to mail.
            Dim AssignToUserGroupID As Long = currenttask.AssignToUserGroupID
            Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)
            'Add a forum start Reaction Notification 
            If MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply AndAlso MyBase.ParentID < 0 Then
                If MyBase.State = TaskState.Comment Then
                    blnAddReactionNotification = True
                End If
                'Update white-out value to normal value
                If (MyBase.ParentID <> -2) Then
                    If MyBase.ParentID = -1 Then
                        MyBase.ParentID = 0
                    Else
                        MyBase.ParentID = MyBase.ParentID * -1
                    End If
                End If
            End If

            ' EkModuleRW calls back into SerializeUpdateSqlData to build the update statement from
            ' this object.
            objDA.UpdateSerializeData(Me)

            ' Attachments are saved on every reply update except one that moves a reply from
            ' Pending in storage into Comment.
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply) AndAlso (Not ((currenttask.State = TaskState.Pending) And (MyBase.State = TaskState.Comment))) Then
                Dim siteapi As EkContent = New EkContent(m_RequestInfo)
                siteapi.UpdateFileAttachments(Me)
            End If
            ' Every reply update recalculates rank and board statistics. A reply that is still
            ' pending also saves its attachments and goes to the moderators with "update".
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply) Then
                Dim content As New EkContent(m_RequestInfo)
                content.RecalculateRank(MyBase.CreatedByUserID, MyBase.ContentID)
                content.UpdateBoardStats(MyBase.ContentID)
                If blnAddReactionNotification Then
                    content.NotifyWatchUsersforPost(Me)
                End If
                If (MyBase.State = TaskState.Pending) Then
                    content.UpdateFileAttachments(Me)
                    content.NotifyModerators(Me, "update")
                End If
            ElseIf (MyBase.TaskTypeID = EkEnumeration.TaskType.BlogPostComment AndAlso MyBase.State = TaskState.Comment) AndAlso (currenttask.State <> MyBase.State) Then
                Dim content As New EkContent(m_RequestInfo)
                If (Me.URLpath = "" Or Me.HostURL = "") Then
                    Dim objFolderData As FolderData = Nothing
                    objFolderData = content.GetFolderById(content.GetFolderIdForContentId(MyBase.ContentID))
                    Me.URLpath = m_RequestInfo.SitePath & objFolderData.TemplateFileName
                    Me.URLpath = Me.URLpath & IIf(objFolderData.TemplateFileName.IndexOf("?") > -1, "&id=" & MyBase.ContentID.ToString(), "?id=" & MyBase.ContentID.ToString())
                    Me.URLpath = Me.URLpath & IIf(MyBase.ContentLanguage = m_RequestInfo.DefaultContentLanguage, "", "&langType=" & MyBase.ContentLanguage.ToString())
                    If (Me.HostURL = "") Then
                        Me.HostURL = objFolderData.DomainProduction
                    End If
                    If (Me.HostURL = "") Then
                        Me.HostURL = m_RequestInfo.HostUrl
                    End If
                End If
                content.NotifyWatchUsersforComment(Me)
            End If

            objTaskHistory = New EkTaskHistory(m_RequestInfo)
            ' Unlike AddTask, each row here is written only when the field differs from the stored
            ' copy, and every row names the caller as actor.
            If currenttask.State <> MyBase.State Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ChangedTaskState, CType(MyBase.State, Long), "")
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            ' The assignment rows follow the same order as in AddTask, but each one also needs the
            ' value to differ from the stored assignment.
            If Not currenttask.AssignedToUserID = MyBase.AssignedToUserID And Not MyBase.AssignedToUserID = -1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ReassignedToUser, MyBase.AssignedToUserID, "")
                UpdateTask = objTaskHistory.AddTaskHistory()
            ElseIf Not currenttask.AssignToUserGroupID = MyBase.AssignToUserGroupID And Not MyBase.AssignToUserGroupID = -1 And Not MyBase.AssignToUserGroupID = 0 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ReassignedToUser, MyBase.AssignToUserGroupID, "Group")
                UpdateTask = objTaskHistory.AddTaskHistory()
            ElseIf MyBase.AssignToUserGroupID = 0 And Not MyBase.AssignToUserGroupID = -1 And Not currenttask.AssignToUserGroupID = MyBase.AssignToUserGroupID Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.AssignedToAllAuthors, MyBase.AssignToUserGroupID, "Task Assigned to All Authors")
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            If Not currenttask.ContentID = MyBase.ContentID And Not MyBase.ContentID = -1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ContentAssignedToContent, MyBase.ContentID, MyBase.LanguageID)
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            Dim strCurDate As String

            ' Both dates are formatted in the request's valid content language and the user's time
            ' zone before they are compared. Two strings that format to the same display text
            ' therefore log nothing.
            strCurDate = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(currenttask.StartDate, Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
            strStateDisplayName = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(MyBase.StartDate, Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
            If Not strCurDate = strStateDisplayName Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.StartDateChanged, 0, "Date Set to " & MyBase.StartDate)
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If

            ' The due date is compared the same way, reusing strCurDate and strStateDisplayName.
            strCurDate = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(currenttask.DueDate, Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
            strStateDisplayName = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(MyBase.DueDate, Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
            If Not strCurDate = strStateDisplayName Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.DueDateChanged, 0, "Date Set to " & MyBase.DueDate)
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            If Not currenttask.Priority = MyBase.Priority Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.PriorityChanged, CType(MyBase.Priority, Integer), "")
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            ' One language change can write two rows: a content-language row when the task has
            ' content, and a language row when the new id is not 1.
            If Not currenttask.LanguageID = MyBase.LanguageID And Not MyBase.ContentID = -1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ContentLanguageChanged, MyBase.LanguageID, "")
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            If Not currenttask.LanguageID = MyBase.LanguageID And Not MyBase.LanguageID = 1 Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.LanguageChanged, MyBase.LanguageID, "")
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            If currenttask.TaskTitle <> MyBase.TaskTitle Then
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.TaskNameChanged, 0, MyBase.TaskTitle)
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If
            ' The type row is written only when the type changed, with the title found as in
            ' AddTask.
            If currenttask.TaskTypeID <> MyBase.TaskTypeID Then
                If 0 < MyBase.TaskTypeID Then
                    Dim objTaskTypes As EkTaskType = New EkTaskType(m_RequestInfo)
                    strStateDisplayName = objTaskTypes.GetTaskTypeByID(MyBase.TaskTypeID)(m_cstrTblTaskType_ColTaskTypeTitle)
                Else
                    strStateDisplayName = m_cstrUnassignedTaskType
                End If
                objTaskHistory.MakeHistoryObject(MyBase.TaskID, objRequestCallerId, TaskHistoryType.ChangedTaskType, MyBase.TaskTypeID, strStateDisplayName)
                UpdateTask = objTaskHistory.AddTaskHistory()
            End If

            ' Passing True selects the "updated" subject. It also makes most sends depend on the
            ' stored group id differing from the current assignee or group id.
            If MyBase.TaskTypeID <> EkEnumeration.TaskType.BlogPostComment And MyBase.TaskTypeID <> EkEnumeration.TaskType.TopicReply AndAlso MyBase.State <> TaskState.Pending Then
                UpdateTask = SendEmailOnOperateTask(MyBase.TaskID, True, AssignToUserGroupID)
            End If
            ' Task strategies run after every update that gets this far. Blog strategies get their
            ' after-update call only for comments in Comment state.
            OnAfterUpdateTask(Me)
            If MyBase.TaskTypeID = EkEnumeration.TaskType.BlogPostComment AndAlso MyBase.State = TaskState.Comment Then
                OnAfterUpdateBlogComment(Me, Nothing)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            currenttask = Nothing
            objTaskHistory = Nothing
            If (LangID <> 0) Then
                MyBase.LanguageID = iSavedLanguage
                MyBase.ContentLanguage = iSavedContLanguage
                m_RequestInfo.ContentLanguage = iSaveCL
            End If
        End Try

    End Function

    ''' <summary>
    ''' delete task
    ''' </summary>
    ''' <param name="TaskIDs"></param>
    ''' <param name="CurState"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function DeleteTasks(ByVal TaskIDs As String, ByVal CurState As Integer, ByVal ForceDelete As Boolean) As Boolean
        ' Deletes or soft-deletes a comma-separated list of task ids. Rights are checked first,
        ' and blog content linked to the tasks is gathered while the rows still exist. The rows
        ' are then removed or marked Deleted, topic HTML is rebuilt for the gathered content, and
        ' task strategies get one after-delete event per id.
        Dim blnReturn As Boolean = True
        Dim objRequestCallerId As Long = m_iCallerId
        Dim objDA As EkModuleRW
        Dim ObjTasks As EkTasks
        Try
            objDA = New EkModuleRW(m_RequestInfo)
            ObjTasks = New EkTasks(m_RequestInfo)

            ' ContentDA is used only after the delete, to rebuild topic HTML for the gathered
            ' content.
            Dim content As EkContent = New EkContent(m_RequestInfo)
            Dim ContentDA As EkContentRW = New EkContentRW(m_RequestInfo)
            ' The message helper is created up front because more than one branch below may need
            ' it.
            If (m_refMsg Is Nothing) Then
                m_refMsg = New EkMessageHelper(m_RequestInfo)
            End If
            ' Admins skip the per-task check. An empty TaskIDs string skips the whole check, and
            ' the steps below then have no ids to act on.
            Dim bUserIsAdmin As Boolean = content.IsAllowed(0, 0, "users", "IsAdmin", 0)
            If TaskIDs <> "" Then
                ' A non-admin may delete one task at a time; a list that contains a comma is
                ' refused.
                If InStr(1, TaskIDs, ",") = 0 And Not bUserIsAdmin Then
                    ' The single task is loaded and copied onto this instance through Interrogate,
                    ' so from here on this object carries that task's values.
                    objDA.GetTaskCollection(-1, CLng(TaskIDs), -1, "", ObjTasks, EkEnumeration.ReturnType.Tasks, "", Nothing, "")
                    If ObjTasks.Count > 0 Then Interrogate(ObjTasks.Item(1))
                    ' A forced delete goes with the deletion of the task's content or folder, which its
                    ' caller has cleared, so it asks only for a logged-in user.
                    If ObjTasks.Count > 0 AndAlso Not If(ForceDelete, content.IsAllowed(0, 0, "users", "IsLoggedIn", 0), bTaskPermission(ObjTasks.Item(1))) Then
                        EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                    End If
                ElseIf Not bUserIsAdmin Then
                    ' Several ids from a non-admin are refused outright.
                    EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                End If
            End If

            Dim col As Collection = New Collection()
            Dim lContentId As Long
            Dim lContentLanguage As Integer
            Dim deletedTaskIds As Generic.List(Of Long) = New Generic.List(Of Long)

            ' Ids are read before deletion because the rows may be gone afterwards. Only tasks
            ' with a content id and language above 0 and TaskType "13" are kept, as
            ' "contentId,language" pairs such as "42,1".
            If TaskIDs <> "" Then
                Dim taskids_array As String() = TaskIDs.Split(","c)
                If 0 < taskids_array.Length Then
                    For Each taskid As String In taskids_array
                        ' A non-numeric entry throws here, before anything has been deleted.
                        Dim currentTaskId As Long = Convert.ToInt64(taskid)
                        deletedTaskIds.Add(currentTaskId)
                        Dim tasklist As Collection = objDA.GetTaskByID(currentTaskId)
                        If tasklist IsNot Nothing AndAlso tasklist.Count > 0 Then
                            If Long.TryParse(tasklist("ContentID").ToString(), lContentId) AndAlso lContentId > 0 Then
                                If Int32.TryParse(tasklist("ContentLanguage").ToString(), lContentLanguage) AndAlso lContentLanguage > 0 Then
                                    If tasklist("TaskType") = "13" Then
                                        ' possible blogs to update.
                                        col.Add(lContentId.ToString() & "," & lContentLanguage.ToString())
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Rows are removed only when CurState is Deleted and the caller is an admin or forces
            ' the delete. In every other case the tasks are only set to the Deleted state through
            ' SetStateForTasks, which writes its own history.
            If CurState = TaskState.Deleted Then
                If bUserIsAdmin OrElse ForceDelete Then
                    blnReturn = objDA.DeleteTasks(TaskIDs)
                Else
                    blnReturn = Me.SetStateForTasks(TaskIDs, TaskState.Deleted)
                End If
            Else
                blnReturn = Me.SetStateForTasks(TaskIDs, TaskState.Deleted)
            End If

            ' deal with possible blogs for rank updates.
            If col.Count > 0 Then
                ' Walks the pairs from 1 to their count, because Collection is 1-based, and
                ' rebuilds topic HTML for each pair whose content id and language are both
                ' positive.
                Dim idx As Integer = col.Count
                For idx = 1 To idx
                    Dim currentId As String = col.Item(idx)
                    Dim dataArray As String() = currentId.Split(","c)
                    If dataArray.Length = 2 Then
                        Int64.TryParse(dataArray(0).ToString(), lContentId)
                        Int32.TryParse(dataArray(1).ToString(), lContentLanguage)
                        If lContentId > 0 AndAlso lContentLanguage > 0 Then
                            ContentDA.UpdateTopicHtml(lContentId, lContentLanguage)
                        End If
                    End If
                Next
            End If

            Dim Task As String
            Dim TaskArray As String()
            Dim TaskContentID As String
            If m_RequestInfo.EnableReplication Then
                TaskArray = TaskIDs.Split(","c)
                For Each Task In TaskArray
                    Dim replTask As Collection = objDA.GetTaskByID(CLng(Task))
                    If replTask IsNot Nothing AndAlso replTask.Count > 0 Then
                        TaskContentID = (replTask.Item("ContentID"))
                    End If

                Next
            End If

            ' Each id parsed above gets its event, including ids whose rows were not found.
            If deletedTaskIds.Count > 0 Then
                For Each id As Long In deletedTaskIds
                    OnAfterDeleteTask(id)
                Next
            End If

            Return blnReturn
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objDA = Nothing
            ObjTasks = Nothing
            DeleteTasks = blnReturn
        End Try

    End Function

    ''' <summary>
    ''' Two-argument form: no language switch and no forced delete.
    ''' </summary>
    Public Function DeleteTasks(ByVal TaskIDs As String, Optional ByVal CurState As Integer = 0) As Boolean
        Return Me.DeleteTasksV2(TaskIDs, 0, CurState)
    End Function
    ''' <summary>
    ''' Runs the delete with a non-zero langID as the request's content language. Finally puts the
    ''' saved language back if it changed, whether the delete succeeds or fails.
    ''' </summary>
    Public Function DeleteTasksV2(ByVal TaskIDs As String, ByVal langID As Integer, Optional ByVal CurState As Integer = 0) As Boolean

        Dim savedLangID As Integer = m_RequestInfo.ContentLanguage
        Try
            If (0 <> langID) Then
                m_RequestInfo.ContentLanguage = langID
            End If
            Return Me.DeleteTasks(TaskIDs, CurState, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (savedLangID <> m_RequestInfo.ContentLanguage) Then
                m_RequestInfo.ContentLanguage = savedLangID
            End If
        End Try

    End Function
    ''' <summary>
    ''' get single task
    ''' </summary>
    ''' <param name="TaskID"></param>
    ''' <returns>Jallavik.Cms.Content.EkTask object</returns>
    ''' <remarks></remarks>
    Public Function GetTaskByID(ByVal TaskID As Long) As EkTask
        ' Loads the task through the general collection query, with TaskID as the second id, and
        ' returns the first item of the 1-based collection. No permission check is made here;
        ' UpdateTask, GetTaskState and DeleteTasks do their own.
        Try
            Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)
            Dim currenttasks As EkTasks = New EkTasks(m_RequestInfo)
            objDA.GetTaskCollection(-1, TaskID, -1, "", currenttasks, EkEnumeration.ReturnType.Tasks, "", Nothing, "")
            GetTaskByID = currenttasks.Item(1)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (Nothing)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the stored task for postID; a topic reply also gets its file attachments loaded. The
    ''' instance created first is replaced by the loaded one, so it is what the method returns only
    ''' if loading throws.
    ''' </summary>
    Public Function GetPost(ByVal postID As Long) As EkTask
        Dim post As New EkTask(m_RequestInfo)
        Try
            post = Me.GetTaskByID(postID)

            If post.TaskTypeID = EkEnumeration.TaskType.TopicReply Then
                Dim content As New EkContent(m_RequestInfo)
                post.FileAttachments = content.GetFileAttachments(postID)
            End If
        Catch ex As Exception

            EkException.ThrowException(ex)
        End Try
        Return post
    End Function
    ''' <summary>
    ''' get list of tasks based on given criteria
    ''' </summary>
    ''' <param name="firstID"></param>
    ''' <param name="secondID"></param>
    ''' <param name="thirdID"></param>
    ''' <param name="ItemType"></param>
    ''' <param name="OrderBy"></param>
    ''' <param name="fourthID"></param>
    ''' <param name="pagedata"></param>
    ''' <param name="folderIDList"></param>
    ''' <returns>Jallavik.Cms.Content.EkTasks object</returns>
    ''' <remarks></remarks>
    Public Function GetTasks(Optional ByVal firstID As Long = -1, Optional ByVal secondID As Long = -1, Optional ByVal thirdID As Long = -1, Optional ByVal ItemType As Integer = EkEnumeration.ReturnType.Tasks, Optional ByVal OrderBy As String = "", Optional ByVal fourthID As Long = 0, Optional ByRef pagedata As PageRequestData = Nothing, Optional ByVal folderIDList As String = "") As Jallavik.Cms.Content.EkTasks
        ' Runs the general task query with up to four ids, a return type, an order and paging.
        ' Blog post lists need admin rights. Group-based types, including literal type 13, first
        ' turn secondID's groups into a list, so groups 4 and 9 give "4,9". When pagedata is
        ' given, its RecordsAffected is copied from the result so callers can page.
        Dim objRequestCallerId As Long = m_iCallerId
        Dim objContent As EkContent
        Dim ObjTasks As EkTasks
        Dim objUser As EkUserRW
        Try
            Dim strGroups As String = ""
            objContent = New EkContent(m_RequestInfo)
            If ItemType = EkEnumeration.ReturnType.BlogPosts AndAlso Not objContent.IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                EkException.ThrowException(New Exception("com: user does not have permission"))
            End If
            ObjTasks = New EkTasks(m_RequestInfo)
            objUser = New EkUserRW(m_RequestInfo)
            If ItemType = EkEnumeration.ReturnType.GroupTasks Or ItemType = EkEnumeration.ReturnType.GroupTasksAssignedToMe Or ItemType = EkEnumeration.ReturnType.GroupTasksAssignedToMeWithState Or ItemType = EkEnumeration.ReturnType.GroupTasksWithState Or ItemType = 13 Then
                Dim col As Collection = objUser.GetGroupsUserIsInv2_0(secondID, "UserGroupID")
                Dim k As Object
                For Each k In col
                    strGroups = strGroups & k("UserGroupID") & ","
                Next k
                ' The trailing comma is dropped; a user with no groups leaves an empty string.
                If strGroups <> "" Then strGroups = Left(strGroups, Len(strGroups) - 1)
            End If
            Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)
            objDA.GetTaskCollection(firstID, secondID, thirdID, strGroups, ObjTasks, ItemType, OrderBy, pagedata, folderIDList)
            If Not pagedata Is Nothing Then
                pagedata.RecordsAffected = ObjTasks.RecordsAffected
            End If
            Return ObjTasks
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            objUser = Nothing
            ObjTasks = Nothing
            objContent = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads from page 0 with the request's paging size, no message id and no moderation.
    ''' </summary>
    Public Function GetTopicReplies(ByVal topicid As Long, ByVal boardid As Long) As EkTasks

        Return Me.GetTopicReplies(topicid, boardid, 0, 0, m_RequestInfo.PagingSize, 1, False)
    End Function
    ''' <summary>
    ''' Fills in the request's paging size.
    ''' </summary>
    Public Function GetTopicReplies(ByVal topicid As Long, ByVal boardid As Long, ByVal Currentpage As Integer, ByVal messageid As Long, ByRef TotalPages As Integer, ByVal Moderated As Boolean) As EkTasks
        Return Me.GetTopicReplies(topicid, boardid, Currentpage, messageid, m_RequestInfo.PagingSize, TotalPages, Moderated)
    End Function
    ''' <summary>
    ''' Passes language 0 on to the full overload.
    ''' </summary>
    Public Function GetTopicReplies(ByVal topicid As Long, ByVal boardid As Long, ByRef Currentpage As Integer, ByVal messageid As Long, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByVal Moderated As Boolean) As EkTasks
        Return Me.GetTopicReplies(topicid, boardid, Currentpage, messageid, PageSize, TotalPages, Moderated, 0)
    End Function
    ''' <summary>
    ''' Pull All Comments associated with a blog post
    ''' </summary>
    ''' <param name="topicid"></param>
    ''' <returns>Jallavik.Cms.Content.EkTasks object</returns>
    ''' <remarks></remarks>
    Public Function GetTopicReplies(ByVal topicid As Long, ByVal boardid As Long, ByRef Currentpage As Integer, ByVal messageid As Long, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByVal Moderated As Boolean, ByVal langID As Integer) As EkTasks
        ' The data layer fills objTasks and writes Currentpage and TotalPages back through the
        ' ByRef arguments.
        Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)
        Dim objTasks As EkTasks = Nothing
        Try
            objTasks = New EkTasks(m_RequestInfo)
            objDA.GetTopicReplies(topicid, boardid, Currentpage, messageid, PageSize, TotalPages, Moderated, objTasks, langID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return objTasks
    End Function
    ''' <summary>
    ''' get task ids based on given criteria
    ''' </summary>
    ''' <param name="firstID"></param>
    ''' <param name="secondID"></param>
    ''' <param name="thirdID"></param>
    ''' <param name="ItemType"></param>
    ''' <returns>comma-delimited string containing task ids</returns>
    ''' <remarks></remarks>
    Public Function GetTaskIDs(ByVal firstID As Long, ByVal secondID As Object, ByVal thirdID As Long, ByVal ItemType As Integer) As String
        ' Requires a logged-in caller, then returns the comma-separated ids from the data layer.
        ' secondID is an Object so that a caller can pass one id or a list.
        Dim objRequestCallerId As Long = m_iCallerId
        'reject if user is not logged in
        Try
            Dim objCausualContent As EkContent = New EkContent(m_RequestInfo)
            If Not objCausualContent.IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
            Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)
            GetTaskIDs = objDA.GetTaskIDs(firstID, secondID, thirdID, ItemType, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (Nothing)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' get list of users/groups that may own the task based on the permission set on the given content
    ''' </summary>
    ''' <param name="CallerID"></param>
    ''' <param name="ContentID"></param>
    ''' <returns>Microsoft.VisualBasic.Collection object</returns>
    ''' <remarks></remarks>
    Public Function GetUsersForTask(ByVal CallerID As Long, ByVal ContentID As Long) As Collection
        ' Builds the list of possible assignees. For a content id other than -1 and 0, it returns
        ' the users and groups that have edit permission on the content, or on the folder the
        ' content inherits from. Otherwise it returns all users followed by all groups. Every
        ' entry carries the same user and group keys, so callers can read one shape.
        Dim col_UserList As Collection = New Collection()
        Dim col_User As Collection = New Collection()
        Dim col_Group As Collection = New Collection()
        Dim col_Data As Collection = New Collection()
        Dim col_temp As Collection = New Collection()
        Dim collContentData As Collection
        Dim baseLPD As Collection
        Dim ADIntegration As Long
        Dim objDA As EkContentRW = New EkContentRW(m_RequestInfo)

        Try
            Dim content = New EkContent(m_RequestInfo)
            If Not content.IsAllowed(CallerID, 0, "users", "IsLoggedIn", 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
            Dim objDB2 As EkModuleRW = New EkModuleRW(m_RequestInfo)
            ' ADIntegration 0 shows names without a domain. Any other value appends a non-empty
            ' domain, so user "editor" in domain "sales" shows as "editor@sales".
            ADIntegration = CLng(New EkSite(m_RequestInfo).GetSiteVariables(CallerID, False)("ADIntegration"))
            If ContentID <> -1 And ContentID <> 0 Then
                collContentData = objDA.GetContentByID(ContentID, False, False, True)
                ' Inherited content takes its edit list from the folder named in InheritedFrom,
                ' not from the content itself.
                If (collContentData.Count > 0 AndAlso CType(collContentData.Item("Inherited"), Boolean) = True) Then
                    baseLPD = DirectCast(objDA, EkUserRW).GetUsersWithPermission(CType(collContentData.Item("InheritedFrom"), Long), "folder", "edit")
                Else
                    baseLPD = DirectCast(objDA, EkUserRW).GetUsersWithPermission(ContentID, "content", "edit")
                End If

                For Each col_Data In baseLPD
                    ' Permission rows get both display keys, each built with the same domain rule.
                    If (ADIntegration = 0) Or (col_Data.Item("Domain") = "") Then
                        col_Data.Add(CStr(col_Data("UserName")), "DisplayUserName")
                    Else
                        col_Data.Add(CStr(col_Data("UserName")) & "@" & CStr(col_Data("Domain")), "DisplayUserName")
                    End If
                    If (ADIntegration = 0) Or (col_Data.Item("UserGroupDomain") = "") Then
                        col_Data.Add(CStr(col_Data("UserGroupName")), "DisplayUserGroupName")
                    Else
                        col_Data.Add(CStr(col_Data("UserGroupName")) & "@" & CStr(col_Data("UserGroupDomain")), "DisplayUserGroupName")
                    End If
                    col_UserList.Add(col_Data)
                    col_Data = Nothing
                    col_Data = New Collection()
                Next
            Else
                Dim objUserRW As EkUserRW = New EkUserRW(m_RequestInfo)
                col_User = objUserRW.GetAllUsersv2_0("username", 1000)
                For Each col_temp In col_User
                    If (ADIntegration = 0) Or (col_temp.Item("Domain") = "") Then
                        col_temp.Add(CStr(col_temp("UserName")), "DisplayUserName")
                    Else
                        col_temp.Add(CStr(col_temp("UserName")) & "@" & CStr(col_temp("Domain")), "DisplayUserName")
                    End If
                    ' User rows get empty group fields so that they match the permission rows.
                    col_temp.Add("", "UserGroupID")
                    col_temp.Add("", "UserGroupName")
                    col_temp.Add("", "UserGroupDomain")
                    col_UserList.Add(col_temp)
                Next
                col_Group = objUserRW.GetAllUserGroupsv2_0("GroupName", 1000)
                For Each col_temp In col_Group
                    If (ADIntegration = 0) Or (col_temp.Item("GroupDomain") = "") Then
                        col_temp.Add(CStr(col_temp("GroupName")), "DisplayUserGroupName")
                    Else
                        col_temp.Add(CStr(col_temp("GroupName")) & "@" & CStr(col_temp("GroupDomain")), "DisplayUserGroupName")
                    End If
                    ' Group keys are renamed to the UserGroup names used by the permission path by
                    ' adding each new key and then removing the old one. Empty user fields are
                    ' then added.
                    col_temp.Add(col_temp("GroupID"), "UserGroupID")
                    col_temp.Remove("GroupID")
                    col_temp.Add(col_temp("GroupName"), "UserGroupName")
                    col_temp.Remove("GroupName")
                    col_temp.Add(col_temp("GroupDomain"), "UserGroupDomain")
                    col_temp.Remove("GroupDomain")
                    col_temp.Add("", "UserID")
                    col_temp.Add("", "UserName")
                    col_temp.Add("", "Domain")
                    col_UserList.Add(col_temp)
                Next
            End If
            Return col_UserList
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            col_User = Nothing
            col_Group = Nothing
            col_Data = Nothing
            col_UserList = Nothing
            baseLPD = Nothing
            collContentData = Nothing
            col_temp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' check whether a task is already created
    ''' </summary>
    ''' <param name="ContentID"></param>
    ''' <returns>returns true if task already exists; False if not</returns>
    ''' <remarks></remarks>
    Public Function IsTaskAlreadyCreated(ByVal ContentID As Long) As Boolean
        ' Returns True when the data layer finds any id for this content in states "1,2,3,4,5,6"
        ' with item type 11; an empty string means there is none.
        Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)
        Dim str As String
        Try
            str = objDA.GetTaskIDs(ContentID, "1,2,3,4,5,6", Initial_Numeric, 11, False)
            If Len(str) > 0 Then
                IsTaskAlreadyCreated = True
            Else
                IsTaskAlreadyCreated = False
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objDA = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fetched anew on every access, unlike the forum and task lists below, which are kept per
    ''' instance.
    ''' </summary>
    Protected ReadOnly Property BlogStrategyList() As Generic.List(Of BlogStrategy)
        Get
            Return GetStrategyList(Of BlogStrategy)("Blog")
        End Get
    End Property

    ''' <summary>
    ''' Each blog strategy gets its own event arguments and its own converted comment.
    ''' </summary>
    Protected Sub OnAfterAddBlogComment(ByVal task As EkTask, ByVal transaction As DbTransaction)
        For Each strategy As BlogStrategy In BlogStrategyList
            Dim e As CmsEventArgs = New CmsEventArgs(task.TaskID, m_RequestInfo, transaction)
            strategy.OnAfterAddBlogComment(ConvertToComment(task), e)
        Next

    End Sub
    ''' <summary>
    ''' After each strategy's before-update handler, CheckCancelAction receives this method's name
    ''' together with the event arguments that strategy just saw.
    ''' </summary>
    Protected Sub OnBeforeUpdateBlogComment(ByVal task As EkTask, ByVal transaction As DbTransaction)
        For Each strategy As BlogStrategy In BlogStrategyList
            Dim e As CmsEventArgs = New CmsEventArgs(task.TaskID, m_RequestInfo, transaction)
            strategy.OnBeforeUpdateBlogComment(ConvertToComment(task), e)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, e)
        Next

    End Sub
    Protected Sub OnAfterUpdateBlogComment(ByVal task As EkTask, ByVal transaction As DbTransaction)
        For Each strategy As BlogStrategy In BlogStrategyList
            Dim e As CmsEventArgs = New CmsEventArgs(task.TaskID, m_RequestInfo, transaction)
            strategy.OnAfterUpdateBlogComment(ConvertToComment(task), e)
        Next

    End Sub
    ''' <summary>
    ''' Maps task fields onto a BlogComment. A comment stored under the built-in user that has an
    ''' email or display name is treated as a guest: UserID 0, with the given name and email copied.
    ''' Any other comment takes this instance's assigner as UserID. IsPending is True only for the
    ''' Pending state.
    ''' </summary>
    Private Function ConvertToComment(ByVal task As EkTask) As BlogComment
        Dim comment As New BlogComment()
        comment.DateCreated = task.DateCreated
        comment.ID = task.TaskID
        comment.Message = task.Description
        comment.PostID = task.ContentID
        comment.Title = task.ContentTitle
        comment.URI = task.URLpath
        If (Me.AssignedByUserID = EkConstants.BuiltIn AndAlso (task.CommentEmail.Trim() <> "" Or task.CommentDisplayName.Trim() <> "")) Then
            comment.UserID = 0
            comment.DisplayName = task.CommentDisplayName
            comment.Email = task.CommentEmail
        Else
            comment.UserID = Me.AssignedByUserID
        End If
        comment.IsPending = task.State = TaskState.Pending
        Return comment

    End Function
    Private _forumStrategyList As Generic.List(Of ForumStrategy) = Nothing

    Protected ReadOnly Property ForumStrategyList() As Generic.List(Of ForumStrategy)
        Get
            ' Loaded on first use and kept for the life of this instance.
            If _forumStrategyList Is Nothing Then
                _forumStrategyList = GetStrategyList(Of ForumStrategy)("Forum")
            End If
            Return _forumStrategyList
        End Get
    End Property


    ''' <summary>
    ''' AddTask calls this for published replies whose ParentID is not -2; no transaction is passed.
    ''' </summary>
    Protected Sub OnAfterAddTopicReply(ByVal topicReply As TaskData)
        For Each strategy As ForumStrategy In ForumStrategyList
            Dim e As CmsEventArgs = New CmsEventArgs(topicReply.TaskID, m_RequestInfo)
            strategy.OnAfterAddTopicReply(topicReply, e)
        Next
    End Sub
    Private _taskStrategyList As Generic.List(Of TaskStrategy) = Nothing

    Protected ReadOnly Property TaskStrategyList() As Generic.List(Of TaskStrategy)
        Get
            ' Cached the same way as the forum list.
            If _taskStrategyList Is Nothing Then
                _taskStrategyList = GetStrategyList(Of TaskStrategy)("Task")
            End If
            Return _taskStrategyList
        End Get
    End Property

    ''' <summary>
    ''' DeleteTasks calls this once per id, after the rows have been removed or marked.
    ''' </summary>
    Protected Sub OnAfterDeleteTask(ByVal id As Long)
        For Each strategy As TaskStrategy In TaskStrategyList
            Dim e As CmsEventArgs = New CmsEventArgs(id, m_RequestInfo)
            strategy.OnAfterDeleteTask(id, e)
        Next
    End Sub
    ''' <summary>
    ''' Raised at the end of every UpdateTask that reaches it, for every task type.
    ''' </summary>
    Protected Sub OnAfterUpdateTask(ByVal taskData As TaskData)
        For Each strategy As TaskStrategy In TaskStrategyList
            Dim e As CmsEventArgs = New CmsEventArgs(taskData.TaskID, m_RequestInfo)
            strategy.OnAfterUpdateTask(taskData, e)
        Next
    End Sub

#End Region

#Region "Serializable Data"
    ''' <summary>
    ''' serialize the add data sql command
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <remarks></remarks>
    Private Sub SerializeAddSqlData(ByRef cmd As SqlCommand) Implements ISerializeData.SerializeAddSqlData
        ' Builds the parameterized insert. The column list and the value list grow together, so
        ' each column lines up with its parameter. Each parameter is added before CommandText is
        ' set at the end. The assignee, content and reply-count columns appear only when they
        ' apply.
        Dim sql As String = ""
        Dim sql2 As String = ""
        Dim sqlPart1 As String = ""
        Dim sqlPart2 As String = ""
        Dim fld As String = ""
        Try
            Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)
            ' The creator is taken from the assigner before any change below.
            MyBase.CreatedByUserID = MyBase.AssignedByUserID
            ' Only one assignee column goes in: the user when it is set, else the group when it is
            ' set, else neither.
            If Not MyBase.AssignedToUserID = -1 Then
                sql = ",assigned_to_user_id"
                sql2 = ",@assigned_to_user_id"
            ElseIf Not MyBase.AssignToUserGroupID = -1 Then
                sql = ",assigned_to_usergroup_id"
                sql2 = ",@assigned_to_usergroup_id"
            End If
            fld = "tasks"
            sqlPart1 = "task_id,task_title" & sql & ",assigned_by_user_id"
            sqlPart2 = "@task_id,@task_title" & sql2 & ",@assigned_by_user_id"
            If MyBase.ContentID <> -1 Then
                sqlPart1 += ",content_id"
                sqlPart2 += ",@content_id"
            End If
            sqlPart1 += ",priority, status, description, start_date, due_date, date_created, date_modified, state,created_by,language_id,content_language, display_name , email, uri, parentid,folder_id, "
            sqlPart2 += ",@priority, @status, @description, @start_date, @due_date, @date_created, @date_modified, @state,@created_by,@language_id,@content_language, @display_name , @email, @uri, @parentid,@folder_id, "

            sqlPart1 += m_cstrTblTasks_ColTaskTypeID
            sqlPart2 += "@task_type_id"
            ' The reply-count column is added only for topic replies. Its parameter is added
            ' further down under the same test, inside the branch for positive types.
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply) Then
                sqlPart1 += ",current_reply_count "
                sqlPart2 += ",@current_reply_count "
            End If

            ' TaskID was already set by AddTask's max-id step.
            cmd.Parameters.Add("@task_id", SqlDbType.BigInt).Value = MyBase.TaskID
            cmd.Parameters.Add("@task_title", SqlDbType.NVarChar, 200).Value = EkFunctions.GetDbString(MyBase.TaskTitle, -1, True)

            If Not MyBase.AssignedToUserID = -1 Then
                cmd.Parameters.Add("@assigned_to_user_id", SqlDbType.BigInt).Value = MyBase.AssignedToUserID
            ElseIf Not MyBase.AssignToUserGroupID = -1 Then
                cmd.Parameters.Add("@assigned_to_usergroup_id", SqlDbType.BigInt).Value = MyBase.AssignToUserGroupID
            End If

            ' A topic reply with no assigner is stored as assigned by the built-in user, which
            ' ConvertToComment checks for when it spots guest comments.
            If MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply And MyBase.AssignedByUserID = 0 Then
                MyBase.AssignedByUserID = EkConstants.BuiltIn 'adding the built-in user as default
            End If
            cmd.Parameters.Add("@assigned_by_user_id", SqlDbType.BigInt).Value = MyBase.AssignedByUserID

            If MyBase.ContentID <> -1 Then
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = MyBase.ContentID
            End If

            ' Priority and status go into one-character text columns.
            cmd.Parameters.Add("@priority", SqlDbType.NVarChar, 1).Value = MyBase.Priority
            cmd.Parameters.Add("@status", SqlDbType.NVarChar, 1).Value = CStr(MyBase.Status)

            ' A topic reply with no display name takes the poster's DisplayName, or "First Last"
            ' when DisplayName is blank or only spaces. The poster's non-blank signature is
            ' appended to the body after a <br />. An unknown poster gets a single space, which
            ' still counts as a name below.
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply) And (MyBase.CommentDisplayName = "") Then
                Dim controlUserDA As EkUserRW = New EkUserRW(m_RequestInfo)
                Dim poster As Collection = New Collection()
                Dim tempSig As String = ""
                poster = controlUserDA.GetUserByID(MyBase.CreatedByUserID, False, False)
                If (poster.Count > 0) Then
                    If Not (Trim(poster.Item("DisplayName")).Length > 0) Then
                        MyBase.CommentDisplayName = poster.Item("FirstName") & " " & poster.Item("LastName")
                    Else
                        MyBase.CommentDisplayName = poster.Item("DisplayName")
                    End If
                    tempSig = poster.Item("Signature")
                    If tempSig.Trim <> "" Then
                        MyBase.Description = MyBase.Description & "<br />" & tempSig
                    End If
                Else
                    MyBase.CommentDisplayName = " "
                End If
            End If
            ' On Oracle an empty description gets no parameter. In every other case the
            ' description is sent as unlimited-length text.
            If (m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.Oracle And EkFunctions.GetDbString(MyBase.Description, -1, False).Length = 0) Then
                ' Ignore the description....oracle cannot store a blank description.
            Else
                cmd.Parameters.Add("@description", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(MyBase.Description, -1, False)
            End If
            ' An empty date is stored as null; any other value goes through DateTime.TryParse.
            If MyBase.StartDate = "" Then
                cmd.Parameters.Add("@start_date", SqlDbType.DateTime).Value = DBNull.Value
            Else
                Dim DateValue As DateTime

                DateTime.TryParse(MyBase.StartDate, DateValue)
                cmd.Parameters.Add("@start_date", SqlDbType.DateTime).Value = DateValue
            End If
            If MyBase.DueDate = "" Then
                cmd.Parameters.Add("@due_date", SqlDbType.DateTime).Value = DBNull.Value
            Else
                Dim DateValue As DateTime

                DateTime.TryParse(MyBase.DueDate, DateValue)
                cmd.Parameters.Add("@due_date", SqlDbType.DateTime).Value = DateValue
            End If
            ' Both timestamps are the current UTC time, read by two separate calls.
            cmd.Parameters.Add("@date_modified", SqlDbType.DateTime).Value = DateTime.UtcNow
            cmd.Parameters.Add("@date_created", SqlDbType.DateTime).Value = DateTime.UtcNow
            cmd.Parameters.Add("@state", SqlDbType.Int).Value = MyBase.State
            cmd.Parameters.Add("@created_by", SqlDbType.BigInt).Value = MyBase.CreatedByUserID
            cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = MyBase.LanguageID
            ' The content language is stored only when the task has content.
            If MyBase.ContentID <> -1 Then
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = MyBase.ContentLanguage
            Else
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = DBNull.Value
            End If

            ' Runs only when the block above left the name empty. It sets the same name but
            ' appends no signature.
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply) And (MyBase.CommentDisplayName = "") Then
                Dim controlUserDA As EkUserRW = New EkUserRW(m_RequestInfo)
                Dim poster As Collection = New Collection()

                poster = controlUserDA.GetUserByID(MyBase.CreatedByUserID, False, False)
                If (poster.Count > 0) Then
                    If Not (Trim(poster.Item("DisplayName")).Length > 0) Then
                        MyBase.CommentDisplayName = poster.Item("FirstName") & " " & poster.Item("LastName")
                    Else
                        MyBase.CommentDisplayName = poster.Item("DisplayName")
                    End If
                Else
                    MyBase.CommentDisplayName = " "
                End If
            End If

            If Not MyBase.CommentDisplayName = "" Then
                'these are null by default
                cmd.Parameters.Add("@display_name", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(MyBase.CommentDisplayName, -1, False)
            Else
                cmd.Parameters.Add("@display_name", SqlDbType.NVarChar, 50).Value = DBNull.Value
            End If


            If Not MyBase.CommentEmail = "" Then
                cmd.Parameters.Add("@email", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(MyBase.CommentEmail, -1, False)
            Else
                cmd.Parameters.Add("@email", SqlDbType.NVarChar, 50).Value = DBNull.Value
            End If
            If Not MyBase.CommentURI = "" Then
                cmd.Parameters.Add("@uri", SqlDbType.NVarChar, 500).Value = EkFunctions.GetDbString(MyBase.CommentURI, -1, False)
            Else
                cmd.Parameters.Add("@uri", SqlDbType.NVarChar, 500).Value = DBNull.Value
            End If


            ' For topic replies a ParentID of -2 is stored as 0; every other value is stored as it
            ' is.
            If MyBase.ParentID = -2 And MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply Then
                cmd.Parameters.Add("@parentid", SqlDbType.BigInt).Value = 0
            Else
                cmd.Parameters.Add("@parentid", SqlDbType.BigInt).Value = MyBase.ParentID
            End If

            ' FolderId -1 means no folder and is stored as null.
            If (MyBase.FolderId <> -1) Then
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = MyBase.FolderId
            Else
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = DBNull.Value
            End If

            ' A task type of zero or below is stored as null, and the reply count is then left out
            ' with it.
            If MyBase.TaskTypeID <= 0 Then

                cmd.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = DBNull.Value
            Else
                cmd.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = MyBase.TaskTypeID

                If MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply Then
                    cmd.Parameters.Add("@current_reply_count", SqlDbType.BigInt).Value = CurrentReplyCount
                End If
            End If

            ' The table name is fixed, and every value travels as a parameter.
            cmd.CommandText = "insert into " & fld & " ( " & sqlPart1 & " ) values ( " & sqlPart2 & " ) "

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' serialize the update data sql command
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <remarks></remarks>
    Private Sub SerializeUpdateSqlData(ByRef cmd As SqlCommand) Implements ISerializeData.SerializeUpdateSqlData
        ' Builds the parameterized update, keyed on task_id. Unlike the insert, the assignee,
        ' content and folder columns are always set, with null where a value is missing, so an
        ' update can clear them. The comment fields are written only for blog comments, and
        ' parentid only for topic replies.
        Dim fields As String = ""
        Dim fields2 As String = ""

        Try
            Dim objDA As EkModuleRW = New EkModuleRW(m_RequestInfo)

            fields = "update tasks set task_title = @task_title " &
                    ",assigned_to_user_id = @assigned_to_user_id" &
                    ",assigned_to_usergroup_id = @assigned_to_usergroup_id" &
                    ", assigned_by_user_id = @assigned_by_user_id"

            fields2 = "task_title,assigned_to_user_id,assigned_to_usergroup_id,assigned_by_user_id"


            cmd.Parameters.Add("@task_title", SqlDbType.NVarChar, 200).Value = EkFunctions.GetDbString(MyBase.TaskTitle, -1, True)
            ' A positive user id clears the group. Otherwise the user is cleared and the group id
            ' is written as it stands, -1 included.
            If MyBase.AssignedToUserID > 0 Then
                cmd.Parameters.Add("@assigned_to_user_id", SqlDbType.BigInt).Value = MyBase.AssignedToUserID
                cmd.Parameters.Add("@assigned_to_usergroup_id", SqlDbType.BigInt).Value = DBNull.Value
            Else
                cmd.Parameters.Add("@assigned_to_user_id", SqlDbType.BigInt).Value = DBNull.Value
                cmd.Parameters.Add("@assigned_to_usergroup_id", SqlDbType.BigInt).Value = MyBase.AssignToUserGroupID
            End If
            cmd.Parameters.Add("@assigned_by_user_id", SqlDbType.BigInt).Value = MyBase.AssignedByUserID

            If MyBase.ContentID <> -1 Then
                fields2 = fields2 & ",content_id"
                fields = fields & " ,content_id = @content_id"
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = MyBase.ContentID
            Else
                fields2 = fields2 & ",content_id"
                fields = fields & " ,content_id = @content_id"
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = DBNull.Value
                ' With no content, this object's ContentLanguage is reset to the request's
                ' language, although the column itself is written as null further down.
                MyBase.ContentLanguage = m_RequestInfo.ContentLanguage
            End If

            If MyBase.FolderId <> -1 Then
                fields2 = fields2 & ",folder_id"
                fields = fields & " ,folder_id = @folder_id"
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = MyBase.FolderId
            Else
                fields2 = fields2 & ",folder_id"
                fields = fields & " ,folder_id = @folder_id"
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = DBNull.Value

            End If


            fields2 = fields2 & ",priority,status,description,start_date,due_date,date_modified,state,language_id,content_language,"
            fields = fields & " ,priority = @priority,status = @status,description = @description,start_date = @start_date,due_date = @due_date,date_modified = @date_modified,state = @state,language_id = @language_id,content_language = @content_language, "
            fields2 = fields2 & fields2 & m_cstrTblTasks_ColTaskTypeID

            fields = fields & "task_type_id= @task_type_id"
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.BlogPostComment) Then
                'Only want to update these Team fields, for the Question TaskType.
                'Don't WANT/NEED these for Discussions or Blogs.
                fields2 = fields2 & ",display_name"
                fields = fields & ", display_name= @display_name"
                fields2 = fields2 & ",email"
                fields = fields & ", email= @email"
                fields2 = fields2 & ",uri"
                fields = fields & ", uri= @uri"
            ElseIf (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply) Then
                fields2 = fields2 & ",parentid"
                fields = fields & ", parentid= @parentid"
            End If
            cmd.Parameters.Add("@priority", SqlDbType.NVarChar, 1).Value = MyBase.Priority
            cmd.Parameters.Add("@status", SqlDbType.NVarChar, 1).Value = CStr(MyBase.Status)

            ' On Oracle no @description parameter is added.
            If Not m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.Oracle Then
                cmd.Parameters.Add("@description", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(MyBase.Description, -1, False)
            End If
            ' One DateValue serves both dates; each TryParse overwrites it.
            Dim DateValue As DateTime
            If MyBase.StartDate = "" Then
                cmd.Parameters.Add("@start_date", SqlDbType.DateTime).Value = DBNull.Value
            Else
                DateTime.TryParse(MyBase.StartDate, DateValue)
                cmd.Parameters.Add("@start_date", SqlDbType.DateTime).Value = DateValue
            End If
            If MyBase.DueDate = "" Then
                cmd.Parameters.Add("@due_date", SqlDbType.DateTime).Value = DBNull.Value
            Else
                DateTime.TryParse(MyBase.DueDate, DateValue)
                cmd.Parameters.Add("@due_date", SqlDbType.DateTime).Value = DateValue
            End If
            cmd.Parameters.Add("@date_modified", SqlDbType.DateTime).Value = DateTime.UtcNow
            cmd.Parameters.Add("@state", SqlDbType.Int).Value = MyBase.State
            cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = MyBase.LanguageID

            ' When the task language differs from the content language, the content is looked up
            ' in the task language by switching the request's language for the lookup. A positive
            ' content language from that row is used, otherwise the task language; if the content
            ' is not found, ContentLanguage is kept. For example, task language 3 with content
            ' found in language 3 writes 3.
            If MyBase.ContentID <> -1 Then
                If MyBase.LanguageID <> MyBase.ContentLanguage Then
                    Dim contentDataCollection As Collection
                    Dim iSaveContentLanguage As Integer = m_RequestInfo.ContentLanguage
                    m_RequestInfo.ContentLanguage = MyBase.LanguageID
                    contentDataCollection = New EkContentRW(m_RequestInfo).GetContentByID(MyBase.ContentID, False, False, True)
                    If EkFunctions.CollectionNotEmpty(contentDataCollection) Then
                        If (contentDataCollection("contentlanguage") > 0) Then
                            cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = contentDataCollection("contentlanguage")
                        Else
                            cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = MyBase.LanguageID
                        End If
                    Else
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = MyBase.ContentLanguage
                    End If
                    m_RequestInfo.ContentLanguage = iSaveContentLanguage
                    contentDataCollection = Nothing
                Else
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = MyBase.ContentLanguage
                End If
            Else
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = DBNull.Value
            End If

            If MyBase.TaskTypeID <= 0 Then
                cmd.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = DBNull.Value
            Else
                cmd.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = MyBase.TaskTypeID
            End If
            ' Comment parameters are added only for blog comments, matching the columns that were
            ' added to the statement above.
            If (MyBase.TaskTypeID = EkEnumeration.TaskType.BlogPostComment) Then
                If MyBase.CommentDisplayName <> "" Then
                    cmd.Parameters.Add("@display_name", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(MyBase.CommentDisplayName, -1, False)
                Else
                    cmd.Parameters.Add("@display_name", SqlDbType.NVarChar, 50).Value = DBNull.Value
                End If
                If Not MyBase.CommentEmail = "" Then
                    cmd.Parameters.Add("@email", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(MyBase.CommentEmail, -1, False)
                Else
                    cmd.Parameters.Add("@email", SqlDbType.NVarChar, 50).Value = DBNull.Value
                End If
                If Not MyBase.CommentURI = "" Then
                    cmd.Parameters.Add("@uri", SqlDbType.NVarChar, 500).Value = EkFunctions.GetDbString(MyBase.CommentURI, -1, False)
                Else
                    cmd.Parameters.Add("@uri", SqlDbType.NVarChar, 500).Value = DBNull.Value
                End If
            ElseIf (MyBase.TaskTypeID = EkEnumeration.TaskType.TopicReply) Then
                ' Topic replies write the ParentID as UpdateTask adjusted it.
                cmd.Parameters.Add("@parentid", SqlDbType.BigInt).Value = MyBase.ParentID
            End If
            ' The key condition and its parameter are added last, after every SET column.
            fields = fields & " where task_id = @task_id"
            cmd.Parameters.Add("@task_id", SqlDbType.BigInt).Value = MyBase.TaskID


            cmd.CommandText = fields

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' get state of a task
    ''' </summary>
    ''' <param name="TaskID"></param>
    ''' <returns>integer containing task state</returns>
    ''' <remarks></remarks>
    Public Function GetTaskState(ByVal TaskID As Long) As Integer
        ' Returns the stored state of a task once the caller passes bTaskPermission for it.
        Dim objRequestCallerId As Long = m_iCallerId
        Dim objTask As EkTask
        Try
            objTask = GetTaskByID(TaskID)
            If Not bTaskPermission(objTask) Then
                EkException.ThrowException(New Exception("com: user does not have permission"))
            End If
            GetTaskState = objTask.State

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Set New State for Given TaskIDs.
    ''' </summary>
    ''' <param name="TaskIDs"></param>
    ''' <param name="NewTaskState"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function SetStateForTasks(ByVal TaskIDs As String, ByVal NewTaskState As Integer) As Boolean
        ' Sets NewTaskState on every id in a comma-separated list for any logged-in caller. When
        ' the data-layer call returns False, one ChangedTaskState history row is written per id
        ' and the method returns False. When it returns True, the method returns True and writes
        ' no rows here. An empty list returns False without touching anything.
        Dim col As Collection = New Collection()
        Dim objRequestCallerId As Long = m_iCallerId
        Dim x As Long
        Dim TaskArray() As String
        Dim oContent As EkContent

        Dim objTaskHistory As EkTaskHistory
        Dim objDA As EkModuleRW
        Try
            If Len(TaskIDs) > 0 Then
                oContent = New EkContent(m_RequestInfo)
                objDA = New EkModuleRW(m_RequestInfo)
                If Not oContent.IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                End If
                If Not TaskIDs = "" Then
                    If Not objDA.SetStateForTasks(TaskIDs, NewTaskState) Then
                        TaskArray = Split(TaskIDs, ",")
                        objTaskHistory = New EkTaskHistory(m_RequestInfo)
                        ' CLng is applied to each piece, so a non-numeric id throws partway
                        ' through, after the rows for the ids before it have been written.
                        For x = 0 To UBound(TaskArray)
                            objTaskHistory.MakeHistoryObject(CLng(TaskArray(x)), objRequestCallerId, TaskHistoryType.ChangedTaskState, NewTaskState, "")
                            objTaskHistory.AddTaskHistory()
                        Next x
                    Else
                        SetStateForTasks = True
                    End If
                End If
                objTaskHistory = Nothing
                TaskArray = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally
            objTaskHistory = Nothing
            TaskArray = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Moves the tasks on a content item from PrevTaskState to TaskState. UserID -1 covers all
    ''' tasks on the content. Otherwise the method first changes the user's own tasks (item type
    ''' 13), plus that user's pre-approval tasks when EnablePreApproval is 0. It then changes the
    ''' tasks of every group the user is in (item type 16). The result is the result of the last
    ''' SetStateForTasks call.
    ''' </summary>
    Public Function UpdateStForUsrCntPrevSt(ByVal UserID As Long, ByVal ContentID As Long, ByVal PrevTaskState As Integer, ByVal TaskState As Integer, Optional ByVal ContentOnly As Boolean = False) As Boolean
        Dim TaskIDs As String
        Dim IsSuccess As Boolean
        Dim objRequestCallerId As Long = m_iCallerId
        Dim objUsrRw As Jallavik.Cms.DataIO.EkUserRW = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
        Dim GroupList As Collection

        Dim result As Object
        Dim tempGroups As New System.Text.StringBuilder

        Dim assignedToGroupIDs As String
        Dim objDA As EkModuleRW
        Try
            assignedToGroupIDs = ""
            objDA = New EkModuleRW(m_RequestInfo)
            If UserID = -1 Then
                'If ContentOnly = True, then don't return Topics (version = -2) BUG 112760
                TaskIDs = objDA.GetTaskIDs(ContentID, PrevTaskState, Initial_Numeric, EkEnumeration.ReturnType.ContentTasks, ContentOnly)
                IsSuccess = SetStateForTasks(TaskIDs, TaskState)
            Else
                TaskIDs = objDA.GetTaskIDs(ContentID, UserID, PrevTaskState, 13, False)
                If (CLng(New EkSite(m_RequestInfo).GetSiteVariables(objRequestCallerId, False)("EnablePreApproval")) = 0) Then
                    TaskIDs = TaskIDs.Trim
                    Dim taskIdsPreAppToUser As String = objDA.GetTaskIDs(ContentID, UserID, PrevTaskState, EkEnumeration.ReturnType.AssignedToUserForPreApproval, False)
                    taskIdsPreAppToUser = taskIdsPreAppToUser.Trim
                    If (taskIdsPreAppToUser <> "") Then
                        If (TaskIDs <> "") Then
                            ' For example, user tasks "5,7" and pre-approval task "9" become
                            ' "5,7,9".
                            TaskIDs = TaskIDs & "," & taskIdsPreAppToUser
                        Else
                            TaskIDs = taskIdsPreAppToUser
                        End If
                    End If
                End If
                'need to get task for user and user groups
                IsSuccess = SetStateForTasks(TaskIDs, TaskState)

                GroupList = objUsrRw.GetGroupsUserIsInv2_0(UserID, Jallavik.Cms.Common.EkEnumeration.GroupOrderBy.GroupName, "0,1")

                For Each result In GroupList
                    tempGroups.Append(result("UserGroupID") & ",")
                Next

                assignedToGroupIDs = tempGroups.ToString()
                If assignedToGroupIDs <> "" Then assignedToGroupIDs = Left(assignedToGroupIDs, Len(assignedToGroupIDs) - 1)
                ' A user with no groups becomes "0", so the group query still receives an id list.
                If (assignedToGroupIDs.Trim = "") Then
                    assignedToGroupIDs = CStr(0)
                End If
                TaskIDs = objDA.GetTaskIDs(ContentID, assignedToGroupIDs, PrevTaskState, 16, False)
                IsSuccess = SetStateForTasks(TaskIDs, TaskState)

            End If
            UpdateStForUsrCntPrevSt = IsSuccess
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objDA = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Set Users/Groups for Given TaskIDs
    ''' </summary>
    ''' <param name="TaskIDs"></param>
    ''' <param name="UserType">select from EkEnumeration.AssignToType</param>
    ''' <param name="User"></param>
    ''' <param name="AssignByUserID">This parameter is included to allow for a hook up to a workflow event.  All workflow tasks are normally assigned by Internal Admind. Because of hook up to a workflow event this model cannot provide for the ability for the active worklow content to perform the assignment.  Thus by default the Task Create By field wil show as Internal Admin.  We in turn provided this paramenter to be delivered by the Workflow ENgine as contained in the Content File.  Likewise the QaUser Administraiton pages caonot reference the content file if it is not check out to the user.  Thus this workaround was provided.</param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function SetUserForTasks(ByVal TaskIDs As String, ByVal UserType As Integer, ByVal User As Long, Optional ByVal AssignByUserID As Long = 0, Optional ByVal CallerFlag As Boolean = False) As Boolean
        ' Reassigns the listed tasks to a user or a group. Only admins and members of the
        ' task-view role may do so. A non-zero AssignByUserID replaces the caller as the assigner
        ' and as the history actor. When the data layer returns 0, a history row and note are
        ' added for all ids, noted "Group" for group assignments. Any other return counts as
        ' success with no history. An empty list returns False.
        Dim iAssignedByUserId As Long = m_iCallerId
        Dim objDA As EkModuleRW
        Dim content As EkContent

        Try
            If AssignByUserID <> 0 Then
                iAssignedByUserId = AssignByUserID
            End If
            content = New EkContent(m_RequestInfo)
            If Not content.IsAllowed(0, 0, "users", "IsAdmin", 0) AndAlso Not content.IsARoleMember(EkEnumeration.CmsRoleIds.TaskView, m_iCallerId, False) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            objDA = New EkModuleRW(m_RequestInfo)

            If Not TaskIDs.Length = 0 Then
                If objDA.SetUserForTasks(TaskIDs, UserType, User, iAssignedByUserId) = 0 Then
                    Dim objTaskHistory As EkTaskHistory = New EkTaskHistory(m_RequestInfo)
                    SetUserForTasks = objTaskHistory.AddHistoryAndNoteForTasks(TaskIDs, iAssignedByUserId, TaskHistoryType.ReassignedToUser, User, IIf(UserType = EkEnumeration.AssignToType.AssignToGroup, "Group", ""))
                Else
                    SetUserForTasks = True
                End If
            End If
            objDA = Nothing
            content = Nothing
        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally
            objDA = Nothing
            content = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Unassign Content from Given task ids
    ''' </summary>
    ''' <param name="TaskIDs"></param>
    ''' <param name="ContentID"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Friend Function UnAssignContentForTasks(ByVal TaskIDs As String, ByVal ContentID As Long) As Boolean
        ' Detaches content from the listed tasks. The result starts as True. When the data layer
        ' returns 0, each id gets a ContentUnassigned row naming ContentID, and the result is that
        ' of the last row. Any other return leaves the result True.
        Dim TaskArray As String() = Nothing
        Dim x As Long
        Dim objRequestCallerId As Long = m_iCallerId
        Dim objTaskHistory As EkTaskHistory
        Dim objDA As EkModuleRW
        Try
            UnAssignContentForTasks = True
            objDA = New EkModuleRW(m_RequestInfo)
            If Not TaskIDs = "" Then
                If objDA.UnAssignContentForTasks(TaskIDs) = 0 Then
                    TaskArray = Split(TaskIDs, ",")
                    objTaskHistory = New EkTaskHistory(m_RequestInfo)
                    For x = 0 To UBound(TaskArray)
                        objTaskHistory.MakeHistoryObject(CLng(TaskArray(x)), objRequestCallerId, TaskHistoryType.ContentUnassigned, ContentID, "Assigned content was deleted")
                        UnAssignContentForTasks = objTaskHistory.AddTaskHistory()
                    Next x
                Else
                    UnAssignContentForTasks = True
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objTaskHistory = Nothing
            objDA = Nothing
            If TaskArray IsNot Nothing Then
                TaskArray = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' check whether user has permission to access the task data: the user who assigned, created
    ''' or is assigned the task, a member of its group, a user with edit rights on its content (for a
    ''' forum reply, the moderator's rights), an admin or a member of the task role
    ''' </summary>
    ''' <param name="task">the stored task</param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Private Function bTaskPermission(ByVal task As TaskData) As Boolean
        Dim colTaskResults As Collection = New Collection()
        Dim Users_Col As Collection
        Dim Permit_Col As Collection
        Dim GetParents As Collection = New Collection()
        Dim Other_Col As Collection
        Dim Content As EkContent
        Dim langType As Long = 0
        Dim objRequestCallerId As Long = m_iCallerId
        Dim objDA As EkUserRW = New EkUserRW(m_RequestInfo)
        Dim objCDA As EkContentRW = New EkContentRW(m_RequestInfo)
        Try
            Content = New EkContent(m_RequestInfo)
            ' A caller who is not logged in is refused before any id is compared.
            If Not Content.IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Return False
            End If
            ' Checks run from cheapest to dearest: direct id matches, then group membership, then
            ' rights on the content, then admin or role membership. The first match returns.
            If CStr(objRequestCallerId) = task.AssignedByUserID OrElse objRequestCallerId = task.AssignedToUserID OrElse objRequestCallerId = task.CreatedByUserID Then Return True
            If task.AssignToUserGroupID > 0 AndAlso objDA.IsAGroupMember(objRequestCallerId, task.AssignToUserGroupID) Then Return True
            ' The permission name is AddToImageLib for topic replies and Edit for other types. A
            ' content id of 0 or below skips this test.
            If task.ContentID > 0 AndAlso Content.IsAllowed(task.ContentID, 0, "content", If(task.TaskTypeID = EkEnumeration.TaskType.TopicReply, "AddToImageLib", "Edit"), 0) Then Return True
            Return Content.IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse Content.IsARoleMember(EkEnumeration.CmsRoleIds.TaskView, objRequestCallerId, False)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Users_Col = Nothing
            Permit_Col = Nothing
            GetParents = Nothing
            Other_Col = Nothing
            Content = Nothing
        End Try

    End Function

    'Replaces the obsolete Email-on-Assigned-Task functionality
    Private Function SendEmailOnOperateTask(ByVal lRet As Long, ByVal isAdd As Boolean, ByVal oldAssignID As Long) As Boolean
        ' Builds an HTML summary of this task and mails it to its assignees. lRet is the task id
        ' shown in the message. isAdd True, as UpdateTask passes, picks the "updated" subject and
        ' makes most sends depend on oldAssignID differing from the current assignment. False,
        ' from AddTask, picks "assigned". Returns the last send result, or False when nothing was
        ' sent.
        Dim str_Results As String
        Dim str_taskstate As String
        Dim int_priority As String = Nothing
        Dim str_taskstate_type As String = Nothing
        Dim str_FromUser As String
        Dim str_ToUser As String
        Dim str_subject As String
        Dim str_Message As String
        Dim collContentData As Collection = Nothing
        Dim TmpUser As Collection
        Dim docs_main As Collection
        Dim GroupUser As Collection = New Collection()
        Dim ObjCol As Collection
        Dim Doc_obj As EkContent
        Dim objRequestCallerId As Long = m_iCallerId
        Dim objDA As EkUserRW = New EkUserRW(m_RequestInfo)
        Dim objCDA As EkContentRW = New EkContentRW(m_RequestInfo)
        Dim url As String
        Dim sitename As String
        Dim bRet As Boolean = Nothing
        Dim newURLPath As String = ""
        Try
            If isAdd = True Then
                str_subject = "A task assigned to you has been updated."
            Else
                str_subject = "A task has been assigned to you."
            End If
            str_Message = "Task Title: " & MyBase.TaskTitle
            str_Message = str_Message & "<br>Task ID: " & CStr(lRet)
            Dim objDADMS = New EkModuleRW(m_RequestInfo)
            Dim Doc_Tem_Data As TemplateData
            If Not MyBase.ContentID = -1 Then
                collContentData = objCDA.GetContentByID(MyBase.ContentID, False, False, True)
                ' The link scheme follows the request's HTTPS flag. Any port other than 80 is
                ' added after the host, so port 8080 gives ":8080".
                If LCase(m_RequestInfo.HttpsProtocol) = "on" Then
                    url = "https://"
                Else
                    url = "http://"
                End If
                If Not m_RequestInfo.HostPort = "80" Then
                    sitename = ":" & m_RequestInfo.HostPort
                Else
                    sitename = ""
                End If
                If EkFunctions.CollectionNotEmpty(collContentData) Then
                    ' A quicklink for the content takes precedence. A form collection links to
                    ' showcontent.aspx, and anything else links to its library file with spaces
                    ' turned into %20. Without a quicklink, content types 2 and 4 link to the
                    ' folder template with ekfrm, and any other content links to showcontent.aspx.
                    ObjCol = objCDA.GetLibItemByContentAndParentv2_0("quicklinks", CLng(collContentData.Item("ContentID")), CLng(collContentData.Item("FolderID")))
                    If EkFunctions.CollectionNotEmpty(ObjCol) Then
                        If (ObjCol(1)("ContentType") = EkEnumeration.CMSContentType.CollectionForm) Then
                            newURLPath = url & m_RequestInfo.HostUrl & sitename & m_RequestInfo.SitePath & "workarea/showcontent.aspx?id=" & ObjCol(1)("ContentID")
                        Else
                            newURLPath = url & m_RequestInfo.HostUrl & sitename & m_RequestInfo.SitePath & Replace(ObjCol(1)("LibraryFilename"), " ", "%20")
                        End If
                        ' LangType is joined with "&" when the URL already has a query, and with
                        ' "?" otherwise.
                        If InStr(newURLPath, "?") > 0 Then
                            newURLPath = newURLPath & "&LangType=" & m_RequestInfo.ContentLanguage
                        Else
                            newURLPath = newURLPath & "?LangType=" & m_RequestInfo.ContentLanguage
                        End If
                    Else
                        Doc_Tem_Data = Nothing
                        Doc_Tem_Data = objCDA.GetTemplateByFolderId(CLng(collContentData.Item("FolderID")))
                        'If the content is set for forms when creating it. This checks to see if
                        'the content is ACTUALLY a Form. Then send the user a link to fill out the form.
                        'Else go to the showcontent.aspx page.
                        If collContentData.Item("ContentType") = 2 Or collContentData.Item("ContentType") = 4 Then
                            newURLPath = url & m_RequestInfo.HostUrl & sitename & m_RequestInfo.SitePath & Replace(Doc_Tem_Data.FileName, " ", "%20") & "?ekfrm=" & CLng(collContentData.Item("ContentID"))
                        Else
                            newURLPath = url & m_RequestInfo.HostUrl & sitename & m_RequestInfo.SitePath & "workarea/showcontent.aspx?id=" & CLng(collContentData.Item("ContentID"))
                        End If
                        If InStr(newURLPath, "?") > 0 Then
                            newURLPath = newURLPath & "&LangType=" & m_RequestInfo.ContentLanguage
                        Else
                            newURLPath = newURLPath & "?LangType=" & m_RequestInfo.ContentLanguage
                        End If
                    End If
                    ' The link is wrapped in an anchor whose text is the URL itself.
                    If newURLPath.Length > 0 Then
                        newURLPath = "" & vbCrLf & "<a href=""" & newURLPath & """>" & newURLPath & "</a> "
                    End If
                End If
                If EkFunctions.CollectionNotEmpty(collContentData) Then
                    str_Message = str_Message & "<br>Associated Content: (" & CStr(collContentData.Item("ContentID")) & ") " & CStr(collContentData.Item("ContentTitle"))
                    str_Message = str_Message & "<br>Content URL: " & newURLPath
                End If
            End If
            If (EkTask.InternalAdmin = Me.AssignedByUserID) Then
                TmpUser = objDA.GetUserByID(MyBase.AssignedByUserID, True, False)
            Else
                TmpUser = objDA.GetUserByID(MyBase.AssignedByUserID, False, False)
            End If
            ' The assigner's name gets "@domain" only when AD integration is on and the domain is
            ' not empty.
            If CStr(CLng(New EkSite(m_RequestInfo).GetSiteVariables(objRequestCallerId, False)("ADIntegration"))) = 0 Or TmpUser("Domain") = "" Then
                str_FromUser = CStr(TmpUser("UserName"))
            Else
                str_FromUser = CStr(TmpUser("UserName")) & "@" & CStr(TmpUser("Domain"))
            End If
            str_Message = str_Message & "<br>Assigned By: " & str_FromUser
            ' A priority other than Low, Normal or High leaves the Priority line empty. A state
            ' missing from the list below does the same for the State line.
            Select Case MyBase.Priority
                Case EkEnumeration.TaskPriority.Low
                    int_priority = "Low"
                Case EkEnumeration.TaskPriority.Normal
                    int_priority = "Normal"
                Case EkEnumeration.TaskPriority.High
                    int_priority = "High"
            End Select
            str_Message = str_Message & "<br>Priority: " & int_priority
            Select Case MyBase.State
                Case TaskState.NotStarted
                    str_taskstate_type = "Not Started"
                Case TaskState.Active
                    str_taskstate_type = "Active"
                Case TaskState.AwaitingData
                    str_taskstate_type = "Awaiting Data"
                Case TaskState.OnHold
                    str_taskstate_type = "OnHold"
                Case TaskState.Pending
                    str_taskstate_type = "Pending"
                Case TaskState.Reopened
                    str_taskstate_type = "Reopened"
                Case TaskState.Completed
                    str_taskstate_type = "Completed"
                Case TaskState.Archived
                    str_taskstate_type = "Archived"
                Case TaskState.Deleted
                    str_taskstate_type = "Deleted"
            End Select
            str_Message = str_Message & "<br>State: " & str_taskstate_type
            If Not MyBase.StartDate = "" Then
                str_Message = str_Message & "<br>Start Date: " & MyBase.StartDate
            Else
                str_Message = str_Message & "<br>Start Date: [Not Specified]"
            End If
            If Not MyBase.DueDate = "" Then
                str_Message = str_Message & "<br>Due Date: " & MyBase.DueDate
            Else
                str_Message = str_Message & "<br>Due Date: [Not Specified]"
            End If
            If Not MyBase.Description = "" Then
                str_Message = str_Message & "<br>Description: <br>" & MyBase.Description
            Else
                str_Message = str_Message & "<br>Description: [Not Specified]"
            End If

            'email to the right users.
            Doc_obj = New EkContent(m_RequestInfo)
            ' Recipients are the assigned user; else every member of the assigned group; else, for
            ' group 0, every user with edit rights on the content or on the folder it inherits
            ' from. Type 11 tasks use peMailUserMessageV_2 and may mail the assigner. Other types
            ' use peMailUserMessage and skip the assigner.
            If Not MyBase.AssignedToUserID = -1 Then
                If MyBase.TaskTypeID = 11 Then
                    If isAdd = True Then
                        If oldAssignID <> MyBase.AssignedToUserID Then
                            bRet = Doc_obj.peMailUserMessageV_2(MyBase.AssignedToUserID, str_Message, str_subject, True)
                        End If
                    Else
                        bRet = Doc_obj.peMailUserMessageV_2(MyBase.AssignedToUserID, str_Message, str_subject, True)
                    End If
                Else
                    ' A task of any other type that is assigned to its own assigner sends nothing.
                    If MyBase.AssignedToUserID <> MyBase.AssignedByUserID Then
                        If isAdd = True Then
                            If oldAssignID <> MyBase.AssignedToUserID Then
                                bRet = Doc_obj.peMailUserMessage(MyBase.AssignedToUserID, str_Message, str_subject)
                            End If
                        Else
                            bRet = Doc_obj.peMailUserMessage(MyBase.AssignedToUserID, str_Message, str_subject)
                        End If
                    End If
                End If
            Else
                If Not MyBase.AssignToUserGroupID = -1 Then
                    If Not MyBase.AssignToUserGroupID = 0 Then
                        ' With isAdd True the group is mailed only when the old group id differs
                        ' from the current one. With False every member is mailed.
                        If isAdd = True Then
                            If oldAssignID <> MyBase.AssignToUserGroupID Then
                                docs_main = objDA.GetUsersByGroupv2_0(MyBase.AssignToUserGroupID, "")
                                For Each GroupUser In docs_main
                                    If MyBase.TaskTypeID = 11 Then
                                        bRet = Doc_obj.peMailUserMessageV_2(CType(GroupUser("UserID"), Long), str_Message, str_subject, True)
                                    ElseIf GroupUser("UserID") <> MyBase.AssignedByUserID Then
                                        bRet = Doc_obj.peMailUserMessage(CType(GroupUser("UserID"), Long), str_Message, str_subject)
                                    End If
                                    GroupUser = Nothing
                                    GroupUser = New Collection()
                                Next
                            End If
                        Else
                            docs_main = objDA.GetUsersByGroupv2_0(MyBase.AssignToUserGroupID, "")
                            For Each GroupUser In docs_main
                                If MyBase.TaskTypeID = 11 Then
                                    bRet = Doc_obj.peMailUserMessageV_2(CType(GroupUser("UserID"), Long), str_Message, str_subject, True)
                                ElseIf GroupUser("UserID") <> MyBase.AssignedByUserID Then
                                    bRet = Doc_obj.peMailUserMessage(CType(GroupUser("UserID"), Long), str_Message, str_subject)
                                End If
                                GroupUser = Nothing
                                GroupUser = New Collection()
                            Next
                        End If
                    Else
                        ' For group 0 with isAdd True, mail goes out only when oldAssignID is not
                        ' 0 and the task has content whose edit list can be read. A task with no
                        ' content mails nobody.
                        If isAdd = True Then
                            If Not oldAssignID = 0 Then
                                If Not MyBase.ContentID = -1 Then
                                    If EkFunctions.CollectionNotEmpty(collContentData) Then
                                        If CType(collContentData.Item("Inherited"), Boolean) = True Then
                                            docs_main = DirectCast(objCDA, EkUserRW).GetUsersWithPermission(CType(collContentData.Item("InheritedFrom"), Long), "folder", "edit")
                                        Else
                                            docs_main = DirectCast(objCDA, EkUserRW).GetUsersWithPermission(MyBase.ContentID, "content", "edit")
                                        End If
                                        For Each GroupUser In docs_main
                                            If GroupUser("UserID") <> "" And MyBase.TaskTypeID = 11 Then
                                                bRet = Doc_obj.peMailUserMessageV_2(CType(GroupUser("UserID"), Long), str_Message, str_subject, True)
                                            ElseIf GroupUser("UserID") <> "" AndAlso GroupUser("UserID") <> MyBase.AssignedByUserID Then
                                                bRet = Doc_obj.peMailUserMessage(CType(GroupUser("UserID"), Long), str_Message, str_subject)
                                            End If
                                            GroupUser = Nothing
                                            GroupUser = New Collection()
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            If Not MyBase.ContentID = -1 Then
                                If EkFunctions.CollectionNotEmpty(collContentData) Then
                                    If CType(collContentData.Item("Inherited"), Boolean) = True Then
                                        docs_main = DirectCast(objCDA, EkUserRW).GetUsersWithPermission(CType(collContentData.Item("InheritedFrom"), Long), "folder", "edit")
                                    Else
                                        docs_main = DirectCast(objCDA, EkUserRW).GetUsersWithPermission(MyBase.ContentID, "content", "edit")
                                    End If
                                    For Each GroupUser In docs_main
                                        ' Rows with an empty UserID are skipped before the id is
                                        ' converted.
                                        If CStr(GroupUser("UserID")) <> "" Then
                                            If MyBase.TaskTypeID = 11 Then
                                                bRet = Doc_obj.peMailUserMessageV_2(CLng(GroupUser("UserID")), str_Message, str_subject, True)
                                            ElseIf CLng(GroupUser("UserID")) <> MyBase.AssignedByUserID Then
                                                bRet = Doc_obj.peMailUserMessage(CLng(GroupUser("UserID")), str_Message, str_subject)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' bRet holds only the last send's result, so an earlier failure is hidden by a later
            ' success.
            Return (bRet)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            docs_main = Nothing
            GroupUser = Nothing
            collContentData = Nothing
            TmpUser = Nothing
            ObjCol = Nothing
            Doc_obj = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Appends one attachment by copying the current array into an ArrayList, adding to it and
    ''' converting it back, so FileAttachments always ends up as a new array. Any error is caught
    ''' and ignored, which leaves the previous array in place.
    ''' </summary>
    Public Sub AddFile(ByVal Attachment As FileAttachment)
        Try
            Dim aFiles As Collections.ArrayList = New Collections.ArrayList
            If m_aFiles IsNot Nothing Then
                For i = 0 To m_aFiles.Length - 1
                    aFiles.Add(m_aFiles(i))
                Next
            End If
            aFiles.Add(Attachment)
            m_aFiles = aFiles.ToArray(GetType(Jallavik.Cms.FileAttachment))

        Catch
        End Try

    End Sub

#End Region

End Class
