' Manages task categories (listing, reading, adding, renaming and deleting) by filling the
' inherited taskAPI field from TaskApiInstance and delegating. After every call,
' restoreActualUserID for the Task instance type runs in a Finally.
Imports Jallavik.Cms.Common

Namespace API.Task
    Public Class TaskCategory
        Inherits Common

        Public Function GetAllCategories() As TaskCategoryData()
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetAllCategories())
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        Public Function GetTaskCategory(ByVal categoryID As Long) As TaskCategoryData
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.GetTaskCategory(categoryID))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Replaces the title of categoryId and returns the task API's Boolean.
        ''' </summary>
        Public Function UpdateTaskCategory(ByVal categoryId As Long, ByVal title As String) As Boolean
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.UpdateTaskCategory(categoryId, title))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Long the task API gives back for the new category title.
        ''' </summary>
        Public Function AddTaskCategory(ByVal title As String) As Long
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.AddTaskCategory(title))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

        ''' <summary>
        ''' Returns the task API's Boolean for removing categoryId.
        ''' </summary>
        Public Function DeleteTaskCategory(ByVal categoryId As Long) As Boolean
            Try
                taskAPI = Me.TaskApiInstance
                Return (taskAPI.DeleteTaskCategory(categoryId))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Task)
            End Try
        End Function

    End Class
End Namespace
