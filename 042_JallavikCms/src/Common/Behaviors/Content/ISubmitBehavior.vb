' Declares two submit overloads that both use the caller's transaction; the longer one adds an old
' folder identifier and a firstLink string.
Namespace Common.Behaviors.Content
    Public Interface ISubmitBehavior
        Sub Submit(ByVal id As Long, ByVal folderId As Long, ByVal transaction As System.Data.IDbTransaction)
        Sub Submit(ByVal id As Long, ByVal folderId As Long, ByVal oldFolderId As Long, ByVal firstLink As String, ByVal transaction As System.Data.IDbTransaction)
    End Interface
End Namespace
