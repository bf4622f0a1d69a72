''' <summary>
''' Declares two methods taking a collection as Object; one also takes a user ID and an all-authors
''' flag.
''' </summary>
Public Interface IGetTasks
    Sub GetTasksCollection(ByVal coll As Object, ByVal userID As Long, ByVal checkForAllAuthors As Boolean)
    Sub GetTopicReplies(ByVal coll As Object)
End Interface 'IGetTasks
