Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Settings

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Menbers"
#End Region

#Region "Add/Update/Delete ECM Collection"
    'This method create a collection item, you must pass a navigation collection with required parameter 
    '  "FolderID, CollectionTitle, CollectionTemplate, CollectionDescription, Recursive, ApprovalRequired, EnableReplication"
    Public Function AddEcmCollectionItem(ByVal navObj As Collection) As Boolean
        Dim EcmRW As EkContentRW
        Dim collNewGuy As Collection
        Dim Tmp As Collection
        Dim userAPI As New EkUserRW(Me.m_RequestInfo)
        Dim ParentFolderId As Long
        Try
            ParentFolderId = navObj.Item("FolderID")
            ' Access is granted if any one of three tests passes: the folder allows
            ' Collections, or the caller belongs to AminCollectionMenu or CollectionAdmin. The same rule guards
            ' every method in this region.
            If (Not (Me.IsAllowed(ParentFolderId, 0, "Folder", "Collections", 0)) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            EcmRW = New EkContentRW(Me.m_RequestInfo)
            ' A title must be unique in the target folder; a match rejects the request before
            ' anything is written.
            If EcmRW.GetEcmChildCollectionByTitle(navObj.Item("CollectionTitle"), 0, False, ParentFolderId, False, False, Nothing).Count <> 0 Then
                Throw New Exception(GetMessage("com: collection title exists msg"))
            End If
            ' With approval required the title is checked again with the fifth lookup argument
            ' set to True, so a match in either lookup blocks the new collection.
            If navObj.Item("ApprovalRequired") Then
                If EcmRW.GetEcmChildCollectionByTitle(navObj.Item("CollectionTitle"), 0, False, ParentFolderId, True, False, Nothing).Count <> 0 Then
                    Throw New Exception(GetMessage("com: collection title exists msg"))
                End If
            End If

            'Create new ecmcollection item
            collNewGuy = New Collection
            collNewGuy.Add(navObj.Item("CollectionTitle"), "CollectionTitle")
            collNewGuy.Add(navObj.Item("CollectionTemplate"), "CollectionTemplate")
            collNewGuy.Add(navObj.Item("CollectionDescription"), "CollectionDescription")
            collNewGuy.Add(navObj.Item("FolderID"), "folderID")
            collNewGuy.Add(navObj.Item("Recursive"), "Recursive")
            collNewGuy.Add(m_iCallerId, "UserID")
            collNewGuy.Add(navObj.Item("ApprovalRequired"), "ApprovalRequired")

            ' The editor name stored with the collection comes from the calling user's record.
            Tmp = userAPI.GetUserByID(m_iCallerId, False, False)
            collNewGuy.Add(Tmp.Item("FirstName"), "EditorFName")
            collNewGuy.Add(Tmp.Item("LastName"), "EditorLName")
            Tmp = Nothing

            ' EnableReplication is optional in navObj and is only passed on when present.
            If EkFunctions.DoesKeyExist(navObj, "EnableReplication") Then
                collNewGuy.Add(navObj.Item("EnableReplication"), "EnableReplication")
            End If

            Call EcmRW.AddEcmCollectionItem(collNewGuy)
            ' Collection.Add throws on an existing key, and the wrapper Sub passes a
            ' CollectionID in navObj. The old entry is therefore removed before the new ID is
            ' stored.
            If EkFunctions.DoesKeyExist(navObj, "CollectionID") Then navObj.Remove("CollectionID")
            ' The new ID is read from collNewGuy after the data layer call, which must have
            ' added the CollectionID key. It is not added here, and Item throws on a missing
            ' key.
            navObj.Add(collNewGuy.Item("CollectionID"), "CollectionID")
            Return True
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            collNewGuy = Nothing
            EcmRW = Nothing
            Tmp = Nothing
        End Try
    End Function
    ' DESCRIPTION:only works with CMS colelctions currently
    Public Sub AddEcmCollectionItem(ByVal contentCollectionData As Jallavik.Cms.Organization.ContentCollectionData)
        ' Maps the typed object onto the key names the Boolean overload reads. The
        ' CollectionID entry added here is replaced there by the new ID.
        Dim collectionData As New Collection
        collectionData.Add(contentCollectionData.FolderId, "FolderID")
        collectionData.Add(contentCollectionData.Title, "CollectionTitle")
        collectionData.Add(contentCollectionData.IsApprovalRequired, "ApprovalRequired")
        collectionData.Add(contentCollectionData.Template, "CollectionTemplate")
        collectionData.Add(contentCollectionData.Description, "CollectionDescription")
        collectionData.Add(contentCollectionData.Recursive, "Recursive")
        collectionData.Add(contentCollectionData.EnableReplication, "EnableReplication")
        collectionData.Add(contentCollectionData.Id, "CollectionID")
        collectionData.Add(contentCollectionData.UserId, "UserID")
        collectionData.Add(contentCollectionData.EditorLName, "EditorLName")
        collectionData.Add(contentCollectionData.EditorFName, "EditorFName")

        Me.AddEcmCollectionItem(collectionData)
        ' Copies back the ID that the Boolean overload wrote into collectionData, so the
        ' caller's object carries the new collection's ID.
        contentCollectionData.Id = collectionData.Item("CollectionID")
    End Sub

    'This function gets contents that currently do not belong to a particular ECM collection (nID). 
    ' Items that can appear in the result set include
    ' new contents that have been added to the folder which are not a part of the ECM collection yet, and
    ' contents that have been deleted from the ECM collection which still exist in the same folder (now as noramal Web pages).
    'RequestedFolderID is the folder Id.
    'This function can optionally filter the results by a particular asset type, e.g. only show me images that are not in the collection.
    Public Function GetAllContentNotInEcmCollection(ByVal nID As Long, ByVal RequestedFolderID As Long, ByVal OrderBy As String, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, _
                                               Optional ByVal ContentType As EkEnumeration.CMSContentType = -1) As EkContentCol
        ' Without a result type, the collection is read in its Published form.
        Return GetAllContentNotInEcmCollection(nID, RequestedFolderID, OrderBy, currentPage, pageSize, totalPages, ContentType, EkContent.ContentResultType.Published)
    End Function

    ''' <summary>
    ''' Gets content that are not in a collection.
    '''This function can optionally filter the results by a particular asset type, e.g. only show me images that are not in the collection.
    ''' </summary>
    Public Function GetAllContentNotInEcmCollection(ByVal nID As Long, ByVal RequestedFolderID As Long, ByVal OrderBy As String, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, _
                                               ByVal ContentType As EkEnumeration.CMSContentType, ByVal CollectionType As EkContent.ContentResultType) As EkContentCol
        ' DESCRIPTION: Retrieves the info for a particular ECM collection, then queries for
        ' all viewable content in the folder.  Then
        ' the collection items are removed from the folder items and only new items are returned
        ' ARGUMENTS:
        ' nID = ecmCollectionID
        ' RequestedFolderID - folder used to filter purposes
        ' OrderBy - sort order passed to the query
        ' currentPage - allows to search for records a page-at-a-time, basically paging
        ' pageSize - allows to control the number of pages returned by the stored proc
        ' totalPages - out param, indicates size of result set as number of pages
        ' ContentType - optional input parameter to filter assets by type, e.g. images, or pdf, or office files, etc
        ' return type: EkContentCol of information contents not associated with this collection in same folder
        Dim tmpRow As New Collection
        Dim RowGuy As New Collection
        Dim CollectionRows As New Collection
        Dim retCounts As New EkContentCol
        Dim returnInfo As EkContentCol
        Dim i As Integer

        Try
            returnInfo = Nothing

            If (Not (Me.IsAllowed(RequestedFolderID, 0, "Folder", "Collections", 0)) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            Dim EcmRW As New EkContentRW(Me.m_RequestInfo)

            tmpRow = pGetEcmCollection(nID, False, False, True, True, CollectionType, True, "", False, Nothing, Nothing, "", "")
            ' An empty result from the lookup means the collection ID does not exist.
            If tmpRow.Count = 0 Then
                Throw New Exception(GetMessage("com: collection not found"))
            End If

            RowGuy.Add(RequestedFolderID, "FolderID")
            RowGuy.Add(OrderBy, "OrderBy")
            RowGuy.Add(1, "FilterContentAssetType")
            ' add filter by requested asset if necessary
            If ContentType <> -1 Then
                RowGuy.Add(ContentType, "ContentType")
            End If
            retCounts = GetAllViewableChildInfov5_0(RowGuy, currentPage, pageSize, totalPages, ContentType, -1, True)

            CollectionRows = tmpRow("Contents")

            ' remove all the items that are currently in the collection
            For Each RowGuy In CollectionRows
                For i = 0 To retCounts.Count - 1
                    ' Matching is by content ID alone; the language of the row is not
                    ' compared.
                    If RowGuy.Item("ContentID") = retCounts(i).Id Then
                        retCounts.Remove(i)
                        ' Remove shifts the later indexes down, so the inner loop stops after
                        ' the first match instead of continuing over the shifted list.
                        Exit For
                    End If
                Next
            Next

            returnInfo = retCounts

            Return returnInfo
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            RowGuy = Nothing
            CollectionRows = Nothing
            tmpRow = Nothing
            retCounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' get all content not in a collection, however filter by the content asset type passed in
    ''' </summary>
    ''' <param name="CollectionContentItems">out param, gives list of current content in the collection</param>
    ''' <remarks>
    ''' return type: EkContentCol of information contents not associated with this collection in the same folder,
    ''' CollectionContentItems = out param, gives list of current content in the collection
    ''' </remarks>
    Public Function GetAllContentNotInEcmCollection(ByVal nID As Long, ByVal RequestedFolderID As Long, ByVal OrderBy As String, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, _
                                               ByVal ContentType As EkEnumeration.CMSContentType, ByVal CollectionType As EkContent.ContentResultType, ByRef CollectionContentItems As Collection) As EkContentCol
        ' DESCRIPTION: Retrieves the info for a particular ECM collection, then queries for
        ' all viewable content in the folder.
        ' ARGUMENTS:
        ' nID = ecmCollectionID
        ' RequestedFolderID - folder used to filter purposes
        ' OrderBy - sort order passed to the query
        ' currentPage - allows to search for records a page-at-a-time, basically paging
        ' pageSize - allows to control the number of pages returned by the stored proc
        ' totalPages - out param, indicates size of result set as number of pages
        ' ContentType - optional input parameter to filter assets by type, e.g. images, or pdf, or office files, etc
        ' CollectionContentItems - out parameter, will show what items are currently inside the specific collection - nID
        Dim tmpRow As New Collection
        Dim RowGuy As New Collection
        Dim CollectionRows As New Collection
        Dim retCounts As New EkContentCol
        Dim returnInfo As EkContentCol

        Try
            returnInfo = Nothing

            If (Not (Me.IsAllowed(RequestedFolderID, 0, "Folder", "Collections", 0)) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            Dim EcmRW As New EkContentRW(Me.m_RequestInfo)

            tmpRow = pGetEcmCollection(nID, False, False, True, True, CollectionType, True, "", False, Nothing, Nothing, "", "")
            If tmpRow.Count = 0 Then
                Throw New Exception(GetMessage("com: collection not found"))
            End If

            RowGuy.Add(RequestedFolderID, "FolderID")
            RowGuy.Add(OrderBy, "OrderBy")
            RowGuy.Add(1, "FilterContentAssetType")
            ' add filter by requested asset if necessary
            If ContentType <> -1 Then
                RowGuy.Add(ContentType, "ContentType")
            End If
            retCounts = GetAllViewableChildInfov5_0(RowGuy, currentPage, pageSize, totalPages, ContentType, -1, True)

            CollectionRows = tmpRow("Contents")
            ' This overload leaves the collection items in the result and hands the collection
            ' contents back through this parameter, so the caller does the filtering.
            CollectionContentItems = tmpRow("Contents")

            returnInfo = retCounts

            Return returnInfo
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            CollectionRows = Nothing
            tmpRow = Nothing
            RowGuy = Nothing
            retCounts = Nothing
        End Try
    End Function

    'This method add existing content to existing Collection.  
    'Accepts CollectionID and ContentID.  
    'If the collection ApprovalRequired then add to staging table
    'If the collection does not Require approval then just add it to collection table, you don't have to call check-in for collections not required Approval.
    'Content already exists in collection will get duplicated, and you have to delete before.
    Public Function AddItemToEcmCollection(ByVal CollectionID As Long, ByVal contId As Long, ByVal contLanguage As Integer) As Boolean
        Dim Tmp As Collection
        Dim EcmRW As EkContentRW
        Dim Order As Long
        Dim userAPI As New EkUserRW(Me.m_RequestInfo)
        Dim ParentFolderId As Long
        Dim col As New Collection
        Dim collCollectionInfo As New Collection
        Try
            EcmRW = New EkContentRW(Me.m_RequestInfo)
            collCollectionInfo = EcmRW.GetEcmCollectionByID(CollectionID, 0, False, False, False, Nothing, False)
            If collCollectionInfo.Count = 0 Then
                Throw New Exception(GetMessage("com: collection not found"))
            End If

            ' The permission check uses the folder of the stored collection, so it runs only
            ' after the lookup. An unknown ID fails with "not found" before any permission
            ' test.
            ParentFolderId = collCollectionInfo("FolderID")
            If (Not (Me.IsAllowed(ParentFolderId, 0, "Folder", "Collections", 0)) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            ' An approved collection is checked out first so a staging copy exists to receive
            ' the item, and the order number then comes from the staging table. Without
            ' approval the order comes from the live collection table.
            If collCollectionInfo("ApprovalRequired") Then
                ' ToUpper makes the status test case-insensitive, so "a" also counts as
                ' approved.
                If collCollectionInfo.Item("Status").ToString.ToUpper = "A" Then
                    'If approved, update staging version, otherwise there is no updateable staging version.
                    Call CheckoutEcmCollection(CollectionID)
                End If
                Order = EcmRW.GetMaxOrderForStageCollectionID(CollectionID)
            Else
                Order = EcmRW.GetMaxOrderForCollectionID(CollectionID)
            End If
            Tmp = userAPI.GetUserByID(m_iCallerId, False, False)
            col = New Collection
            col.Add(CollectionID, "CollectionID")
            col.Add(CStr(Tmp.Item("FirstName")), "EditorFName")
            col.Add(CStr(Tmp.Item("LastName")), "EditorLName")
            col.Add(Me.m_iCallerId, "UserID")
            col.Add(contId, "ContentID")
            col.Add(CLng(contLanguage), "ContentLanguage")
            ' The new item is appended after the current highest order, e.g. a maximum of 4
            ' gives Order 5.
            col.Add(Order + 1, "Order")
            col.Add(collCollectionInfo("ApprovalRequired"), "ApprovalRequired")

            Call EcmRW.AddItemToEcmCollection(col)

            ' The same col is reused for the collection update, so it carries both the item
            ' keys above and the collection fields below. A key added here must not repeat one
            ' already in col, or Add throws.
            col.Add(EkFunctions.HtmlDecode(collCollectionInfo("CollectionTitle")), "CollectionTitle")
            col.Add(EkFunctions.HtmlDecode(collCollectionInfo("CollectionTemplate")), "CollectionTemplate")
            col.Add(EkFunctions.HtmlDecode(collCollectionInfo("CollectionDescription")), "CollectionDescription")
            col.Add(collCollectionInfo("FolderID"), "FolderID")
            col.Add(collCollectionInfo("Recursive"), "Recursive")
            col.Add(collCollectionInfo("DateCreated"), "DateCreated")
            col.Add(collCollectionInfo("EnableReplication"), "EnableReplication")
            ' The edit time is stored in UTC and is added after the item itself has been
            ' written.
            col.Add(DateTime.UtcNow, "LastEditDate")

            Return EcmRW.UpdateEcmCollectionItem(col)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Tmp = Nothing
            col = Nothing
            collCollectionInfo = Nothing
            EcmRW = Nothing
            Tmp = Nothing
        End Try
    End Function

    'This method delete item from an existing collection (collection and Content Version Info should already exists).
    'Accepts a CollectionID and ContentID.  
    'If the collection Requires approval then remove the item from staging collection only.
    'If the collection does not Require approval then remove the item from collection table, you don't have to call check-in for collections that do not require approval.
    Public Function DeleteItemFromEcmCollection(ByVal nID As Long, ByVal contId As Long, ByVal contLanguage As Integer) As Boolean
        Dim collNewGuy, collCollectionInfo, Tmp0 As Collection
        Dim ListOfItemToDelete As New Collection
        Dim nCollectionCnt, ii As Long
        Dim EcmRW As EkContentRW
        Dim userAPI As New EkUserRW(Me.m_RequestInfo)

        Try
            EcmRW = New EkContentRW(Me.m_RequestInfo)
            collCollectionInfo = EcmRW.GetEcmCollectionByID(nID, 0, True, False, False, Nothing, False)
            If collCollectionInfo.Count = 0 Then
                Throw New Exception(GetMessage("com: collection not found"))
            End If
            If (Not (Me.IsAllowed(collCollectionInfo("FolderID"), 0, "Folder", "Collections", 0)) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False) AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            Tmp0 = userAPI.GetUserByID(m_iCallerId, False, False)

            collNewGuy = New Collection
            collNewGuy.Add(collCollectionInfo("ApprovalRequired"), "ApprovalRequired")
            collNewGuy.Add(nID, "CollectionID")
            collNewGuy.Add(CStr(Tmp0.Item("FirstName")), "EditorFName")
            collNewGuy.Add(CStr(Tmp0.Item("LastName")), "EditorLName")
            collNewGuy.Add(m_iCallerId, "UserID")
            collNewGuy.Add(contId, "ContentID")
            collNewGuy.Add(CLng(contLanguage), "ContentLanguage")

            Call EcmRW.DeleteItemFromEcmCollection(collNewGuy)

            collNewGuy.Add(EkFunctions.HtmlDecode(collCollectionInfo("CollectionTitle")), "CollectionTitle")
            collNewGuy.Add(EkFunctions.HtmlDecode(collCollectionInfo("CollectionTemplate")), "CollectionTemplate")
            collNewGuy.Add(EkFunctions.HtmlDecode(collCollectionInfo("CollectionDescription")), "CollectionDescription")
            collNewGuy.Add(collCollectionInfo("FolderID"), "FolderID")
            collNewGuy.Add(collCollectionInfo("Recursive"), "Recursive")
            collNewGuy.Add(collCollectionInfo("DateCreated"), "DateCreated")
            collNewGuy.Add(collCollectionInfo("EnableReplication"), "EnableReplication")

            ' After the delete, the remaining items are reread from the staging copy when
            ' approval is required, otherwise from the live collection, and then renumbered.
            If collCollectionInfo("ApprovalRequired") Then
                ListOfItemToDelete = EcmRW.GetEcmCollectionByID(nID, 0, True, True, False, Nothing, False)
            Else
                ListOfItemToDelete = EcmRW.GetEcmCollectionByID(nID, 0, True, False, False, Nothing, False)
            End If

            ListOfItemToDelete = ListOfItemToDelete.Item("Contents")
            nCollectionCnt = ListOfItemToDelete.Count
            ' Renumbers the remaining items in descending order. With three items left, the
            ' first listed gets CollectionOrder 3, the next 2 and the last 1, which closes the
            ' gap left by the deleted item.
            For ii = 1 To ListOfItemToDelete.Count
                ' A Visual Basic Collection rejects a duplicate key, so the old
                ' CollectionOrder is removed before the new value is added.
                ListOfItemToDelete.Item(ii).Remove("CollectionOrder")
                ListOfItemToDelete.Item(ii).Add(nCollectionCnt, "CollectionOrder")
                nCollectionCnt -= 1
            Next ii
            ' These two flags go into the same collection as the content rows. They are added
            ' only after the renumbering loop, so its Count covers content rows alone.
            ListOfItemToDelete.Add(collCollectionInfo("ApprovalRequired"), "ApprovalRequired")
            ListOfItemToDelete.Add(collNewGuy.Item("CollectionID"), "CollectionID")
            EcmRW.UpdateEcmCollectionOrder(ListOfItemToDelete)
            ' The edit time is stored in UTC and set only after the order update has run.
            collNewGuy.Add(DateTime.UtcNow, "LastEditDate")
            Return EcmRW.UpdateEcmCollectionItem(collNewGuy)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Tmp0 = Nothing
            collNewGuy = Nothing
            collCollectionInfo = Nothing
            EcmRW = Nothing
            ListOfItemToDelete = Nothing
        End Try
    End Function
#End Region
End Class
