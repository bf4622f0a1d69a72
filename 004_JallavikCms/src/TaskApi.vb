' Exposes task and task-category operations as a thin layer over the content layer's EkTask and
' EkTaskType objects. Task methods build a fresh EkTask from RequestInformationRef for each call,
' pass ids and filters through, and turn the returned EkTasks collection into a TaskData array.
' Category and type methods go through the shared EkTaskTypeRef member and turn its VisualBasic
' Collection results into TaskCategoryData and TaskTypeData. Every public method wraps its work in
' Try and hands any exception to EkException.ThrowException, returning its local default if
' control comes back.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content

Public Class TaskAPI
    Inherits CommonApi

#Region "Tasks"
    ''' <summary>
    ''' Intended for internal use only.
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddTask(ByRef data As TaskData) As Boolean
        ' bRet starts True, so the method returns True if the exception handler returns without
        ' throwing; otherwise the result is whatever EkTask.AddTask reports.
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)

            ' Every TaskData field, TaskID included, must be copied onto the EkTask before AddTask
            ' runs, because AddTask works only from the object's own properties.
            CopyTaskDataToEkTask(data, oEkTask)
            bRet = oEkTask.AddTask()
            ' data is passed ByRef, so the id the add produced is written back into the caller's
            ' TaskData; callers read data.TaskID after the call to learn the new id.
            data.TaskID = oEkTask.TaskID
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    ''' <summary>
    ''' Intended for internal use only.
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateTask(ByRef data As TaskData) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Update uses the same full copy as AddTask, so data.TaskID must already name an
            ' existing task; nothing is written back to data even though it is passed ByRef.
            CopyTaskDataToEkTask(data, oEkTask)
            bRet = oEkTask.UpdateTask()
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    ''' <summary>
    ''' Intended for internal use only. For deleting a task, use DeleteTask(long taskId, bool Permanently)
    ''' </summary>
    ''' <param name="taskId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteTask(ByVal taskId As Long) As Boolean
        Dim bRet As Boolean = True
        Try
            ' Delegates with Permanently = False, so this overload always takes the non-permanent
            ' path of the two-argument version.
            bRet = DeleteTask(taskId, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (bRet)

    End Function


    ''' <summary>
    ''' Deletes a Task
    ''' </summary>
    ''' <param name="taskId"></param>
    ''' <param name="Permanently">Set to False to put in the Recycle Bin, and True to permanently delete.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteTask(ByVal taskId As Long, ByVal Permanently As Boolean) As Boolean

        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Dim bTempRet As Boolean = False
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)

            ' The flag only chooses the state value handed to DeleteTasks: TaskState.Deleted when
            ' permanent, 0 otherwise; the single id is sent as its string form, e.g. 42 becomes
            ' "42".
            If (Permanently) Then
                bTempRet = oEkTask.DeleteTasks(CStr(taskId), EkEnumeration.TaskState.Deleted)
            Else
                bTempRet = oEkTask.DeleteTasks(CStr(taskId), 0)
            End If
            bRet = bTempRet
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    ''' <summary>
    ''' Delete a task
    ''' </summary>
    ''' <param name="taskId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteTasks(ByVal taskId() As Long) As Boolean
        Dim bRet As Boolean = True
        Try
            ' Same default as the single-id overload: Permanently = False.
            bRet = DeleteTasks(taskId, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (bRet)
    End Function

    ''' <summary>
    ''' Delete Tasks
    ''' </summary>
    ''' <param name="taskId"></param>
    ''' <param name="Permanently">Set to False to put in the Recycle Bin, and True to permanently delete.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteTasks(ByVal taskId() As Long, ByVal Permanently As Boolean) As Boolean
        Dim bRet As Boolean
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Dim string_Renamed As String = ""
        bRet = True
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The ids become one comma-separated string, e.g. {3, 8, 15} becomes "3,8,15", which
            ' is the form EkTask.DeleteTasks takes for a batch.
            string_Renamed = Me.ConvertArrayToString(taskId)

            If (Permanently) Then
                bRet = oEkTask.DeleteTasks(string_Renamed, EkEnumeration.TaskState.Deleted)
            Else
                bRet = oEkTask.DeleteTasks(string_Renamed, 0)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    ''' <summary>
    ''' Get a task by taskId
    ''' </summary>
    ''' <param name="taskId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTask(ByVal taskId As Long) As TaskData

        Dim oRet As TaskData = Nothing
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Returns Nothing when the handler returns after an exception; otherwise it returns
            ' the result of GetTaskByID unchanged.
            oRet = oEkTask.GetTaskByID(taskId)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    ''' <summary>
    ''' Get all Tasks
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTasks() As TaskData()

        Dim oRet As TaskData() = Nothing
        Try
            ' Passing Nothing sends an empty folder filter to the folder overload, so no folder
            ' ids reach EkTask.GetTasks.
            oRet = Me.GetTasks(Nothing)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    ''' <summary>
    ''' Get tasks by folderId
    ''' </summary>
    ''' <param name="folderId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTasks(ByVal folderId() As Long) As TaskData()
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Dim oTasks As Jallavik.Cms.Content.EkTasks
        Dim oRet As TaskData() = Nothing
        Dim count As Integer = 0
        Dim strFolderId As New Text.StringBuilder()
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Each id is prefixed with a comma, so {4, 9} builds ",4,9"; a null or empty array
            ' leaves the builder empty.
            If (folderId IsNot Nothing AndAlso folderId.Length > 0) Then
                For Each f As Long In folderId
                    strFolderId.Append(",")
                    strFolderId.Append(f.ToString)
                Next
            End If
            ' TrimStart removes the leading comma, turning ",4,9" into "4,9" and leaving ""
            ' unchanged. The fourth argument is the query code this method uses (12), and the
            ' folder list goes in the last position.
            oTasks = oEkTask.GetTasks(-1, -1, -1, 12, "", 0, Nothing, strFolderId.ToString().TrimStart(","))
            If (oTasks IsNot Nothing AndAlso oTasks.Count > 0) Then
                ' ReDim with Count as the upper bound makes Count + 1 slots, and the loop fills
                ' indexes 1 through Count. With 3 tasks, the array has length 4, slot 0 stays
                ' Nothing, and tasks sit at 1, 2 and 3. When no tasks come back, the method
                ' returns Nothing rather than an empty array.
                ReDim oRet(oTasks.Count)
                For count = 1 To oTasks.Count
                    oRet(count) = oTasks(count)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    Public Function GetTaskState(ByVal taskId As Long) As EkEnumeration.TaskState
        Dim retState As EkEnumeration.TaskState
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The raw value from EkTask.GetTaskState is cast straight to the TaskState enum with
            ' no range check.
            retState = CType(oEkTask.GetTaskState(taskId), EkEnumeration.TaskState)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (retState)
    End Function

    Public Function SetStateForTask(ByVal taskId As Long, ByVal newTaskState As EkEnumeration.TaskState) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The enum is sent as its integer value and the id as a string, matching
            ' SetStateForTasks' batch form with a single id.
            bRet = oEkTask.SetStateForTasks(CStr(taskId), CInt(newTaskState))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function AssignTaskToUser(ByVal taskId As Long, ByVal assignToUserId As Long) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' TaskUserType.IsUser marks assignToUserId as a user id; 0 is passed for the assigning
            ' user, which is the only difference from the three-argument overload.
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsUser, assignToUserId, 0, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function AssignTaskToUser(ByVal taskId As Long, ByVal assignToUserId As Long, ByVal assignByUserId As Long) As Boolean
        Dim bRet As Boolean
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' bRet has no initial value here, so it keeps the Boolean default False if the call
            ' throws and the handler returns.
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsUser, assignToUserId, assignByUserId, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function AssignTaskToUsergroup(ByVal taskId As Long, ByVal assignToUsergroup As Long) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Same call as the user version, but TaskUserType.IsGroup makes the id be read as a
            ' user group.
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsGroup, assignToUsergroup, 0, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function AssignTaskToUsergroup(ByVal taskId As Long, ByVal assignToUsergroup As Long, ByVal assignByUserId As Long) As Boolean
        Dim bRet As Boolean
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsGroup, assignToUsergroup, assignByUserId, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function UnassignedTaskFromUser(ByVal taskId As Long) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Unassigning reuses SetUserForTasks with 0 as the assignee id, so the only thing that
            ' separates unassign from assign is that zero.
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsUser, 0, 0, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function UnassignedTaskFromUser(ByVal taskId As Long, ByVal unassignByUserId As Long) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' As in the one-argument version, the assignee is 0, and unassignByUserId goes in the
            ' slot that the assign methods use for the assigning user.
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsUser, 0, unassignByUserId, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function UnassignedTaskFromUsergroup(ByVal taskId As Long) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The group form of unassign: IsGroup with assignee 0 and no acting user.
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsGroup, 0, 0, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function UnassignedTaskFromUsergroup(ByVal taskId As Long, ByVal unassignByUserId As Long) As Boolean
        Dim bRet As Boolean = True
        Dim oEkTask As Jallavik.Cms.Content.EkTask
        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The group form of unassign with the acting user supplied.
            bRet = oEkTask.SetUserForTasks(taskId.ToString(), EkEnumeration.TaskUserType.IsGroup, 0, unassignByUserId, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (bRet)
    End Function

    Public Function GetTasksAssignedToUser(ByVal userId As Long) As TaskData()
        Dim oTasks As Jallavik.Cms.Content.EkTasks
        Dim oRet As TaskData() = Nothing
        Dim indx As Integer = 0
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The user id goes in the second argument with no state filter (-1) and query code 3.
            ' Results use the same 1-based layout as GetTasks: slot 0 is Nothing, and Nothing is
            ' returned when there are no tasks.
            oTasks = oEkTask.GetTasks(-1, userId, -1, 3, "", 0, Nothing, "")
            If (oTasks IsNot Nothing AndAlso oTasks.Count > 0) Then
                ReDim oRet(oTasks.Count)
                For indx = 1 To oTasks.Count
                    oRet(indx) = oTasks(indx)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    Public Function GetTasksAssignedToUser(ByVal userId As Long, ByVal taskState As EkEnumeration.TaskState) As TaskData()
        Dim oTasks As Jallavik.Cms.Content.EkTasks
        Dim oRet As TaskData() = Nothing
        Dim indx As Integer = 0
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The state filter adds the enum's integer value in the third position and switches
            ' the query code to 14.
            oTasks = oEkTask.GetTasks(-1, userId, CInt(taskState), 14, "", 0, Nothing, "")
            If (oTasks IsNot Nothing AndAlso oTasks.Count > 0) Then
                ReDim oRet(oTasks.Count)
                For indx = 1 To oTasks.Count
                    oRet(indx) = oTasks(indx)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    Public Function GetTasksAssignedToUsergroup(ByVal groupId As Long) As TaskData()
        Dim oTasks As Jallavik.Cms.Content.EkTasks
        Dim oRet As TaskData() = Nothing
        Dim indx As Integer = 0
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' The group id goes in the second argument here, with query code 4 and no state
            ' filter.
            oTasks = oEkTask.GetTasks(-1, groupId, -1, 4, "", 0, Nothing, "")
            If (oTasks IsNot Nothing AndAlso oTasks.Count > 0) Then
                ReDim oRet(oTasks.Count)
                For indx = 1 To oTasks.Count
                    oRet(indx) = oTasks(indx)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    Public Function GetTasksAssignedToUsergroup(ByVal groupId As Long, ByVal taskState As EkEnumeration.TaskState) As TaskData()
        Dim oTasks As Jallavik.Cms.Content.EkTasks
        Dim oRet As TaskData() = Nothing
        Dim indx As Integer = 0
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Unlike the overload without a state, this one passes 0 as the second argument and
            ' puts groupId in the sixth position, alongside state code 14.
            oTasks = oEkTask.GetTasks(-1, 0, CInt(taskState), 14, "", groupId, Nothing, "")
            If (oTasks IsNot Nothing AndAlso oTasks.Count > 0) Then
                ReDim oRet(oTasks.Count)
                For indx = 1 To oTasks.Count
                    oRet(indx) = oTasks(indx)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    Public Function GetTasksAssignedByUser(ByVal userId As Long) As TaskData()
        Dim oTasks As Jallavik.Cms.Content.EkTasks
        Dim oRet As TaskData() = Nothing
        Dim indx As Integer = 0
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Query code 7 with the user id in the second argument returns the tasks this user
            ' assigned; the filled array starts at index 1.
            oTasks = oEkTask.GetTasks(-1, userId, -1, 7, "", 0, Nothing, "")
            If (oTasks IsNot Nothing AndAlso oTasks.Count > 0) Then
                ReDim oRet(oTasks.Count)
                For indx = 1 To oTasks.Count
                    oRet(indx) = oTasks(indx)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    Public Function GetTasksAssignedByUser(ByVal userId As Long, ByVal taskState As EkEnumeration.TaskState) As TaskData()
        Dim oTasks As Jallavik.Cms.Content.EkTasks
        Dim oRet As TaskData() = Nothing
        Dim indx As Integer = 0
        Dim oEkTask As Jallavik.Cms.Content.EkTask

        Try
            oEkTask = New Jallavik.Cms.Content.EkTask(Me.RequestInformationRef)
            ' Same query code 7 as the overload above; only the state argument changes from -1 to
            ' the given state's integer value.
            oTasks = oEkTask.GetTasks(-1, userId, CInt(taskState), 7, "", 0, Nothing, "")
            If (oTasks IsNot Nothing AndAlso oTasks.Count > 0) Then
                ReDim oRet(oTasks.Count)
                For indx = 1 To oTasks.Count
                    oRet(indx) = oTasks(indx)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

#End Region

#Region "Task Category"

    ''' <summary>
    ''' Tasks administrator uses tasks category to group tasks of similar type together.<br/>
    ''' A Task Category can contain one or more Task Types.<br/>
    ''' Tasks Administrator works with each Task Type individually, and<br/>
    ''' the Task Category level just provides a way to logically group them.<br/>
    ''' e.g. A Task Category can be Web Site Development which can have the following tasks types:<br/>
    ''' (Design User Interface, Design Data Architecture, Develop User Controls) for an intranet website.<br/>
    ''' </summary>
    ''' <returns>TaskCategoryData() - An array of Task Category objects</returns>
    Public Function GetAllCategories() As TaskCategoryData()
        Dim categoryList As Microsoft.VisualBasic.Collection
        Dim oRet As TaskCategoryData() = Nothing
        Dim indx As Integer = 0

        Try
            categoryList = EkTaskTypeRef.SelectAllCategory
            ' SelectAllCategory yields a Collection whose items are themselves Collections, one
            ' per category.
            If (categoryList IsNot Nothing AndAlso categoryList.Count > 0) Then
                For Each l As Microsoft.VisualBasic.Collection In categoryList
                    If (l IsNot Nothing AndAlso l.Count > 0) Then
                        ' The array grows by one slot only for non-empty entries, so indexes stay
                        ' dense from 0. Null or empty entries are skipped, and the result is
                        ' Nothing when no category qualifies.
                        ReDim Preserve oRet(indx)
                        oRet(indx) = New TaskCategoryData()
                        oRet(indx) = Me.ConvertToTaskCategoryData(l)
                        indx = indx + 1
                    End If
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (oRet)
    End Function

    ''' <summary>
    ''' Get all task types
    ''' </summary>
    ''' <param name="CategoryID">Gets all task types whose category id matches.</param>
    ''' <returns></returns>
    Private Function GetAllTaskTypes(ByVal CategoryID As Long) As Microsoft.VisualBasic.Collection
        Dim allTaskTypes As Microsoft.VisualBasic.Collection = Nothing

        Try
            ' Returns the raw Collection from EkTaskTypeRef unchanged, with no conversion into
            ' TaskTypeData.
            allTaskTypes = EkTaskTypeRef.SelectAllTaskTypes(CategoryID)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return allTaskTypes
    End Function

    ''' <summary>
    ''' Get a Task Category by categoryID.
    ''' </summary>
    ''' <param name="categoryID"></param>
    ''' <returns>TaskCategoryData</returns>
    Public Function GetTaskCategory(ByVal categoryID As Long) As TaskCategoryData
        Dim oEktask As EkTaskType
        Dim returnValue As TaskCategoryData = Nothing

        Try
            oEktask = EkTaskTypeRef
            ' ConvertToTaskCategoryData returns Nothing for a null or empty Collection, so an
            ' unknown id gives Nothing rather than an exception from the conversion.
            returnValue = ConvertToTaskCategoryData(oEktask.GetCategoryById(categoryID))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Intended for internal use only.
    ''' Change a Task Category's title.
    ''' </summary>
    ''' <param name="categoryId">category identifier </param>
    ''' <param name="title">The new title</param>
    ''' <returns>boolean</returns>
    Public Function UpdateTaskCategory(ByVal categoryId As Long, ByVal title As String) As Boolean
        Dim retValue As Boolean
        Dim oEkTask As EkTaskType

        Try
            oEkTask = EkTaskTypeRef
            ' The method returns the negation of EkTaskType.UpdateTaskCategory's result, so
            ' callers get True when that call returns False.
            retValue = Not oEkTask.UpdateTaskCategory(categoryId, title)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (retValue)
    End Function

    ''' <summary>
    ''' Intended for internal use only.
    ''' </summary>
    ''' <param name="title"></param>
    ''' <returns></returns>
    Public Function AddTaskCategory(ByVal title As String) As Long
        ' A category is created through AddTaskType with an empty description, category id 0 and
        ' active True, so the returned value is whatever id AddTaskType produces.
        Return AddTaskType(title, "", 0, True)
    End Function


    ''' <summary>
    ''' Intended for internal use only.
    ''' Delete a Task Category.
    ''' All Task Types that refer to this Task Category will also be deleted.
    ''' Will also delete any task items that were assigned to a task type that was assigned to this task category.
    ''' </summary>
    ''' <param name="categoryId">category identifier </param>
    ''' <returns>boolean</returns>
    Public Function DeleteTaskCategory(ByVal categoryId As Long) As Boolean
        ' Category deletion goes through the same path as task-type deletion, with the category id
        ' passed as the type id, so it also inherits that method's negated result.
        Return DeleteTaskType(categoryId)
    End Function

    Private Function ConvertToTaskCategoryData(ByVal category As Microsoft.VisualBasic.Collection) As TaskCategoryData
        Dim returnValue As TaskCategoryData = Nothing
        Dim indx As Integer = 0

        ' A null or empty Collection yields Nothing. Otherwise the category's id and title are
        ' read from the task_type_id and task_type_title keys, the same keys the type conversion
        ' uses.
        If (category IsNot Nothing AndAlso category.Count > 0) Then
            returnValue = New TaskCategoryData
            returnValue.IsActive = CBool(category("active"))
            returnValue.ID = CLng(category("task_type_id"))
            returnValue.Title = CStr(category("task_type_title"))
            ' The nested all_task_type entry holds one Collection per type; CType fails if that
            ' entry holds something else.
            Dim tycoll As Microsoft.VisualBasic.Collection = CType(category("all_task_type"), Microsoft.VisualBasic.Collection)

            Dim tydata() As TaskTypeData = Nothing
            ' Types stays Nothing when the category has no types; otherwise it is a dense array
            ' built with ReDim Preserve, one slot per nested Collection.
            If (tycoll IsNot Nothing AndAlso tycoll.Count > 0) Then
                For Each tyc As Microsoft.VisualBasic.Collection In tycoll
                    ReDim Preserve tydata(indx)
                    tydata(indx) = New TaskTypeData()
                    tydata(indx) = Me.ConvertToTaskTypeData(tyc)
                    indx = indx + 1
                Next

            End If
            returnValue.Types = tydata
        End If

        Return returnValue
    End Function
#End Region

#Region "Task Types"

    Private Function ConvertToTaskTypeData(ByVal colTaskType As Microsoft.VisualBasic.Collection) As TaskTypeData
        ' Each field is read by key with CInt, CLng or CStr, so a missing key or a null value
        ' under a key makes the conversion throw; the keys must match what EkTaskType returns.
        Return New TaskTypeData() With {.Active = CInt(colTaskType("active")),
                .ID = CLng(colTaskType("task_type_id")),
                .Title = CStr(colTaskType("task_type_title")),
                .CategoryID = CLng(colTaskType("admin_only_change")),
                .Description = CStr(colTaskType("task_type_description"))}
    End Function

    ''' <summary>
    ''' Get a Task Type by id.
    ''' </summary>
    ''' <param name="taskTypeId">task type identifier </param>
    ''' <returns>TaskTypeData</returns>
    Public Function GetTaskType(ByVal taskTypeId As Long) As TaskTypeData

        Dim oEktask As EkTaskType
        Dim returnValue As TaskTypeData = Nothing

        Try
            oEktask = EkTaskTypeRef
            ' Unlike the category conversion, ConvertToTaskTypeData does no null check, so a
            ' Nothing result from GetTaskTypeByID goes straight into the key lookups.
            returnValue = ConvertToTaskTypeData(oEktask.GetTaskTypeByID(taskTypeId))

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Intended for internal use only.
    ''' Deletes a Task Type.
    ''' Will also delete any task items that were assigned to the task type.
    ''' </summary>
    ''' <param name="taskTypeId">task type identifier</param>
    ''' <returns>boolean</returns>
    Public Function DeleteTaskType(ByVal taskTypeId As Long) As Boolean

        Dim retValue As Boolean
        Dim oEktask As EkTaskType

        Try
            oEktask = EkTaskTypeRef
            ' As in UpdateTaskCategory, the result is the negation of what EkTaskType returns.
            retValue = Not oEktask.DeleteTaskType(taskTypeId)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' Intended for internal use only.
    ''' Update a Task Type.
    ''' </summary>
    ''' <remarks>
    ''' Calls the function EkTaskType.UpdateTaskType
    ''' </remarks>
    ''' <param name="taskTypeId">task type identifier </param>
    ''' <param name="title">new title of task type</param>
    ''' <param name="description">new description of task type</param>
    ''' <param name="active">active status</param>
    ''' <returns></returns>
    Public Function UpdateTaskType(ByVal taskTypeId As Long, ByVal title As String, ByVal description As String, ByVal active As Boolean) As Boolean
        Dim retValue As Boolean
        Dim oEktask As EkTaskType

        Try
            oEktask = EkTaskTypeRef
            ' The same negation rule applies: True is returned when EkTaskType.UpdateTaskType
            ' returns False.
            retValue = Not oEktask.UpdateTaskType(taskTypeId, title, description, active)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (retValue)
    End Function

    ''' <summary>
    ''' Intended for internal use only.
    ''' Add a new Task Type
    ''' </summary>
    ''' <remarks>
    ''' Calls the function EkTaskType.AddTaskType
    ''' </remarks>
    ''' <returns>ID of newly created task</returns>
    Public Function AddTaskType(ByVal title As String, ByVal description As String, ByVal categoryId As Long, ByVal active As Boolean) As Long

        ' retValue is an Object starting at 0 and is handed to AddTaskType as its last argument.
        ' If that call does not replace it, or the handler returns after an exception, the method
        ' returns 0.
        Dim retValue As Object = 0

        Try
            EkTaskTypeRef.AddTaskType(title, description, categoryId, active, retValue)
            ' The value is converted to Long when present, and again on return, so a numeric
            ' string such as "17" becomes 17.
            If Not retValue Is Nothing Then
                retValue = CLng(retValue)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (CLng(retValue))
    End Function

#End Region

#Region "Helper functions"

    Private Function ConvertArrayToString(ByVal items() As Long) As String
        Dim retItem As String = ""
        ' Builds a leading-comma list and then trims it, e.g. {5, 9} gives ",5,9" and then "5,9";
        ' an empty array returns "".
        If (items.Length > 0) Then
            For Each i As Long In items
                retItem = retItem & "," & i.ToString()
            Next

            If (retItem <> "") Then
                retItem = retItem.TrimStart(",")
            End If
        End If
        Return (retItem)
    End Function


    Private Sub CopyTaskDataToEkTask(ByVal data As TaskData, ByRef task As EkTask)
        ' Every property is copied one to one, including TaskID, State and the display-date
        ' fields, so any field added to TaskData must also be added here or AddTask and UpdateTask
        ' will not see it.
        task.AssignedByUser = data.AssignedByUser
        task.AssignedByUserID = data.AssignedByUserID
        task.AssignedToUser = data.AssignedToUser
        task.AssignedToUserGroup = data.AssignedToUserGroup
        task.AssignedToUserID = data.AssignedToUserID
        task.AssignToUserGroupID = data.AssignToUserGroupID
        task.CommentDisplayName = data.CommentDisplayName
        task.CommentEmail = data.CommentEmail
        task.CommentURI = data.CommentURI
        task.ContentID = data.ContentID
        task.ContentLanguage = data.ContentLanguage
        task.ContentTitle = data.ContentTitle
        task.ContentType = data.ContentType
        task.CreatedByUser = data.CreatedByUser
        task.CreatedByUserID = data.CreatedByUserID
        task.DateCreated = data.DateCreated
        task.DateModified = data.DateModified
        task.Description = data.Description
        task.DisplayDateCreated = data.DisplayDateCreated
        task.DisplayDateModified = data.DisplayDateModified
        task.DueDate = data.DueDate
        task.ImpersonateUser = data.ImpersonateUser
        task.Language = data.Language
        task.LanguageID = data.LanguageID
        task.LastComment = data.LastComment
        task.ParentID = data.ParentID
        task.Priority = data.Priority
        task.StartDate = data.StartDate
        task.State = data.State
        task.Status = data.Status
        task.TaskID = data.TaskID
        task.TaskTitle = data.TaskTitle
        task.TaskTypeID = data.TaskTypeID
        task.UserInfo = data.UserInfo
        task.FolderId = data.FolderId
    End Sub

#End Region
End Class
