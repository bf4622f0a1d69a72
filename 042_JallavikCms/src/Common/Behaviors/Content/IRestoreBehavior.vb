' Declares one restore operation taking an item identifier and a version identifier.
Namespace Common.Behaviors.Content
    Public Interface IRestoreBehavior
        Sub Restore(ByVal Id As Long, ByVal versionId As Long)
    End Interface
End Namespace
