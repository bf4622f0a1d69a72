' Declares two move overloads that both take the caller's transaction; the longer one adds the
' bCommunityOverride and bSetOriginalFolder flags.
Namespace Common.Behaviors.Content
    Public Interface IMoveBehavior
        Sub Move(ByVal id As Long, ByVal folderId As Long, ByVal transaction As System.Data.IDbTransaction)
        Sub Move(ByVal id As Long, ByVal folderId As Long, ByVal transaction As System.Data.IDbTransaction, ByVal bCommunityOverride As Boolean, ByVal bSetOriginalFolder As Boolean)
    End Interface
End Namespace
