''' <summary>
''' Defines a yes/no permission check for an object in one language, with caller id 0 when omitted,
''' plus add and delete hooks for image-tool assets by filename.
''' </summary>
Public Interface IPermission
    Function IsAllowed(
        ByVal ObjectId As Long,
        ByVal ObjectLanguage As Integer,
        ByVal RequestType As String,
        ByVal PermisionType As String,
        Optional ByVal CallerId As Long = 0
    ) As Boolean
    Sub AddAssetForImageTool(ByVal OldFilename As String, ByVal NewFilename As String)
    Sub DeleteAssetForImageTool(ByVal Filename As String)
End Interface 'IPermission
