Public Interface IPermission
    Function IsAllowed(
        ByVal ObjectId As Long,
        ByVal ObjectLanguage As Integer,
        ByVal RequestType As String,
        ByVal PermisionType As String,
        Optional ByVal CallerId As Long = 0
    ) As Boolean
End Interface 'IPermission
