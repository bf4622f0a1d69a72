''' <summary>
''' Declares one method that takes a task history collection, typed as Object.
''' </summary>
Public Interface IGetTaskHistoryCol
    Sub GetTaskHistoryCollection(ByVal coll As Object)
End Interface 'IGetTaskHistoryCol
