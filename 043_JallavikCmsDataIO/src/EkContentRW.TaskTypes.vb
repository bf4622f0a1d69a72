' Reads and writes task types and their categories in task_type_tbl, and passes asset-management
' settings, document metadata and asset handles to AssetManagementService. Task types form a
' two-level tree in one table. A row whose admin_only_change column is 0 is a category, and any
' other value there is the ID of the parent category. Inserts and updates go through
' Validate_TaskType, which checks title and description lengths and, through TaskTypeRecordExists
' and TaskTypeAlreadyExists, rejects a title already used under the same parent. Readers return VB
' Collections keyed by column name, and category readers nest the children from SelectAllTaskType
' under the all_task_type key.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Notifications.Events
Imports Jallavik.Cms.Preview

#If EkTestSuite Then
Imports Jallavik.Cms.DataIO.Test
#End If

Partial Public Class EkContentRW

    Inherits EkModuleRW


#Region "Task Types/Categories"

    ''' <summary>
    ''' Table name that GetTableMaxID uses when AddTaskType asks for a new task type ID.
    ''' </summary>
    Private Const m_cstrTblTaskType As String = "task_type_tbl"
    Private Const m_cstrTblTaskType_ColTaskTypeTitle As String = "task_type_title"
    Private Const m_cstrTblTaskType_ColTaskTypeDesc As String = "task_type_description"
    ''' <summary>
    ''' The admin_only_change column holds the parent task type ID, so 0 marks a category row, as
    ''' the queries in SelectAllCategory and GetTaskCategoryById show.
    ''' </summary>
    Private Const m_cstrTblTaskType_ColParentID As String = "admin_only_change"
    Private Const m_cstrTblTaskType_ColActive As String = "active"

    ''' <summary>
    ''' These limits match the NVarChar sizes, 50 and 255, given to the title and description
    ''' parameters. Validate_TaskType rejects longer values before they reach the database.
    ''' </summary>
    Private Const m_clngTaskTypeTitleMax As Int64 = 50
    Private Const m_clngTaskTypeDescriptionMax As Int64 = 255

    ''' <summary>
    ''' Collection key under which category readers store the nested child list that
    ''' SelectAllTaskType returns.
    ''' </summary>
    Private Const m_cstrAllTaskType As String = "all_task_type"

#End Region

#Region "Asset Management"

    ''' <summary>
    ''' Converts each AssetConfigInfo into an AssetManagementConfig by mapping its Tag to a
    ''' ConfigType and copying Value as ConfigData, then sends the whole array in one SetConfigData
    ''' call. It returns False without doing anything when the request context is invalid.
    ''' </summary>
    Private Function pSetAssetMgtConfigInfo(ByVal asset_config() As AssetConfigInfo) As Boolean
        If EkFunctions.IsContextValid() = False Then
            Return False
        End If
        ' The array is sized to the input, so an empty input gives an empty array. A Nothing input
        ' fails here, before the Try block.
        Dim config(asset_config.Length - 1) As Jallavik.ASM.AssetConfig.AssetManagementConfig
        ' i counts only the filled entries, so filled slots stay packed at the front of the array
        ' in input order.
        Dim i As Integer = 0
        Try
            Dim assetService As New AssetManagement.AssetManagementService()
            For Each item As AssetConfigInfo In asset_config
                Dim asKV As Jallavik.ASM.AssetConfig.AssetManagementConfig
                Select Case (item.Tag)
                    Case AsetConfigType.IconConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Icon
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.ImgConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Image
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.VidConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Video
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.SlideshowConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Slideshow
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.FilesConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.File
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.DocmgtConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Document
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.AppConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Application
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.HtmConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.HtmlTemplate
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.ImageConfigList
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.ImageList
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case AsetConfigType.OtherConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Other
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    ' AllConfig, like Case Else below, adds no entry and leaves i unchanged, so
                    ' each such item leaves one Nothing slot at the end of the array.
                    Case AsetConfigType.AllConfig
                    Case AsetConfigType.ScreenshotConfig
                        asKV = New Jallavik.ASM.AssetConfig.AssetManagementConfig()
                        asKV.ConfigType = ASM.AssetConfig.ConfigType.Screenshot
                        asKV.ConfigData = item.Value
                        config(i) = asKV
                        i += 1
                    Case Else
                End Select
            Next
            ' The array always goes out at full length. For example, three inputs tagged Icon,
            ' AllConfig and Video fill config(0) and config(1) and leave config(2) as Nothing.
            Return assetService.SetConfigData(config)
        Catch ex As Exception
            ' Any failure is passed to EkException.ThrowException. If that returns, Return Nothing
            ' in a Boolean function yields False.
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the MIME type that the asset service reports for the file name. It returns an empty
    ''' string when the context is invalid or the service returns no file information.
    ''' </summary>
    Public Function GetMimeType(fileName As String) As String
        If EkFunctions.IsContextValid() = False Then
            Return ""
        End If
        Dim asset As New AssetManagement.AssetManagementService()
        Dim fileInfo As ASM.AssetConfig.AssetFileInformation = asset.GetFileInformation(fileName)
        If Not IsNothing(fileInfo) Then
            Return fileInfo.MimeType
        Else
            Return ""
        End If
    End Function

