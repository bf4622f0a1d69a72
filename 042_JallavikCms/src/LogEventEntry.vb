''' <summary>
''' Four public fields: visitor id, user id, event name and timestamp.
''' </summary>
Public Structure LogEventEntry
    Dim VisitorID As String
    Dim UserID As Long
    Dim EventName As String
    Dim Timestamp As DateTime
End Structure
