' Exposes lookup, add, update and delete operations on task types by forwarding each call to the
' TaskApiInstance inherited from Common. Each method stores that instance in the shared taskAPI
' field, makes one call with its arguments unchanged, and returns the callee's result as is. A
' Finally block then calls restoreActualUserID with the Task instance type, so that step runs
' whether the call returns or throws.
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Common.EkEnumeration


Namespace API.Task
Public Class TaskCategoryType
    Inherits Common

    Public Function GetTaskType(ByVal taskTypeId As Long) As TaskTypeData
        Try
            taskAPI = TaskApiInstance
            ' The return value is computed before the Finally block runs, so restoreActualUserID
            ' cannot change what the caller receives.
            Return taskAPI.GetTaskType(taskTypeId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.Task)
        End Try
    End Function

    Public Function DeleteTaskType(ByVal taskTypeId As Long) As Boolean
        Try
            taskAPI = TaskApiInstance
            Return taskAPI.DeleteTaskType(taskTypeId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.Task)
        End Try
    End Function

    Public Function UpdateTaskType(ByVal taskTypeId As Long, ByVal title As String, ByVal description As String, ByVal active As Boolean) As Boolean
        Try
            taskAPI = TaskApiInstance
            Return taskAPI.UpdateTaskType(taskTypeId, title, description, active)
        Finally
            restoreActualUserID(CmsApi.InstanceType.Task)
        End Try
    End Function

    Public Function AddTaskType(ByVal title As String, ByVal description As String, ByVal categoryId As Long, ByVal active As Boolean) As Long
        Try
            taskAPI = TaskApiInstance
            Return taskAPI.AddTaskType(title, description, categoryId, active)
        Finally
            restoreActualUserID(CmsApi.InstanceType.Task)
        End Try
    End Function

End Class
End Namespace
