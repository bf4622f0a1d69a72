' Adds one item to an existing menu and then refreshes the menu's own record. The menu is loaded
' once through EkContentRW, the caller's permission is checked against the menu's folder and menu
' roles, the item's order position is settled, and a keyed Collection describing the item is built
' and saved. Content, library and link items go through MenuItemData so the before-hook can change
' them, and the saved item is reloaded for the after-hook; submenus skip both hooks. The same
' collection is then filled with the menu's fields and editor details and passed to UpdateMenu,
' and the new item id is returned.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' ItemObj is read late-bound by key: ItemID, ItemTitle, ItemLink, ItemDescription, ItemType
    ''' and ItemTarget are always read, while ItemOrderLoc, LinkType, ItemImage and ImageOverride
    ''' are optional. A missing required key raises an error that goes to the Catch block.
    ''' </summary>
    Public Function AddMenuItem(ByVal MenuId As Object, ByVal ItemObj As Object) As Long
        Dim f As EkContentRW

        Dim dNewItemObj As New Collection
        Dim dNewMenuItem As New Collection
        Dim dCurrentUser As Collection
        Dim newItemId As Long
        Dim iMenuFolderId As Long

        Dim iLoc As Integer
        Dim sItemType As String
        Dim parseTargetFrom As String

        Dim uRW As New EkUserRW(m_RequestInfo)

        Try
            f = New EkContentRW(m_RequestInfo)
            ' An empty collection means no menu has this id, so nothing is written.
            dNewItemObj = f.GetMenuByID("", "", MenuId, 0, 0, True)
            If (dNewItemObj.Count = 0) Then
                Throw (New Exception(GetMessage("com: Menu not found")))
            End If
            iMenuFolderId = dNewItemObj("FolderID")
            ' Any one of the four grants is enough: the folder's "Collections" permission,
            ' folder-user admin for that folder, or either menu admin role.
            If (Not (IsAllowed(iMenuFolderId, 0, "Folder", "Collections", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, iMenuFolderId, Me.m_RequestInfo.CallerId, False) OrElse
                 IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, Me.m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AdminMenu, Me.m_RequestInfo.CallerId, False))) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            ' A positive ItemOrderLoc is kept as given. A zero, negative or absent value appends
            ' the item after the highest current order, so a menu whose highest order is 7 gets 8.
            If (EkFunctions.DoesKeyExist(ItemObj, "ItemOrderLoc") AndAlso EkFunctions.ReadDbWholeNumber(ItemObj("ItemOrderLoc")) > 0) Then
                iLoc = EkFunctions.ReadDbWholeNumber(ItemObj("ItemOrderLoc"))
            Else
                iLoc = f.GetMaxOrderForMenuID(MenuId) + 1
            End If
            ' Writes the resolved position back into the caller's collection. Any failure here is
            ' swallowed, so adding the item still goes ahead.
            Try
                If EkFunctions.DoesKeyExist(ItemObj, "ItemOrderLoc") Then
                    With CType(ItemObj, Collection)
                        .Remove("ItemOrderLoc")
                        .Add(iLoc, "ItemOrderLoc")
                    End With
                Else
                    CType(ItemObj, Collection).Add(iLoc, "ItemOrderLoc")
                End If
            Catch
            End Try


            dNewMenuItem = New Collection
            dNewMenuItem.Add(CLng(MenuId), "MenuID")
            dNewMenuItem.Add(CLng(ItemObj("ItemID")), "ItemID")
            dNewMenuItem.Add(CStr(ItemObj("ItemTitle")), "ItemTitle")
            dNewMenuItem.Add(CStr(ItemObj("ItemLink")), "ItemLink")
            Dim numLinkType As Long = 0
            If (Not dNewMenuItem.Contains("LinkType")) Then
                If (EkFunctions.DoesKeyExist(ItemObj, "LinkType")) Then
                    ' A LinkType that is not a whole number makes Long.Parse throw.
                    numLinkType = Long.Parse(CStr(ItemObj("LinkType")))
                End If
            End If
            dNewMenuItem.Add(CStr(ItemObj("ItemDescription")), "ItemDescription")

            sItemType = LCase(ItemObj("ItemType"))

            ' Link type rule: if the menu has a non-blank template, content and submenu items are
            ' forced to 1. Otherwise only content items keep a positive caller LinkType, and all
            ' others get 0. For example, template "x.aspx" with content LinkType 3 stores 1; with
            ' no template it stores 3.
            If (Convert.ToString(dNewItemObj("MenuTemplate")).Trim() <> "" And sItemType <> "link" And sItemType <> "library") Then
                dNewMenuItem.Add(1, "LinkType") 'ekItemLink
            Else
                Dim isContent As Boolean = sItemType = "content"
                If (isContent And EkFunctions.DoesKeyExist(ItemObj, "LinkType") And numLinkType > 0) Then
                    dNewMenuItem.Add(numLinkType, "LinkType")
                Else
                    dNewMenuItem.Add(0, "LinkType")
                End If
            End If

            ' Maps the type name to CMSMenuItemType values 4, 1, 5 and 2. An unknown name throws
            ' before anything is saved. Only link items carry ItemImage and ImageOverride.
            If sItemType = "submenu" Then
                dNewMenuItem.Add(CType(4, EkEnumeration.CMSMenuItemType), "ItemType")
            ElseIf sItemType = "content" Then
                dNewMenuItem.Add(CType(1, EkEnumeration.CMSMenuItemType), "ItemType")
            ElseIf sItemType = "link" Then
                If (EkFunctions.DoesKeyExist(ItemObj, "ItemImage")) Then
                    dNewMenuItem.Add(CStr(ItemObj("ItemImage")), "ItemImage")
                End If

                If (EkFunctions.DoesKeyExist(ItemObj, "ImageOverride")) Then
                    dNewMenuItem.Add(CInt(ItemObj("ImageOverride")), "ImageOverride")
                End If
                dNewMenuItem.Add(CType(5, EkEnumeration.CMSMenuItemType), "ItemType")
            ElseIf sItemType = "library" Then
                dNewMenuItem.Add(CType(2, EkEnumeration.CMSMenuItemType), "ItemType")
            Else
                Throw (New Exception(GetMessage("com: Item Type is not valid")))
            End If

            parseTargetFrom = LCase(ItemObj("ItemTarget"))

            If parseTargetFrom Is Nothing Then
                parseTargetFrom = String.Empty
            Else
                parseTargetFrom = parseTargetFrom.Trim()
            End If

            ' Target names top, parent, blank and self map to CMSLinkTarget values 4, 3, 1 and 2.
            ' An empty or missing target also gets 2. Any other text, such as "myframe", is stored
            ' as the lowercased, trimmed string.
            If parseTargetFrom = "top" Then
                dNewMenuItem.Add(CType(4, EkEnumeration.CMSLinkTarget).GetHashCode(), "ItemTarget")
            ElseIf parseTargetFrom = "parent" Then
                dNewMenuItem.Add(CType(3, EkEnumeration.CMSLinkTarget).GetHashCode(), "ItemTarget")
            ElseIf parseTargetFrom = "blank" Then
                dNewMenuItem.Add(CType(1, EkEnumeration.CMSLinkTarget).GetHashCode(), "ItemTarget")
            ElseIf parseTargetFrom = "self" Then
                dNewMenuItem.Add(CType(2, EkEnumeration.CMSLinkTarget).GetHashCode(), "ItemTarget")
            ElseIf String.IsNullOrEmpty(parseTargetFrom) Then
                dNewMenuItem.Add(CType(2, EkEnumeration.CMSLinkTarget).GetHashCode(), "ItemTarget")
            Else
                dNewMenuItem.Add(parseTargetFrom, "ItemTarget")
            End If

            dNewMenuItem.Add(iLoc, "Order")

            ' Submenus are saved straight from the collection with no hooks.
            If (sItemType = "submenu") Then
                newItemId = f.AddItemToEcmMenu(dNewMenuItem)
            Else
                Dim objMenuItemData As New Jallavik.Cms.Organization.MenuItemData
                Select Case sItemType
                    Case "content"
                        objMenuItemData = f.ConvertCollectionToContentMenuItemData(dNewMenuItem)
                    Case "library"
                        objMenuItemData = f.ConvertCollectionToLibraryMenuItemData(dNewMenuItem)
                    Case "link"
                        objMenuItemData = f.ConvertCollectionToLinkMenuItemData(dNewMenuItem)
                End Select

                ' The before-hook may change the item data. The next line copies those changes
                ' back into the collection, so the save uses them.
                OnBeforeAddMenuItem(objMenuItemData)
                f.PopulateExistingCollectionFromMenuItemData(dNewMenuItem, objMenuItemData)
                newItemId = f.AddItemToEcmMenu(dNewMenuItem)

                Select Case sItemType
                    Case "content"
                        ' Reloads the stored item by parent id and new id, so the after-hook sees
                        ' the saved state rather than the request.
                        objMenuItemData = f.ConvertCollectionToContentMenuItemData(GetMenuItemByID(objMenuItemData.ParentId, newItemId, False))
                    Case "library"
                        objMenuItemData = f.ConvertCollectionToLibraryMenuItemData(GetMenuItemByID(objMenuItemData.ParentId, newItemId, False))
                    Case "link"
                        objMenuItemData = f.ConvertCollectionToLinkMenuItemData(GetMenuItemByID(objMenuItemData.ParentId, newItemId, False))
                End Select
                OnAfterAddMenuItem(objMenuItemData)

            End If

            dCurrentUser = uRW.GetUserByID(m_iCallerId, False, False)

            ' For submenus, MenuID is replaced with the original MenuId argument instead of its
            ' Long conversion.
            If sItemType = "submenu" Then
                dNewMenuItem.Remove("MenuID")
                dNewMenuItem.Add(MenuId, "MenuID")
            End If

            ' From here the item collection doubles as the menu update record. The menu fields are
            ' copied from the menu loaded at the start, so UpdateMenu keeps them and mainly
            ' refreshes the edit date and editor.
            dNewMenuItem.Add((dNewItemObj("MenuTitle")), "MenuTitle")
            dNewMenuItem.Add(dNewItemObj("MenuLink"), "MenuLink")
            dNewMenuItem.Add(dNewItemObj("MenuTemplate"), "MenuTemplate")
            dNewMenuItem.Add(dNewItemObj("MenuDescription"), "MenuDescription")
            dNewMenuItem.Add(dNewItemObj("FolderID"), "FolderID")
            dNewMenuItem.Add(dNewItemObj("Recursive"), "Recursive")
            dNewMenuItem.Add(dNewItemObj("DateCreated"), "DateCreated")
            dNewMenuItem.Add(dNewItemObj("MenuImage"), "MenuImage")

            ' A link item's own ImageOverride must be removed first, because Collection keys are
            ' unique and adding the menu's value under the same key would throw.
            If EkFunctions.DoesKeyExist(dNewMenuItem, "ImageOverride") Then
                dNewMenuItem.Remove("ImageOverride")
            End If
            dNewMenuItem.Add(dNewItemObj("ImageOverride"), "ImageOverride")
            dNewMenuItem.Add(dNewItemObj("AssociatedFolderIdList"), "AssociatedFolderIdList")

            If EkFunctions.DoesKeyExist(dNewItemObj, "AssociatedTemplates") Then
                dNewMenuItem.Add(CStr(dNewItemObj("AssociatedTemplates")), "AssociatedTemplates")
            End If

            ' The edit time is stored in UTC, and the editor names come from the caller's user
            ' record fetched above.
            dNewMenuItem.Add(DateTime.UtcNow, "LastEditDate")
            dNewMenuItem.Add(CStr(dCurrentUser("FirstName")), "EditorFName")
            dNewMenuItem.Add(CStr(dCurrentUser("LastName")), "EditorLName")
            dNewMenuItem.Add(m_iCallerId, "UserID")

            If EkFunctions.DoesKeyExist(dNewItemObj, "EnableReplication") Then
                dNewMenuItem.Add(CStr(dNewItemObj("EnableReplication")), "EnableReplication")
            End If

            f.UpdateMenu(dNewMenuItem)


            Return newItemId
        Catch ex As Exception
            ' Every failure, including the not-found, permission and invalid-type errors, goes
            ' through EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
            dCurrentUser = Nothing
            dNewMenuItem = Nothing
            dNewItemObj = Nothing
            f = Nothing
            dCurrentUser = Nothing
        End Try
    End Function

End Class
