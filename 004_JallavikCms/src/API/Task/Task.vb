' Provides task operations: creating, updating, deleting, reading, changing state and assigning
' tasks to users or user groups. Every member fills the inherited taskAPI field from
' TaskApiInstance and forwards its arguments unchanged to the method of the same name. It then
' calls restoreActualUserID with the Task instance type in a Finally block, so this runs after the
' task call whether it returns or throws, and any exception still reaches the caller. Overloads
' differ only in the extra arguments they pass on, such as a permanent-delete flag, an assigning
' user id or a task state filter.
Imports Jallavik.Cms.Common

Namespace API.Task
    Public Class Task
        Inherits Common

        ''' <summary>
        ''' data is ByRef; if taskAPI.AddTask also takes it by reference, any object it assigns
        ''' there is what the caller holds afterwards. The Boolean returned is the task API's
        ''' result.
        ''' </summary>
        Public Function AddTask(ByRef data As TaskData) As Boolean
            Dim retVal As Boolean = True

            Try
                taskAPI = Me.TaskApiInstance
                retVal = taskAPI.AddTask(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try

            Return retVal
        End Function

        ''' <summary>
        ''' Same ByRef handling as AddTask, applied to an existing task.
        ''' </summary>
        Public Function UpdateTask(ByRef data As TaskData) As Boolean
            Dim retVal As Boolean = True

            Try
                taskAPI = Me.TaskApiInstance
                retVal = taskAPI.UpdateTask(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try

            Return retVal
        End Function

        ''' <summary>
        ''' Single-task delete without a permanence flag; how that case is treated is decided by the
        ''' task API's own overload.
        ''' </summary>
        Public Function DeleteTask(ByVal taskId As Long) As Boolean
            Dim retVal As Boolean = True

            Try
                taskAPI = Me.TaskApiInstance
                retVal = taskAPI.DeleteTask(taskId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try

            Return (retVal)
        End Function

        ''' <summary>
        ''' Permanently is forwarded as given, selecting the task API overload that takes the flag.
        ''' </summary>
        Public Function DeleteTask(ByVal taskId As Long, ByVal Permanently As Boolean) As Boolean
            Dim retVal As Boolean = True

            Try
                taskAPI = Me.TaskApiInstance
                retVal = taskAPI.DeleteTask(taskId, Permanently)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try

            Return (retVal)
        End Function

        ''' <summary>
        ''' The whole id array is forwarded in one call rather than looped here, so the single
        ''' Boolean covers the batch as the task API reports it.
        ''' </summary>
        Public Function DeleteTasks(ByVal taskId() As Long) As Boolean
            Dim retVal As Boolean = True

            Try
                taskAPI = Me.TaskApiInstance
                retVal = taskAPI.DeleteTasks(taskId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try

            Return (retVal)
        End Function

        ''' <summary>
        ''' Batch delete with the permanence flag applied to every id in the array.
        ''' </summary>
        Public Function DeleteTasks(ByVal taskId() As Long, ByVal Permanently As Boolean) As Boolean
            Dim retVal As Boolean = True

            Try
                taskAPI = Me.TaskApiInstance
                retVal = taskAPI.DeleteTasks(taskId, Permanently)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try

            Return (retVal)
        End Function

        ''' <summary>
        ''' Returns the task API's TaskData for taskId unchanged.
        ''' </summary>
        Public Function GetTask(ByVal taskId As Long) As TaskData
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTask(taskId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' No filter arguments, so the set returned is whatever the task API's parameterless
        ''' GetTasks yields.
        ''' </summary>
        Public Function GetTasks() As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasks())
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' folderId is an array, so several folders go to the task API in one call.
        ''' </summary>
        Public Function GetTasks(ByVal folderId() As Long) As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasks(folderId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Returns the state as an EkEnumeration.TaskState value.
        ''' </summary>
        Public Function GetTaskState(ByVal taskId As Long) As Cms.Common.EkEnumeration.TaskState
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTaskState(taskId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Boolean the task API gives for the state change.
        ''' </summary>
        Public Function SetStateForTask(ByVal taskId As Long, ByVal newTaskState As EkEnumeration.TaskState) As Boolean
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.SetStateForTask(taskId, newTaskState))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' This form leaves out the assigning user; the three-argument overload passes
        ''' assignByUserId explicitly.
        ''' </summary>
        Public Function AssignTaskToUser(ByVal taskId As Long, ByVal assignToUserId As Long) As Boolean
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.AssignTaskToUser(taskId, assignToUserId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        Public Function AssignTaskToUser(ByVal taskId As Long, ByVal assignToUserId As Long, ByVal assignByUserId As Long) As Boolean
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.AssignTaskToUser(taskId, assignToUserId, assignByUserId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Group counterpart of AssignTaskToUser; assignToUsergroup is a group id.
        ''' </summary>
        Public Function AssignTaskToUsergroup(ByVal taskId As Long, ByVal assignToUsergroup As Long) As Boolean
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.AssignTaskToUsergroup(taskId, assignToUsergroup))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        Public Function AssignTaskToUsergroup(ByVal taskId As Long, ByVal assignToUsergroup As Long, ByVal assignByUserId As Long) As Boolean
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.AssignTaskToUsergroup(taskId, assignToUsergroup, assignByUserId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Lists tasks assigned to userId; the overload below adds a TaskState filter.
        ''' </summary>
        Public Function GetTasksAssignedToUser(ByVal userId As Long) As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasksAssignedToUser(userId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        Public Function GetTasksAssignedToUser(ByVal userId As Long, ByVal taskState As Cms.Common.EkEnumeration.TaskState) As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasksAssignedToUser(userId, taskState))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Lists tasks assigned to the group groupId; a TaskState filter is available in the next
        ''' overload.
        ''' </summary>
        Public Function GetTasksAssignedToUsergroup(ByVal groupId As Long) As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasksAssignedToUsergroup(groupId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        Public Function GetTasksAssignedToUsergroup(ByVal groupId As Long, ByVal taskState As EkEnumeration.TaskState) As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasksAssignedToUsergroup(groupId, taskState))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Lists tasks by their assigning user rather than their assignee.
        ''' </summary>
        Public Function GetTasksAssignedByUser(ByVal userId As Long) As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasksAssignedByUser(userId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        Public Function GetTasksAssignedByUser(ByVal userId As Long, ByVal taskState As EkEnumeration.TaskState) As TaskData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTasksAssignedByUser(userId, taskState))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

    End Class
End Namespace
