' Declares a single delete operation that runs within a transaction the caller supplies.
Namespace Common.Behaviors.Content
    Public Interface IDeleteBehavior
        Sub Delete(ByVal id As Long, ByVal transaction As System.Data.IDbTransaction)
    End Interface
End Namespace
