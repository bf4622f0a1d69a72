' Declares a decline operation taking an identifier and a reason, with no transaction parameter.
Namespace Common.Behaviors.Content
    Public Interface IDeclineBehavior
        Sub Decline(ByVal Id As Long, ByVal reason As String)
    End Interface
End Namespace
