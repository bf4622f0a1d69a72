' Extends the EkContent class with content, comment and folder operations, most of which build a
' DataIO.EkContentRW from m_RequestInfo for the single call, hand it the work and pass any
' exception to EkException.ThrowException. RemoveContentFromEcmCollections reads the item's folder
' and the ECM collections holding it, then walks up that folder's ancestors to decide which
' memberships stay. The comment methods relay straight to the same-named data-layer methods. The
' AddContent overloads form a chain: each shorter signature fills in defaults and calls a longer
' one, so every add ends in the overload after the one taking the searchable flag.
Imports System
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Security
Imports Microsoft.VisualBasic

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Hands the folder ID to p_GetFolderTreeForUserID with True as its second argument and returns
    ''' that collection as it comes back.
    ''' </summary>
    Public Function GetFolderTreeForUserIDWithXMLInfo(ByVal lFolder As Long) As Collection
        Dim objTemp As Collection

        objTemp = p_GetFolderTreeForUserID(lFolder, True)


        Return objTemp
    End Function
    ''' <summary>
    ''' Keeps a content item in a collection only if the collection's folder is the item's own
    ''' folder, or if the collection is recursive and its folder is an ancestor of the item's
    ''' folder. Every other collection listing the item has the item deleted from it.
    ''' </summary>
    Public Function RemoveContentFromEcmCollections(ByVal ContentID As Long) As Boolean
        Dim objData As DataIO.EkContentRW
        Dim lstCollections As Collection
        Dim lstContentCollection As New Collection
        Dim lstFolderInfo As New Collection
        Try
            objData = New DataIO.EkContentRW(m_RequestInfo)

            ' Grab ContentInfo for our source document
            Dim lstContentInfo As Collection = objData.GetContentByID(ContentID, False, False, True)
            ' The item's folder is read once and stays fixed. Each collection is compared against
            ' it, and the ancestor walk starts from it.
            Dim lSourceFolderID As Long = CType(lstContentInfo("FolderID"), Long)

            ' Get the ecm collections
            lstCollections = objData.GetEcmCollectionsByContentID(ContentID)
            ' Each collection record is expected to carry FolderID, Recursive and CollectionID.
            ' removeStatus starts True for every collection and is cleared only by one of the two
            ' keep cases.
            For Each lstContentCollection In lstCollections
                Dim removeStatus As Boolean = True
                ' A collection in the item's own folder is kept whether or not it is recursive. A
                ' non-recursive collection in any other folder falls through and is removed.
                If (CType(lstContentCollection("FolderID"), Long) = lSourceFolderID) Then
                    removeStatus = False
                ElseIf (CType(lstContentCollection("Recursive"), Boolean) = True) Then
                    ' Walk up the parent folders looking for the collection's folder
                    Dim lFolderCursor As Long = lSourceFolderID
                    ' Example: the item is in folder 7, folder 7's parent is 3, and folder 3's
                    ' parent is 0. A recursive collection in folder 3 matches on the first step
                    ' and is kept. A recursive collection in folder 5 sees parents 3 and then 0.
                    ' The cursor then reaches 0, the loop ends, and that membership is removed.
                    While (lFolderCursor <> 0)
                        lstFolderInfo = objData.GetFolderInfov2_0(lFolderCursor, True, False, False)
                        ' The test uses the cursor's parent rather than the cursor itself. The
                        ' cursor's own folder was already checked, either at the folder comparison
                        ' above or as the parent on the previous step, so each pass tests exactly
                        ' one new ancestor.
                        If (CType(lstFolderInfo("ParentID"), Long) = CType(lstContentCollection("FolderID"), Long)) Then
                            removeStatus = False
                            Exit While
                        End If
                        ' lFolderCursor is the cursor for the walk, so lSourceFolderID still
                        ' holds the item's own folder.
                        lFolderCursor = CType(lstFolderInfo("ParentID"), Long)
                        ' A fresh collection is set up before the next lookup replaces it, so each
                        ' pass reads only the record just fetched.
                        lstFolderInfo = Nothing
                        lstFolderInfo = New Collection
                    End While
                End If
                ' Removal uses the collection's own ID together with the original ContentID, so
                ' only this one membership is dropped.
                If (removeStatus = True) Then ' The collection isn't in the selected Recursive collection, so delete the collection item
                    objData.DeleteContentFromEcmCollection(CType(lstContentCollection("CollectionID"), Long), ContentID)
                End If
            Next
            Return (False)
        Catch ex As Exception
            ' Any failure in a lookup or deletion is handed to the shared exception helper.
            ' Deletions already made for earlier collections in the loop are not undone here.
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            objData = Nothing
            lstCollections = Nothing
            lstContentCollection = Nothing
            lstFolderInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get all the child comments and replies for a parent group/comment which has not been marked deleted
    ''' </summary>
    ''' <returns>All child comments and replies which have not been marked deleted </returns>
    Public Function GetAllComments(ByVal CommentKeyId As Long, ByVal CommentId As Long, ByVal RefId As Long, ByVal RefType As String, ByVal UserID As Long, ByVal OrderBy As String) As Collection
        ' Starts as Nothing, and that is what comes back if the data call fails and control leaves
        ' the Catch block.
        Dim returnValue As Collection = Nothing
        Try
            Dim dataObject As New DataIO.EkContentRW(m_RequestInfo)
            ' The filtering of deleted entries and the ordering by OrderBy are left entirely to
            ' the data layer; this method passes all six arguments through unchanged.
            returnValue = dataObject.GetAllComments(CommentKeyId, CommentId, RefId, RefType, UserID, OrderBy)

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally

        End Try
        Return returnValue

    End Function

    ''' <summary>
    ''' Adds a comment
    ''' </summary>
    Public Function AddComment(ByVal CommentKeyId As Long, ByVal CommentId As Long, ByVal RefId As Long, ByVal RefType As String, ByVal UserID As Long, ByVal CommentText As String) As Long
        ' Holds the Long returned by the data layer; it stays 0 if that call fails and the Catch
        ' returns.
        Dim returnValue As Long

        Try
            Dim dataObject As New DataIO.EkContentRW(m_RequestInfo)
            ' CommentKeyId, CommentId, RefId and RefType are passed through as given to place the
            ' new comment; nothing is validated at this level.
            returnValue = dataObject.AddComment(CommentKeyId, CommentId, RefId, RefType, UserID, CommentText)

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return returnValue

    End Function

    ''' <summary>
    ''' Updates a comment with the new content when an update is requested
    ''' </summary>
    Public Function UpdateComment(ByVal CommentId As Long, ByVal CommentText As String)
        ' The function declares no return type, so it returns Object and passes on whatever
        ' dataObject.UpdateComment produces.
        Dim returnValue As Object = Nothing
        Try
            Dim dataObject As New DataIO.EkContentRW(m_RequestInfo)
            returnValue = dataObject.UpdateComment(CommentId, CommentText)

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally

        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Marks the comment as deleted
    ''' </summary>
    Public Function DeleteComment(ByVal CommentId As Long) As Integer
        ' The Integer from the data layer is returned as is; 0 is what remains if the call fails
        ' and control leaves the Catch.
        Dim returnValue As Integer = 0

        Try
            Dim dataObject As New DataIO.EkContentRW(m_RequestInfo)
            returnValue = dataObject.DeleteComment(CommentId)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally

        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' The shortest add fills in ContentID 0, XmlID -1 and TemplateID 0, then continues down the
    ''' chain.
    ''' </summary>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, _
    ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, _
    ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, _
    ByVal folderID As Long, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object) As Long

        Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
                SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, 0, -1, 0)

    End Function
    ''' <summary>
    ''' Same as the shortest form, except the caller's ContentID is kept; XmlID still defaults to -1
    ''' and TemplateID to 0.
    ''' </summary>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, _
    ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, _
    ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, _
    ByVal folderID As Long, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, ByVal ContentID As Long) As Long

        Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
                SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, ContentID, -1, 0)

    End Function
    ''' <summary>
    ''' Takes an XML and template choice but no ContentID, so 0 is passed in that position.
    ''' </summary>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, _
    ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, _
    ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, _
    ByVal folderID As Long, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, _
    ByVal XmlID As Long, ByVal TemplateID As Long) As Long

        Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
                SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, 0, XmlID, TemplateID)

    End Function
    ''' <summary>
    ''' Adds a content.
    ''' </summary>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, _
    ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, _
    ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, _
    ByVal folderID As Long, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, _
    ByVal ContentID As Long, ByVal XmlID As Long, ByVal TemplateID As Long) As Long

        ' Every add that names no content type ends up here. It is stored as plain Content with
        ' subtype Content, no manual alias, and the CheckIn add action.
        Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
                SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, ContentID, XmlID, TemplateID, _
                ContentType:=Common.EkEnumeration.CMSContentType.Content, SubType:=Common.EkEnumeration.CMSContentSubtype.Content, _
                manualAlias:="", contentAddAction:=Common.EkEnumeration.ContentAddAction.CheckIn)

    End Function
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, _
ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, _
ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, _
ByVal folderID As Long, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, _
ByVal ContentID As Long, ByVal XmlID As Long, ByVal TemplateID As Long, ByVal ContentType As Common.EkEnumeration.CMSContentType, _
ByVal SubType As Common.EkEnumeration.CMSContentSubtype, ByVal manualAlias As String, ByVal contentAddAction As Common.EkEnumeration.ContentAddAction) As Long

        ' Supplies CleanHtml as True for callers of the signature without it.
        Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
            SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, ContentID, XmlID, TemplateID, _
            ContentType, SubType, manualAlias, contentAddAction, True)

    End Function

    ''' <summary>
    ''' Adds a content.
    ''' </summary>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, _
                                       ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, _
                                       ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, _
                                       ByVal folderID As Long, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, _
                                       ByVal ContentID As Long, ByVal XmlID As Long, ByVal TemplateID As Long, ByVal ContentType As Common.EkEnumeration.CMSContentType, _
                                       ByVal subType As Common.EkEnumeration.CMSContentSubtype, ByVal manualAlias As String, _
                                       ByVal contentAddAction As Common.EkEnumeration.ContentAddAction, ByVal CleanHtml As Boolean) As Long
        ' Supplies IsSearchable as True, so only callers of the longer signatures can add
        ' unsearchable content.
        Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
                   SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, ContentID, XmlID, TemplateID, _
                   ContentType, subType, manualAlias, contentAddAction, CleanHtml, True)
    End Function


    ''' <summary>
    ''' AddContent
    ''' </summary>
    ''' <param name="IsSearchable">Whether content is searchable or not.</param>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, _
                                    ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, _
                                    ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, _
                                    ByVal folderID As Long, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, _
                                    ByVal ContentID As Long, ByVal XmlID As Long, ByVal TemplateID As Long, ByVal ContentType As Common.EkEnumeration.CMSContentType, _
                                    ByVal SubType As Common.EkEnumeration.CMSContentSubtype, ByVal manualAlias As String, _
                                    ByVal contentAddAction As Common.EkEnumeration.ContentAddAction, ByVal CleanHtml As Boolean, ByVal IsSearchable As Boolean) As Long
        ' The two branches differ only in the searchable argument, and each passes a value equal
        ' to IsSearchable. Both append the same four trailing arguments: False, 0, an empty string
        ' and 0.
        If IsSearchable = False Then
            Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
                       SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, ContentID, XmlID, TemplateID, _
                       ContentType, SubType, manualAlias, contentAddAction, CleanHtml, IsSearchable, False, 0, "", 0)
        Else
            Return AddContent(UserName, Password, Domain, Protocol, ContentTitle, ContentComment, ContentHtml, _
                       SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, ContentID, XmlID, TemplateID, _
                       ContentType, SubType, manualAlias, contentAddAction, CleanHtml, True, False, 0, "", 0)
        End If
    End Function

End Class
