''' <summary>
''' Three values numbered 0 to 2; an unset variable holds upload.
''' </summary>
Public Enum SyncDirection
    upload
    download
    bidirectional
End Enum
