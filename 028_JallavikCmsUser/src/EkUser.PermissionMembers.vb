''' <summary>
''' The IPermission members of EkUser (the caller's permissions, as the site reads them) and the
''' user's custom properties.
''' </summary>
Partial Public NotInheritable Class EkUser

    ''' <summary>The kinds of directory object FormatDisplayName formats: a user (0) or a user group (1).</summary>
    Public Enum eUserType
        user = 0
        Group = 1
    End Enum

    ''' <summary>
    ''' Whether the caller (CallerId, else this instance's caller) holds PermisionType (add,
    ''' edit, delete, restore, readonly, ..., isloggedin, isadmin) on the object. The internal
    ''' admin account holds every permission.
    ''' </summary>
    Public Function IsAllowed(ByVal ObjectId As Long, ByVal ObjectLanguage As Integer, ByVal RequestType As String, ByVal PermisionType As String, Optional ByVal CallerId As Long = 0) As Boolean Implements DataIO.IPermission.IsAllowed
        If CallerId = 0 Then
            CallerId = m_iCallerId
        End If
        If CallerId = EkEnumeration.UserGroups.InternalAdmin Then
            Return True
        End If
        Dim perms As Hashtable = New Site.EkSite(m_RequestInfo).GetPermissions(CallerId, ObjectId, ObjectLanguage, RequestType, Nothing)
        Select Case PermisionType.ToLowerInvariant()
            Case "add" : Return CBool(perms("Add"))
            Case "edit" : Return CBool(perms("Edit"))
            Case "delete" : Return CBool(perms("Delete"))
            Case "restore" : Return CBool(perms("Restore"))
            Case "readonly" : Return CBool(perms("ReadOnly"))
            Case "readonlylib" : Return CBool(perms("ReadOnlyLib"))
            Case "addtoimagelib" : Return CBool(perms("AddToImageLib"))
            Case "addtofilelib" : Return CBool(perms("AddToFileLib"))
            Case "addtohyperlinklib" : Return CBool(perms("AddToHyperlinkLib"))
            Case "addtoquicklinklib" : Return CBool(perms("AddToQuicklinkLib"))
            Case "overwritelib" : Return CBool(perms("OverwriteLib"))
            Case "isloggedin" : Return CBool(perms("IsLoggedIn"))
            Case "isadmin" : Return CBool(perms("IsAdmin"))
            Case Else : Return False
        End Select
    End Function

    Public Sub AddAssetForImageTool(ByVal OldFilename As String, ByVal NewFilename As String) Implements DataIO.IPermission.AddAssetForImageTool
        Call New DataIO.EkLibraryRW(m_RequestInfo).AddAssetForImageTool(OldFilename, NewFilename)
    End Sub

    Public Sub DeleteAssetForImageTool(ByVal Filename As String) Implements DataIO.IPermission.DeleteAssetForImageTool
        Call New DataIO.EkLibraryRW(m_RequestInfo).DeleteAssetForImageTool(Filename)
    End Sub

    ''' <summary>The user's custom properties, a value per property (several values joined by commas).</summary>
    Public Function GetUserCustomProperties(ByVal UserId As Long) As CustomAttribute()
        Return UserRw.GetUserCustomProperties(UserId)
    End Function

End Class
