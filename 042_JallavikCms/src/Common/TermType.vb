' Defines two term kinds pinned to 0 and 1, so reordering members keeps these numbers.
Namespace Common
    Public Enum TermType As Integer
        SingleTerm = 0
        SetTerm = 1
    End Enum
End Namespace
