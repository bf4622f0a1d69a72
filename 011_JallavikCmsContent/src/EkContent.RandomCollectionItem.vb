''' <summary>
''' EkContent members that 008's ApiSupport calls and no file of 011 defines.
''' </summary>
Partial Public Class EkContent

    Private Shared ReadOnly RandomItems As New Random()

    ''' <summary>
    ''' One item of the collection, picked at random among its items (staged ones in preview,
    ''' else published); Nothing when the collection holds none.
    ''' </summary>
    Public Function GetRandomItemByColId(ByVal CollectionID As Long, ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean) As CollectionItem
        Dim items As CollectionItem() = GetEcmCollectionItems(CollectionID, GetHtml, PreviewMode, If(PreviewMode, ContentResultType.Staged, ContentResultType.Published))
        If items Is Nothing OrElse items.Length = 0 Then
            Return Nothing
        End If
        SyncLock RandomItems
            Return items(RandomItems.Next(items.Length))
        End SyncLock
    End Function

End Class
