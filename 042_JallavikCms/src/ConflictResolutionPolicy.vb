
''' <summary>
''' Three choices numbered 0 to 2; ApplicationDefined is the default value.
''' </summary>
Public Enum ConflictResolutionPolicy
    ApplicationDefined
    DestinationWins
    SourceWins
End Enum
