' Declares one copy operation that takes identifiers, a language and two flags, runs inside the
' caller's transaction, and returns a Long.
Imports System.Data
Namespace Common.Behaviors.Content
    Public Interface ICopyBehavior
        Function Copy(ByVal id As Long, ByVal languageId As Integer, ByVal targetFolderID As Long, ByVal setPublished As Boolean, ByVal communityOverride As Boolean, ByVal transaction As IDbTransaction) As Long
    End Interface
End Namespace