#End Region

#Region "Asset Management - Documents"
    ''' <summary>
    ''' Stores the summary and the folder path as document metadata for the asset. It then builds
    ''' and returns the asset's new handle from that folder path, the asset ID and the file
    ''' extension of strAssetVersion.
    ''' </summary>
    Public Function SetDocumentMetaData(strAssetID As String, strAssetVersion As String, strSummary As String, strFolderID As String) As String
        If EkFunctions.IsContextValid() = False Then
            Return ""
        End If
        Dim assetSvc As New AssetManagement.AssetManagementService()
        ' Hashtable.Add throws on a duplicate key, so each key is added only once.
        Dim metaData As New Hashtable(2) ' key:value hashtable of metadata props
        Dim strFolderPath As String

        'Bug fix - check for asset on server
        Dim strNewAssetOnServer As String = assetSvc.GetInfo(strAssetID)

        metaData.Add("summary", strSummary)
        ' CLng throws if strFolderID is not numeric. The returned path is comma-separated, and it
        ' is stored in the metadata in that comma form.
        strFolderPath = GetFolderParentFolderIdRecursive(CLng(strFolderID))
        metaData.Add("folder_path", strFolderPath)

        assetSvc.SetDocumentMetaData(strAssetID, metaData)

        ' clear the hash 
        metaData.Clear()

        ' this is the path given to Jallavik EWW, which will be used for retrieval and storage
        ' new path is: "foldername/foldername/folderId/assetId.ext"  < - the new asset handle
        strFolderPath = strFolderPath.Replace(",", "/")
        ' Worked example: a folder path of "a,b,12", asset ID "55" and version "doc.pdf" become
        ' "a/b/12/55.pdf". A version with no extension gives "a/b/12/55".
        strFolderPath = strFolderPath & "/" & strAssetID & IO.Path.GetExtension(strAssetVersion)

        Return strFolderPath
    End Function

    ''' <summary>
    ''' Passes the new handle to the asset service. It returns True whenever the context is valid
    ''' and SetNewAssetHandle does not throw; it does not inspect any result of that call.
    ''' </summary>
    Public Function UpdateAssetHandle(strAssetID As String, strNewHandle As String) As Boolean
        If EkFunctions.IsContextValid() = False Then
            Return False
        End If
        Dim assetSvc As New AssetManagement.AssetManagementService()
        assetSvc.SetNewAssetHandle(strAssetID, strNewHandle)
        Return True
    End Function

#End Region

#Region "Task Types/Categories"


    ''' <summary>
    ''' Inserts a task type or category under a new ID and returns True only when the row was
    ''' written. The caller's object receives TaskTypeID, and lngNewID receives the ID. Members of
    ''' objTaskType are late-bound, so TaskTypeTitle, TaskTypeDescription, ParentTaskTypeID and
    ''' Activity must exist on it at run time.
    ''' </summary>
    Public Function AddTaskType(ByRef objTaskType As Object, ByRef lngNewID As Long) As Boolean
        AddTaskType = False
        If (EnsureValidLanguage() = True) Then
            Dim newTaskTypeID As Long = GetTableMaxID(m_cstrTblTaskType, 1)
            ' lngNewID is set before validation, so the caller gets an ID even when validation
            ' fails and the function returns False.
            lngNewID = newTaskTypeID
            ' Validation runs with the duplicate-title check turned on, so a title already used
            ' under the same parent stops the insert.
            If (Validate_TaskType(objTaskType) = True) Then
                objTaskType.TaskTypeID = newTaskTypeID
                Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                        sqlCommand = New SqlCommand("insert into task_type_tbl (" & _
                                                    "task_type_id, " & _
                                                    "task_type_title, " & _
                                                    "task_type_description, " & _
                                                    "admin_only_change, " & _
                                                    "active" & _
                                                    ") values (" & _
                                                    "@task_type_id, " & _
                                                    "@task_type_title, " & _
                                                    "@task_type_description, " & _
                                                    "@admin_only_change, " & _
                                                    "@active)", sqlConnection)
                    sqlCommand.CommandType = CommandType.Text
                    sqlCommand.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = newTaskTypeID
                    sqlCommand.Parameters.Add("@task_type_title", SqlDbType.NVarChar, 50).Value = CStr(objTaskType.TaskTypeTitle)
                    sqlCommand.Parameters.Add("@task_type_description", SqlDbType.NVarChar, 255).Value = CStr(objTaskType.TaskTypeDescription)
                    ' ParentTaskTypeID goes into admin_only_change. A value of 0 makes the new row
                    ' a category, and any other value files it under that category.
                    sqlCommand.Parameters.Add("@admin_only_change", SqlDbType.BigInt).Value = CLng(objTaskType.ParentTaskTypeID)
                    sqlCommand.Parameters.Add("@active", SqlDbType.Int).Value = CInt(objTaskType.Activity)
                    sqlConnection.Open()
                    sqlCommand.ExecuteNonQuery()
                End Using
                AddTaskType = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Clears created_by on every task of type 13 created by the given user. The tasks themselves
    ''' are kept.
    ''' </summary>
    Public Sub DisassociateRepliesFromUser(ByVal userid As Long)
        ' This must synchronize with the "ReplyPostTask" based on task ID.
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand As New SqlClient.SqlCommand("UPDATE tasks SET created_by = NULL WHERE created_by = @created_by AND task_type_id = 13", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.Parameters.Add("@created_by", SqlDbType.BigInt).Value = userid
            sqlConnection.Open()
            sqlCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Applies the checks in order and throws a "com:" message for the first one that fails. The
    ''' exception goes to EkException.ThrowException, and False is returned if that call returns.
    ''' Pass blnUpdateSameTitle = True to skip the duplicate-title check, so an update can keep the
    ''' row's current title.
    ''' </summary>
    Private Function Validate_TaskType(ByRef objTaskType As Object, Optional ByVal blnUpdateSameTitle As Boolean = False) As Boolean
        Try
            Validate_TaskType = False
            With objTaskType
                If ("" = .TaskTypeTitle) Then
                    Throw New Exception("com: task type title empty")
                ElseIf (FieldExceedMax(.TaskTypeTitle, m_clngTaskTypeTitleMax) = True) Then
                    Throw New Exception("com: task type title")
                ElseIf (FieldExceedMax(.TaskTypeDescription, m_clngTaskTypeDescriptionMax) = True) Then
                    Throw New Exception("com: task type description")
                ElseIf (blnUpdateSameTitle = False AndAlso TaskTypeAlreadyExists(objTaskType) = True) Then
                    ' The message depends on the parent: a parent of 0 means a category with the
                    ' same title exists, and anything else means a sibling under the same category
                    ' has it.
                    If (0L = objTaskType.ParentTaskTypeID) Then
                        Throw New Exception("com: task type exists")
                    Else
                        Throw New Exception("com: task exists same parent")
                    End If
                Else
                    Validate_TaskType = True
                End If
            End With
        Catch ex As Exception
            EkException.ThrowException(ex)
            Validate_TaskType = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when lngMax is positive and the string is longer than lngMax, so a limit
    ''' of 0 or less turns the check off. Len of Nothing is 0, so a missing value never exceeds the
    ''' limit.
    ''' </summary>
    Private Function FieldExceedMax(ByVal strField As String, ByVal lngMax As Int64) As Boolean
        FieldExceedMax = False
        If (lngMax > 0) Then
            FieldExceedMax = (Len(strField) > lngMax)
        End If
    End Function

    ''' <summary>
    ''' Looks for a row with the same parent and the same title. The result comes from whether the
    ''' reader yields at least one row. When the table is empty, the count check skips this query
    ''' and returns False.
    ''' </summary>
    Private Function TaskTypeAlreadyExists(ByRef objTaskType As Object) As Boolean
        If TaskTypeRecordExists() = True Then
            Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                    sqlCommand = New SqlCommand("select * from task_type_tbl where admin_only_change = @admin_only_change and task_type_title = @task_type_title", sqlConnection)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@admin_only_change", SqlDbType.BigInt).Value = objTaskType.ParentTaskTypeID
                sqlCommand.Parameters.Add("@task_type_title", SqlDbType.NVarChar, 50).Value = objTaskType.TaskTypeTitle
                Dim sqlReader As SqlDataReader
                sqlConnection.Open()
                sqlReader = sqlCommand.ExecuteReader()
                TaskTypeAlreadyExists = sqlReader.Read()
            End Using
        Else
            TaskTypeAlreadyExists = False
        End If
    End Function

    ''' <summary>
    ''' COUNT(*) comes back as a number, and Convert.ToBoolean maps 0 to False and any positive
    ''' count to True.
    ''' </summary>
    Private Function TaskTypeRecordExists() As Boolean
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand As New SqlClient.SqlCommand("SELECT count(*) FROM task_type_tbl", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlConnection.Open()
            TaskTypeRecordExists = Convert.ToBoolean(sqlCommand.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Returns every category (parent 0) sorted by title. Each item holds task_type_id,
    ''' task_type_title, active and the child list from SelectAllTaskType, and items are keyed "1",
    ''' "2" and so on in read order. An empty table gives an empty collection.
    ''' </summary>
    Public Function SelectAllCategory() As Collection
        Dim lngCnt As Long = 0
        Dim objCollection As New Collection
        Dim objItem As New Collection
        If (TaskTypeRecordExists() = True) Then
            Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                    sqlCommand = New SqlCommand("select * from task_type_tbl where admin_only_change = 0 order by task_type_title", sqlConnection)
                sqlCommand.CommandType = CommandType.Text
                Dim sqlReader As SqlDataReader
                sqlConnection.Open()
                sqlReader = sqlCommand.ExecuteReader()
                While (sqlReader.Read())
                    objItem.Add(CLng(sqlReader.Item("task_type_id")), "task_type_id")
                    objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeTitle)), Me.m_cstrTblTaskType_ColTaskTypeTitle)
                    ' Here active is stored as Integer, while SelectAllTaskType and the single-row
                    ' readers store it as Long. Callers that read the value need to expect that
                    ' difference.
                    objItem.Add(CInt(sqlReader.Item(Me.m_cstrTblTaskType_ColActive)), Me.m_cstrTblTaskType_ColActive)
                    ' SelectAllTaskType opens its own connection, so it can run for each category
                    ' while this reader is still open on the first connection.
                    objItem.Add(SelectAllTaskType(CLng(sqlReader.Item("task_type_id"))), m_cstrAllTaskType)
                    lngCnt = (lngCnt + 1)
                    objCollection.Add(objItem, CStr(lngCnt))
                    ' A fresh Collection is needed for each row because objCollection keeps a
                    ' reference to the one just added.
                    objItem = New Collection
                End While
            End Using
        End If
        Return objCollection
    End Function

    ''' <summary>
    ''' Returns the children of lngParentID sorted by title, with the same "1", "2" keys as
    ''' SelectAllCategory. Unlike that method, each item includes the description and the parent
    ''' column but no nested list. Passing 0 returns the categories themselves in this flatter form.
    ''' </summary>
    Public Function SelectAllTaskType(ByVal lngParentID As Long) As Collection
        Dim lngCnt As Long = 0
        Dim objCollection As New Collection
        Dim objItem As New Collection
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand = New SqlCommand("select * from task_type_tbl where admin_only_change = @admin_only_change order by task_type_title", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.Parameters.Add("@admin_only_change", SqlDbType.BigInt).Value = lngParentID
            Dim sqlReader As SqlDataReader
            sqlConnection.Open()
            sqlReader = sqlCommand.ExecuteReader()
            While (sqlReader.Read())
                objItem.Add(CLng(sqlReader.Item("task_type_id")), "task_type_id")
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeTitle)), Me.m_cstrTblTaskType_ColTaskTypeTitle)
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeDesc)), Me.m_cstrTblTaskType_ColTaskTypeDesc)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColParentID)), Me.m_cstrTblTaskType_ColParentID)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColActive)), Me.m_cstrTblTaskType_ColActive)
                lngCnt = (lngCnt + 1)
                objCollection.Add(objItem, CStr(lngCnt))
                objItem = New Collection
            End While
        End Using
        Return objCollection
    End Function

    ''' <summary>
    ''' Loads one row by ID, whether it is a category or a task type. If no row matches, the result
    ''' is an empty Collection, not Nothing.
    ''' </summary>
    Public Function GetTaskTypeByID(ByVal lngTaskTypeID As Long) As Collection
        Dim objItem As Collection
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand = New SqlCommand("select * from task_type_tbl where task_type_id = @task_type_id", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = lngTaskTypeID
            Dim sqlReader As SqlDataReader
            sqlConnection.Open()
            sqlReader = sqlCommand.ExecuteReader()
            objItem = New Collection
            If (sqlReader.Read()) Then
                objItem.Add(CLng(sqlReader.Item("task_type_id")), "task_type_id")
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeTitle)), Me.m_cstrTblTaskType_ColTaskTypeTitle)
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeDesc)), Me.m_cstrTblTaskType_ColTaskTypeDesc)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColParentID)), Me.m_cstrTblTaskType_ColParentID)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColActive)), Me.m_cstrTblTaskType_ColActive)
            End If
        End Using
        Return objItem
    End Function

    ''' <summary>
    ''' Matches only when the ID belongs to a category (parent 0), so a task type's ID gives an
    ''' empty Collection. A match also carries its children under all_task_type.
    ''' </summary>
    Public Function GetTaskCategoryById(categoryID As Long) As Collection
        Dim objItem As Collection
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand = New SqlCommand("select * from task_type_tbl where (task_type_id = @task_type_id)  and (admin_only_change = 0)", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = CLng(categoryID)
            Dim sqlReader As SqlDataReader
            sqlConnection.Open()
            sqlReader = sqlCommand.ExecuteReader()
            objItem = New Collection
            If (sqlReader.Read()) Then
                objItem.Add(CLng(sqlReader.Item("task_type_id")), "task_type_id")
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeTitle)), Me.m_cstrTblTaskType_ColTaskTypeTitle)
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeDesc)), Me.m_cstrTblTaskType_ColTaskTypeDesc)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColParentID)), Me.m_cstrTblTaskType_ColParentID)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColActive)), Me.m_cstrTblTaskType_ColActive)
                objItem.Add(Me.SelectAllTaskType(CLng(sqlReader.Item("task_type_id"))), Me.m_cstrAllTaskType)
            End If
        End Using
        Return objItem
    End Function

    ''' <summary>
    ''' The subquery reads the parent ID of the given task type, and the outer query loads that
    ''' parent row. For a category, the parent is 0, so the result is empty unless a row with ID 0
    ''' exists.
    ''' </summary>
    Public Function GetCategoryByTaskTypeID(ByVal lngTaskTypeID As Long) As Collection
        Dim objItem As Collection
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand = New SqlCommand("select * from task_type_tbl where task_type_id = (select admin_only_change from task_type_tbl where task_type_id = @task_type_id)", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = lngTaskTypeID
            Dim sqlReader As SqlDataReader
            sqlConnection.Open()
            sqlReader = sqlCommand.ExecuteReader()
            objItem = New Collection
            If (sqlReader.Read()) Then
                objItem.Add(CLng(sqlReader.Item("task_type_id")), "task_type_id")
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeTitle)), Me.m_cstrTblTaskType_ColTaskTypeTitle)
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeDesc)), Me.m_cstrTblTaskType_ColTaskTypeDesc)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColParentID)), Me.m_cstrTblTaskType_ColParentID)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColActive)), Me.m_cstrTblTaskType_ColActive)
            End If
        End Using
        Return objItem
    End Function

    ''' <summary>
    ''' Only the first row the reader returns is copied. With no ORDER BY, which of several rows
    ''' with this activity value comes back is up to the database. If none match, an empty
    ''' Collection is returned.
    ''' </summary>
    Public Function GetTaskTypeByActivity(ByVal enActivity As EkEnumeration.TaskTypeActivity) As Collection
        Dim objItem As Collection
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand = New SqlCommand("select * from task_type_tbl where active = @active", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.Parameters.Add("@active", SqlDbType.Int).Value = CInt(enActivity)
            Dim sqlReader As SqlDataReader
            sqlConnection.Open()
            sqlReader = sqlCommand.ExecuteReader()
            objItem = New Collection
            If (sqlReader.Read()) Then
                objItem.Add(CLng(sqlReader.Item("task_type_id")), "task_type_id")
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeTitle)), Me.m_cstrTblTaskType_ColTaskTypeTitle)
                objItem.Add(EkFunctions.ReadDbString(sqlReader.Item(Me.m_cstrTblTaskType_ColTaskTypeDesc)), Me.m_cstrTblTaskType_ColTaskTypeDesc)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColParentID)), Me.m_cstrTblTaskType_ColParentID)
                objItem.Add(CLng(sqlReader.Item(Me.m_cstrTblTaskType_ColActive)), Me.m_cstrTblTaskType_ColActive)
            End If
        End Using
        Return objItem
    End Function

    ''' <summary>
    ''' Validates the object, rewrites the title, description and active flag of the row, and then
    ''' raises OnAfterUpdateTaskCategory with the new values. The parent column is never changed
    ''' here. The result is Nothing when validation fails or the type stays active; otherwise it is
    ''' whatever GetAffectedTasks returned for a type being set inactive.
    ''' </summary>
    Public Function UpdateTaskType(ByRef objTaskType As Object, ByVal blnUpdateSameTitle As Boolean) As Collection
        If (Validate_TaskType(objTaskType, blnUpdateSameTitle) = False) Then
            Return Nothing
        End If
        Dim ret As Collection = Nothing
        ' The affected tasks are collected before the update runs, so they are read while the row
        ' still has its old active value.
        If (objTaskType.Activity = 0) Then
            'update any tasks assigned to deleted task type to have new task type id
            ret = Me.GetAffectedTasks(objTaskType.TaskTypeID)
        End If

        Dim _category As New Jallavik.Cms.TaskCategoryData()
        _category.ID = objTaskType.TaskTypeID
        _category.Title = objTaskType.TaskTypeTitle
        ' Any nonzero Activity becomes True, so an Activity of 2 is written to the active column
        ' as 1, the same as 1.
        _category.IsActive = CBool(CInt(objTaskType.Activity))

        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString), _
                sqlCommand = New SqlCommand("update task_type_tbl set task_type_title = @task_type_title, task_type_description = @task_type_description, active = @active where task_type_id = @task_type_id", sqlConnection)
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = _category.ID
            sqlCommand.Parameters.Add("@task_type_title", SqlDbType.NVarChar, 50).Value = _category.Title
            sqlCommand.Parameters.Add("@task_type_description", SqlDbType.NVarChar, 255).Value = CStr(objTaskType.TaskTypeDescription)
            sqlCommand.Parameters.Add("@active", SqlDbType.Int).Value = _category.IsActive
            sqlConnection.Open()
            sqlCommand.ExecuteNonQuery()
        End Using

        ' The event fires only after the update has been executed, and it receives the category
        ' data built above rather than the caller's object.
        OnAfterUpdateTaskCategory(_category)

        Return ret
    End Function

#End Region

End Class
