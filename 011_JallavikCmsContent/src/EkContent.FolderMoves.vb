''' <summary>
''' The folder and content moves, copies and history purges that the business objects (005's
''' FolderManager and Content) and 004's ContentAPI call on EkContent.
''' </summary>
Partial Public Class EkContent

    ''' <summary>The folder's child folders, ordered by name.</summary>
    Public Function GetChildFolders(ByVal Id As Long, ByVal Recursive As Boolean) As FolderData()
        Return GetChildFolders(Id, Recursive, EkEnumeration.FolderOrderBy.Name)
    End Function

    ''' <summary>
    ''' Purges the content history of a folder. The Collection holds FolderID, PurgeDate, Recursive
    ''' and IncludePublished; the folder list (the folder, and with Recursive its child folders) and
    ''' the request type are added where the caller gave none.
    ''' </summary>
    Public Function PurgeContentHitory(ByVal infoObj As Collection) As Boolean
        If Not infoObj.Contains("RequestType") Then infoObj.Add("folder", "RequestType")
        If Not infoObj.Contains("ContentID") Then infoObj.Add(0L, "ContentID")
        If Not infoObj.Contains("strFolderIds") Then
            Dim folderId As Long = CLng(infoObj("FolderID"))
            Dim ids As New List(Of String) From {folderId.ToString()}
            If CBool(infoObj("Recursive")) Then
                For Each child As FolderData In If(GetChildFolders(folderId, True), New FolderData() {})
                    ids.Add(child.Id.ToString())
                Next
            End If
            infoObj.Add(String.Join(",", ids), "strFolderIds")
        End If
        Return New DataIO.EkContentRW(m_RequestInfo).PurgeContentHitory(infoObj)
    End Function

    ''' <summary>
    ''' Moves the content items (a comma-separated id list) to the folder. An item moves in every
    ''' language, so the language list does not narrow it.
    ''' </summary>
    Public Sub MoveContent(ByVal ContentIds As String, ByVal ContentLanguages As String, ByVal FolderId As Long)
        Dim rw As New DataIO.EkContentRW(m_RequestInfo)
        For Each id As String In Convert.ToString(ContentIds).Split(","c)
            If id.Trim().Length > 0 Then rw.MoveContentToFolder(CLng(id.Trim()), FolderId, False)
        Next
    End Sub

    Public Sub MoveFolder(ByVal sourceFolderId As Long, ByVal destinationFolderId As Long, ByVal breakInheritance As Boolean)
        Call New DataIO.EkContentRW(m_RequestInfo).MoveFolder(sourceFolderId, destinationFolderId, breakInheritance)
    End Sub

    ''' <summary>
    ''' Copies the folder and its child folders under the destination; with copyItems each folder's
    ''' content comes along (all languages, unpublished). The child list is read before the copy is
    ''' made, so a folder copied into itself is copied once.
    ''' </summary>
    Public Sub CopyFolder(ByVal sourceFolderId As Long, ByVal destinationFolderId As Long, ByVal breakInheritance As Boolean, ByVal copyItems As Boolean)
        Dim rw As New DataIO.EkContentRW(m_RequestInfo)
        Dim children As List(Of Long) = rw.GetChildFolderIds(sourceFolderId)
        Dim copyId As Long = rw.CopyFolderRow(sourceFolderId, destinationFolderId, breakInheritance)
        If copyItems Then
            For Each contentId As Long In rw.GetFolderContentIds(sourceFolderId)
                CopyAllLanguageContent(contentId, copyId, False)
            Next
        End If
        For Each childId As Long In children
            CopyFolder(childId, copyId, False, copyItems)
        Next
    End Sub

End Class
