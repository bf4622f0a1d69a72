' Manages menus held in content folders: creating menus and submenus, listing a folder's menus,
' listing folder content not yet in a menu, reordering a menu's items, deleting items or whole
' menus, and reading a single menu item. Almost every public method first checks the caller's
' rights on the relevant folder. Passing requires the folder's Collections permission, membership
' in the CollectionsEditor role for that folder, or the EditTaxonomy or Administrator role.
' Storage work is then handed to EkContentRW. Adds and deletes are wrapped in OnBefore and OnAfter
' hooks, and most errors leave through EkException.ThrowException.
#Region "Imports"
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.DataIO
#End Region

''' <summary>
''' EkContent partial class
''' </summary>
Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Member Variables"

#End Region

#Region "Menu Methods"
    ''' <summary>
    ''' Builds a keyed Collection from MenuObj's string-keyed values and enforces unique titles. It
    ''' lets the before-hooks alter the menu data, inserts the menu, then re-reads the stored menu
    ''' for the after-hooks. The value of MenuObj("SaveType") selects the branch: "doAddMenu",
    ''' "doAddSubMenu" or "doAddTransMenu". It returns the new menu id.
    ''' </summary>
    Public Function AddEcmMenu(ByVal MenuObj As Object) As Long
        Dim Dr As EkContentRW = Nothing
        Dim Cols As Collection
        Dim UserCol As Collection = Nothing
        Dim ParentID As Long = 0
        Dim MenuID As Long
        Dim AuditUserDr As New EkUserRW(m_RequestInfo)
        Try
            ' The folder id is read before the permission check because the rights are tested
            ' against this folder.
            Dim FoldId As Long = MenuObj("FolderID")
            Dim strMessageTitle As String

            ' Call IsAllowed() to allow session account only for the expected behavior
            ' Hardcode to allow checking user permission against account 0
            If Not (IsAllowed(FoldId, 0, "Folder", "Collections", 0) OrElse _
                    IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.CollectionsEditor, FoldId, m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.EditTaxonomy, m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                ' Thrown inside the Try, so it passes through the Catch below and is rethrown by
                ' EkException.ThrowException.
                strMessageTitle = "com: user does not have permission"
                Throw (New Exception(GetMessage(strMessageTitle)))
            Else
                Dr = New EkContentRW(m_RequestInfo)

                ' Top-level and other non-submenu saves must have a title unique within the
                ' folder. Submenus are checked instead against their siblings under the parent at
                ' the DoesSubmenuTitleExists step, so a submenu may reuse a top-level menu's
                ' title.
                If MenuObj("SaveType") <> "doAddSubMenu" Then
                    If Dr.DoesMenuTitleExist(MenuObj("MenuTitle"), FoldId) Then
                        strMessageTitle = "com: Menu Title Exists"
                        Throw (New Exception(GetMessage(strMessageTitle)))
                    End If
                End If
                Cols = New Collection()
                Cols.Add(MenuObj("SaveType"), "SaveType")
                ' "doAddMenu" forces parent 0, marking a top-level menu. "doAddSubMenu" turns an
                ' empty parent or ancestor string into 0. "doAddTransMenu" copies MenuID, parent
                ' and ancestor exactly as given. Any other SaveType adds no parent key at all.
                Select Case CStr(MenuObj("SaveType"))
                    Case "doAddMenu"
                        Cols.Add(0L, "MenuParentID")
                    Case "doAddSubMenu"
                        If (CStr(MenuObj("MenuParentID")) <> "") Then
                            ParentID = MenuObj("MenuParentID")
                        Else
                            ParentID = 0
                        End If
                        If Dr.IsSubmenuTitleExists(ParentID, MenuObj("MenuTitle")) Then
                            strMessageTitle = "com: Menu Title Exists"
                            Throw (New Exception(GetMessage(strMessageTitle)))
                        End If
                        Cols.Add(CStr(ParentID), "MenuParentID")
                        If (CStr(MenuObj("MenuAncestorID")) <> "") Then
                            Cols.Add(MenuObj("MenuAncestorID"), "MenuAncestorID")
                        Else
                            Cols.Add(0, "MenuAncestorID")
                        End If
                    Case "doAddTransMenu"
                        Cols.Add(MenuObj("MenuID"), "MenuID")
                        Cols.Add(MenuObj("MenuParentID"), "MenuParentID")
                        Cols.Add(MenuObj("MenuAncestorID"), "MenuAncestorID")
                End Select

                Cols.Add(CStr(MenuObj("MenuTitle")), "MenuTitle")
                Cols.Add(CStr(MenuObj("MenuLink")), "MenuLink")
                Cols.Add(CStr(MenuObj("MenuTemplate")), "MenuTemplate")
                Cols.Add(CStr(MenuObj("MenuDescription")), "MenuDescription")
                ' CLng and CInt throw on non-numeric input, so FolderID, Recursive and
                ' ImageOverride must be numeric; a failure lands in the Catch.
                Cols.Add(CLng(MenuObj("FolderID")), "folderID")
                Cols.Add(CLng(MenuObj("Recursive")), "Recursive")
                Cols.Add(MenuObj("IsSubMenu"), "IsSubMenu")
                Cols.Add(m_iCallerId, "UserID")
                Cols.Add(CStr(MenuObj("MenuImage")), "MenuImage")
                Cols.Add(CInt(MenuObj("ImageOverride")), "ImageOverride")
                ' These optional keys are copied only when MenuObj contains them, so a menu can be
                ' added without associated folders or templates.
                If EkFunctions.DoesKeyExist(MenuObj, "AssociatedFolderIdList") Then
                    Cols.Add(MenuObj("AssociatedFolderIdList"), "AssociatedFolderIdList")
                End If
                If (EkFunctions.DoesKeyExist(MenuObj, "AssociatedTemplates")) Then
                    Cols.Add(CStr(MenuObj("AssociatedTemplates")), "AssociatedTemplates")
                End If
                ' Add user audit data
                UserCol = AuditUserDr.GetUserByID(m_iCallerId, False, False)
                ' The caller's first and last names travel with the insert as editor audit data.
                Cols.Add(UserCol("FirstName"), "EditorFName")
                Cols.Add(UserCol("LastName"), "EditorLName")

                UserCol = Nothing

                Dim menuData As Object = Nothing

                ' For plain menus and submenus the Collection is turned into typed menu data and
                ' handed to the before-hook. Whatever the handlers changed is then written back
                ' into Cols, so their edits reach the insert. "doAddTransMenu" fires no hooks.
                Select Case Cols.Item("SaveType")
                    Case "doAddMenu"
                        menuData = Dr.ConvertCollectionToMenuData(Cols)
                        OnBeforeAddMenu(menuData)
                        Dr.PopulateExistingCollectionFromMenuData(Cols, menuData)
                    Case "doAddSubMenu"
                        menuData = Dr.ConvertCollectionToSubMenuData(Cols)
                        OnBeforeAddSubMenu(menuData)
                        Dr.PopulateExistingCollectionFromSubMenuData(Cols, menuData)
                End Select

                ' The data layer performs the insert and returns the new menu's id.
                MenuID = CType(Dr.AddEcmMenu(Cols), Long)

                menuData = Nothing

                ' The after-hooks receive the menu as re-read from storage through GetMenuByID,
                ' not the values that were submitted.
                Select Case Cols.Item("SaveType")
                    Case "doAddMenu"
                        menuData = Dr.ConvertCollectionToMenuData(GetMenuByID(MenuID, False, True))
                        OnAfterAddMenu(menuData)
                    Case "doAddSubMenu"
                        menuData = Dr.ConvertCollectionToSubMenuData(GetMenuByID(MenuID, False, True))
                        OnAfterAddSubMenu(menuData)
                End Select

                Return (MenuID)
            End If

        Catch ex As Exception
            ' A duplicate-title error is rethrown as a plain Exception with the same localized
            ' message. Every other error, including the permission failure, goes through
            ' EkException.ThrowException.
            If (ex.Message = GetMessage("com: Menu Title Exists")) Then
                Throw (New Exception(ex.Message))
            Else
                EkException.ThrowException(ex)
            End If
        Finally
            Cols = Nothing
            Dr = Nothing
            UserCol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts FoldID to Long, where a non-numeric value throws into the Catch. After the
    ''' permission check it returns the data layer's list of menus for that folder, passing OrderBy
    ''' through unchanged.
    ''' </summary>
    Public Function GetAllMenusInfo(ByVal FoldID As Object, ByVal OrderBy As Object) As Collection
        Dim FolderId As Long
        Try
            FolderId = CLng(FoldID)
            If Not (IsAllowed(FolderId, 0, "Folder", "Collections", 0) OrElse _
                  IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.CollectionsEditor, FolderId, m_RequestInfo.CallerId, False) OrElse _
                  IsARoleMember(EkEnumeration.CmsRoleIds.EditTaxonomy, m_RequestInfo.CallerId, False) OrElse _
                  IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                Dim strMessageTitle As String = "com: user does not have permission"
                Throw (New Exception(GetMessage(strMessageTitle)))
            Else
                Dim Dr As New EkContentRW(m_RequestInfo)

                Return (Dr.GetAllMenuInfo(FolderId, True, OrderBy))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns one page of viewable content from RequestedFolderID with the items already in menu
    ''' nID taken out. Read-only rights on the folder are enough here, unlike the other methods.
    ''' totalPages is filled by reference from GetAllViewableChildInfov5_0. The default ContentType
    ''' is -1 cast to CMSContentType.
    ''' </summary>
    Public Function GetAllContentNotInEcmMenu(ByVal nID As Object, ByVal RequestedFolderID As Object, ByVal OrderBy As Object, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, Optional ByVal ContentType As Jallavik.Cms.Common.EkEnumeration.CMSContentType = CType(-1, Global.Jallavik.Cms.Common.EkEnumeration.CMSContentType)) As Jallavik.Cms.Common.EkContentCol
        Dim colNotCheckedItems As New Collection
        Dim colFolderContents As New Collection
        Dim colCheckedItems As New Collection
        Dim colMenuNCMenuContents As New Jallavik.Cms.Common.EkContentCol
        Dim entry As Collection
        Dim checkedItem As Object
        Dim colItemCount, iCount As Integer
        GetAllContentNotInEcmMenu = Nothing
        Try
            If Not (IsAllowed(RequestedFolderID, 0, "Folder", "ReadOnly", 0) OrElse IsAllowed(RequestedFolderID, 0, "Folder", "Collections", 0) OrElse _
                IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.CollectionsEditor, RequestedFolderID, m_RequestInfo.CallerId, False) OrElse _
                IsARoleMember(EkEnumeration.CmsRoleIds.EditTaxonomy, m_RequestInfo.CallerId, False) OrElse _
                IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                Dim strMessageTitle As String = ("com: user does not have permission")
                Throw (New Exception(GetMessage(strMessageTitle)))
            Else
                Dim Dr As New EkContentRW(m_RequestInfo)
                Dim col As Collection = GetMenuByID(nID, False, False)
                ' This message text is thrown as-is rather than looked up through GetMessage.
                If (col.Count = 0) Then
                    Throw New Exception("com: Menu not found")
                Else
                    ' get all folder and content
                    colFolderContents.Add(CLng(RequestedFolderID), "FolderID")
                    colFolderContents.Add(OrderBy, "OrderBy")
                    colFolderContents.Add(1, "FilterContentAssetType")
                    colMenuNCMenuContents = GetAllViewableChildInfov5_0(colFolderContents, currentPage, pageSize, totalPages, ContentType, -1, True)

                    ' check for items already in the menu
                    colCheckedItems = CType(col("Items"), Collection)
                    ' For each menu entry of type Content, the page is scanned and the first item
                    ' with a matching id is removed. Exit For matters here: Remove shifts later
                    ' items down while colItemCount was fixed before the removal. For example,
                    ' with page ids 5, 7, 9 and a menu entry for content 7, index 1 is removed and
                    ' the page becomes 5, 9. Filtering happens after paging, so a page can hold
                    ' fewer than pageSize items.
                    For Each checkedItem In colCheckedItems
                        entry = CType(checkedItem, Collection)
                        ' if this content is part of the menu, remove it from the col
                        colItemCount = colMenuNCMenuContents.Count - 1
                        For iCount = 0 To colItemCount Step 1
                            If (entry("ItemType") = CMSMenuItemType.Content) Then
                                If (entry("ItemID") = colMenuNCMenuContents(iCount).Id) Then
                                    colMenuNCMenuContents.Remove(iCount)
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                    ' The function's return value now refers to the list, so setting the local to
                    ' Nothing in Finally does not empty what the caller receives.
                    GetAllContentNotInEcmMenu = colMenuNCMenuContents
                End If
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            colFolderContents = Nothing
            colCheckedItems = Nothing
            colMenuNCMenuContents = Nothing
        End Try
        Return GetAllContentNotInEcmMenu
    End Function

    ''' <summary>
    ''' ItemList is a comma-separated list of item ids in their new order. First the menu's stored
    ''' fields are saved again together with the current editor's audit data. Then each id is sent
    ''' with its 1-based position, so "12,4,9" becomes (12,1), (4,2) and (9,3).
    ''' </summary>
    Public Function UpdateEcmMenuItemOrder(ByVal MenuId As String, ByVal ItemList As Object) As Boolean
        Dim Dr As EkContentRW
        Dim col As Collection
        Dim colRet As New Collection
        Dim colUpdate As Collection
        Dim colList As Collection
        Dim UserCol As Collection
        Dim arrValue() As String
        Dim MCount As Integer
        Dim i As Integer
        Dim AuditUserDr As New EkUserRW(m_RequestInfo)

        Try
            Dr = New EkContentRW(m_RequestInfo)

            col = Dr.GetMenuByID("", "", MenuId, 0, 0, True)
            Dim strMessageTitle As String

            If (col.Count = 0) Then
                strMessageTitle = ("com: Menu not found")
                Throw (New Exception(GetMessage(strMessageTitle)))
            End If

            ' Split with a binary compare; surrounding spaces are kept in each id.
            arrValue = Split(CStr(ItemList), ",", , CompareMethod.Binary)

            ' The number of ids must equal the menu's item count. A menu with 3 items needs
            ' exactly 3 ids: UBound 2 plus 1.
            If UBound(arrValue) + 1 <> col("Items").Count Then
                strMessageTitle = ("com: update Menu request error")
                Throw (New Exception(GetMessage(strMessageTitle)))
            End If

            ' Rights are checked against the folder stored on the loaded menu, so the menu has to
            ' be fetched before this check.
            If Not (IsAllowed(CLng(col("FolderID")), 0, "Folder", "Collections", 0) OrElse _
                    IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.CollectionsEditor, CLng(col("FolderID")), m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.EditTaxonomy, m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                strMessageTitle = ("com: user does not have permission")
                Throw (New Exception(GetMessage(strMessageTitle)))
            Else
                ' Audit data
                UserCol = AuditUserDr.GetUserByID(m_iCallerId, False, False)
                colUpdate = New Collection
                colUpdate.Add(col("MenuTitle"), "MenuTitle")
                colUpdate.Add(col("MenuDescription"), "MenuDescription")
                colUpdate.Add(col("Recursive"), "Recursive")
                colUpdate.Add(col("FolderID"), "FolderID")
                colUpdate.Add(col("MenuID"), "MenuID")
                colUpdate.Add(UserCol("FirstName"), "EditorFName")
                colUpdate.Add(UserCol("LastName"), "EditorLName")
                colUpdate.Add(m_iCallerId, "UserID")

                colUpdate.Add(col("MenuLink"), "MenuLink")
                colUpdate.Add(col("MenuTemplate"), "MenuTemplate")
                colUpdate.Add(col("MenuImage"), "MenuImage")
                colUpdate.Add(col("ImageOverride"), "ImageOverride")
                colUpdate.Add(col("EnableReplication"), "EnableReplication")
                colUpdate.Add(col("AssociatedFolderIdList"), "AssociatedFolderIdList")
                colUpdate.Add(col("AssociatedTemplates"), "AssociatedTemplates")
                ' The menu's existing title, link, template and other fields are saved back
                ' unchanged, with the caller recorded as editor.
                Dr.UpdateMenu(colUpdate)

                colList = New Collection
                colList.Add(MenuId, "MenuID")
                MCount = 1
                ' colList starts with its "MenuID" entry, followed by one unkeyed Collection per
                ' item holding "ID" and "Order". colRet is replaced after each Add, so no two
                ' entries share the same Collection.
                For i = LBound(arrValue) To UBound(arrValue)
                    colRet.Add(arrValue(i), "ID")
                    colRet.Add(MCount, "Order")
                    colList.Add(colRet)

                    colRet = New Collection
                    MCount = MCount + 1
                Next

                ' Returns whatever Boolean result the data layer reports for the reorder.
                Return (Dr.UpdateEcmMenuOrder(colList))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            ' If ThrowException returns instead of throwing, Nothing converts to False for this
            ' Boolean result.
            Return Nothing
        Finally
            Dr = Nothing
            col = Nothing
            colUpdate = Nothing
            colList = Nothing
            UserCol = Nothing
            colRet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes one item, ID, from menu nID. The menu is loaded only to find its folder for the
    ''' permission check. The data call sits between the before and after item-delete hooks, which
    ''' both receive the item id.
    ''' </summary>
    Public Function DeleteItemFromMenu(ByVal nID As Object, ByVal ID As Object) As Boolean
        Dim cCol As New Collection
        Dim AuditUserDr As New EkUserRW(m_RequestInfo)
        Dim contentDR As EkContentRW
        Dim col As Collection
        Dim colList As Collection
        Dim strMessageTitle As String

        Try
            contentDR = New EkContentRW(m_RequestInfo)

            ' An unknown menu id raises the localized "Menu not found" error before any permission
            ' check.
            col = contentDR.GetMenuByID("", "", nID, 0, 0, True)
            If col.Count = 0 Then
                strMessageTitle = "com: Menu not found"
                Throw New Exception(GetMessage(strMessageTitle))
            End If

            If Not (IsAllowed(CLng(col("FolderID")), 0, "Folder", "Collections", 0) OrElse _
                    IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.CollectionsEditor, CLng(col("FolderID")), m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.EditTaxonomy, m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                strMessageTitle = "com: user does not have permission"
                Throw New Exception(GetMessage(strMessageTitle))
            Else
                colList = New Collection
                ' Both ids are converted with CLng, so non-numeric ids throw into the Catch.
                colList.Add(CLng(nID), "MenuID")
                colList.Add(CLng(ID), "ID")

                OnBeforeDeleteMenuItem(CLng(ID))
                Dim result As Boolean = contentDR.DeleteItemToEcmMenu(colList)
                ' The after-hook runs whenever the data call returns, even with a False result,
                ' but not if that call throws.
                OnAfterDeleteMenuItem(CLng(ID))

                Return result
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            colList = Nothing
            col = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A missing menu returns False straight away, with no permission check and no hooks. Otherwise
    ''' the menu's IsSubMenu value chooses between the menu and submenu hook pairs around the
    ''' delete.
    ''' </summary>
    Public Function DeleteMenu(ByVal nID As Object) As Boolean
        Dim strMessageTitle As String

        Try
            Dim dr As New EkContentRW(m_RequestInfo)

            Dim col As Collection = dr.GetMenuByID("", "", nID, 0, 0, True)

            If col.Count = 0 Then
                Return False
            End If

            Dim folderID As Long = CLng(col("FolderID"))

            If Not (IsAllowed(folderID, 0, "Folder", "Collections", 0) OrElse _
            IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.CollectionsEditor, folderID, m_RequestInfo.CallerId, False) OrElse _
            IsARoleMember(EkEnumeration.CmsRoleIds.EditTaxonomy, m_RequestInfo.CallerId, False) OrElse _
            IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                strMessageTitle = "com: user does not have permission"
                Throw (New Exception(GetMessage(strMessageTitle)))
            End If

            ' If IsSubMenu matches neither False nor True, no before-hook fires, yet the delete
            ' still proceeds.
            Select Case col("IsSubMenu")
                Case False
                    OnBeforeDeleteMenu(CLng(nID))
                Case True
                    OnBeforeDeleteSubMenu(CLng(nID))
            End Select

            ' Deletes menu nID through the data layer and keeps its Boolean result to return after
            ' the after-hook.
            Dim result As Boolean = dr.DeleteMenu(CLng(nID))

            Select Case col("IsSubMenu")
                Case False
                    OnAfterDeleteMenu(CLng(nID))
                Case True
                    OnAfterDeleteSubMenu(CLng(nID))
            End Select

            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads one item of a menu. When the item exists, the caller's rights on its folder are
    ''' checked, and the Collection is passed to pMenuItem with the menu id, folder, caller and
    ''' preview flag before it is returned. An unknown item yields an empty Collection without any
    ''' permission check.
    ''' </summary>
    Public Function GetMenuItemByID(ByVal MenuId As Object, ByVal ID As Object, ByVal bPreview As Object) As Collection
        Dim col As Collection = Nothing
        Dim dr As EkContentRW
        Dim strMessageTitle As String
        Try
            dr = New EkContentRW(m_RequestInfo)
            col = dr.GetMenuItemByID(CLng(MenuId), CLng(ID))
            If (col.Count <> 0) Then

                If Not (IsAllowed(col("FolderId"), 0, "Folder", "Collections", 0) OrElse _
                    IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.CollectionsEditor, col("FolderId"), m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.EditTaxonomy, m_RequestInfo.CallerId, False) OrElse _
                    IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                    strMessageTitle = ("com: user does not have permission")
                    Throw (New Exception(GetMessage(strMessageTitle)))
                Else
                    ' CBool(bPreview) throws if bPreview cannot be read as a Boolean.
                    pMenuItem(CType(MenuId, Long), CLng(col("FolderID")), m_iCallerId, CBool(bPreview), col, True)
                    Return (col)
                End If
            Else
                col = New Collection
                Return (col)
            End If

        Catch ex As Exception
            ' If ThrowException returns, the function ends without a Return and yields Nothing.
            EkException.ThrowException(ex)
        Finally
            dr = Nothing
            col = Nothing
        End Try
    End Function
#End Region

End Class
