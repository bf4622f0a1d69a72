' Declares a check-in contract with two overloads: one also names an asset file, and both join the
' caller's transaction.
Imports System.Data

Namespace Common.Behaviors.Content
    Public Interface ICheckInBehavior
        Sub CheckIn(ByVal id As Long, ByVal assetFileName As String, ByVal transaction As IDbTransaction)
        Sub CheckIn(ByVal id As Long, ByVal transaction As System.Data.IDbTransaction)
    End Interface
End Namespace
