''' <summary>
''' Three values numbered 0 to 2; an unset variable holds none.
''' </summary>
Public Enum ScopeFilter
    none
    include
    exclude
End Enum
