' Declares one ownership operation taking an item identifier, a user identifier and a transaction.
Namespace Common.Behaviors.Content
    Public Interface ITakeOwnershipBehavior
        Sub TakeOwnershipForAdmin(ByVal id As Long, ByVal userId As Long, ByVal transaction As System.Data.IDbTransaction)
    End Interface
End Namespace
