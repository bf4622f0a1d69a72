Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Organization

Partial Public Class EkContent
    Implements DataIO.IPermission

    ''' <summary>
    ''' Maps ItemObj into a keyed Collection, converts it to typed data for the before-update
    ''' handlers, copies their changes back and writes it. It then re-reads the stored item for the
    ''' after-update handlers. The Boolean result is whatever m_refApi.UpdateMenuItem returns.
    ''' </summary>
    Public Function UpdateMenuItem(ByVal ItemObj As Object) As Boolean
        Dim col As New Collection
        Try
            Dim htmlTmpl As String
            Dim m_refApi As New DataIO.EkContentRW(m_RequestInfo)
            Dim result As Object
            Dim t_Target As String
            ' A Target key wins over ItemTarget. Frame names map to numbers: blank 1, self 2,
            ' parent 3, top 4, with or without the underscore. For example, "_Top" gives 4L, while
            ' an unknown name such as "main" is stored as the lowercase string "main".
            If (EkFunctions.DoesKeyExist(ItemObj, "Target")) Then
                t_Target = LCase(ItemObj("Target"))
                If (((t_Target = "top") Or (t_Target = "_top"))) Then
                    col.Add(4L, "ItemTarget")
                ElseIf (((t_Target = "parent") Or (t_Target = "_parent"))) Then
                    col.Add(3L, "ItemTarget")
                ElseIf (((t_Target = "blank") Or (t_Target = "_blank"))) Then
                    col.Add(1L, "ItemTarget")
                ElseIf (((t_Target = "self") Or (t_Target = "_self") Or (t_Target = "2"))) Then
                    col.Add(2L, "ItemTarget")
                Else
                    col.Add(t_Target, "ItemTarget")
                End If
            Else
                If (EkFunctions.DoesKeyExist(ItemObj, "ItemTarget")) Then
                    ' ItemTarget is trimmed as well as lowercased. Here the digit forms "1" to "4"
                    ' are also matched, so " 3 " gives 3L.
                    t_Target = LCase(Trim(ItemObj("ItemTarget")))
                    If (((t_Target = "top") Or (t_Target = "_top") Or (t_Target = "4"))) Then
                        col.Add(4L, "ItemTarget")
                    ElseIf (((t_Target = "parent") Or (t_Target = "_parent") Or (t_Target = "3"))) Then
                        col.Add(3L, "ItemTarget")
                    ElseIf (((t_Target = "blank") Or (t_Target = "_blank") Or (t_Target = "1"))) Then
                        col.Add(1L, "ItemTarget")
                    ElseIf (((t_Target = "self") Or (t_Target = "_self") Or (t_Target = "2"))) Then
                        col.Add(2L, "ItemTarget")
                    Else
                        col.Add(t_Target, "ItemTarget")
                    End If
                Else
                    ' When neither key exists, t_Target was never assigned, so Nothing is stored
                    ' under ItemTarget.
                    col.Add(t_Target, "ItemTarget")
                End If
            End If
            col.Add(ItemObj("ItemTitle"), "ItemTitle")
            col.Add(ItemObj("ItemLink"), "ItemLink")
            col.Add(ItemObj("ItemDescription"), "ItemDescription")
            col.Add(ItemObj("ItemID"), "ItemID")

            ' If the LinkType value is not assigned then set it to 0 (NO EFFECT)
            If Not (col.Contains("LinkType")) Then
                If (EkFunctions.DoesKeyExist(ItemObj, "LinkType")) Then
                    col.Add(ItemObj("LinkType"), "LinkType")
                Else
                    col.Add("0", "LinkType")
                End If
            End If

            htmlTmpl = ItemObj("ItemImage")
            col.Add(htmlTmpl, "ItemImage")
            ' CInt throws on a non-numeric ImageOverride. That exception goes through the Catch
            ' below like any other failure.
            col.Add(CInt(ItemObj("ImageOverride")), "ImageOverride")
            ' The stored record is read only for its ItemType, which chooses the converter: 1
            ' content, 2 library, 5 link. Any other type leaves itemData as the empty MenuItemData
            ' created on the next line.
            Dim existingMenuItemColl As Collection = GetMenuItemByID(0, CLng(ItemObj("ItemID")), False)
            Dim itemData As Organization.MenuItemData = New Organization.MenuItemData()

            Select Case Convert.ToInt32(existingMenuItemColl.Item("ItemType"))
                Case 1
                    itemData = m_refApi.ConvertCollectionToContentMenuItemData(col)
                Case 2
                    itemData = m_refApi.ConvertCollectionToLibraryMenuItemData(col)
                Case 5
                    itemData = m_refApi.ConvertCollectionToLinkMenuItemData(col)
            End Select
            itemData.ItemId = 0
            ' Handlers see the menu item's ID in Id, while ItemId is forced to 0.
            itemData.Id = ItemObj("ItemID")
            ' A handler may change itemData. The next call copies its values back into col, so
            ' those changes reach the database write.
            OnBeforeUpdateMenuItem(itemData)

            m_refApi.PopulateExistingCollectionFromMenuItemData(col, itemData)
            ' Collection items cannot be reassigned. ItemID is therefore removed and re-added as a
            ' Long from ItemObj, overriding whatever the copy-back placed there.
            col.Remove("ItemID")
            col.Add(CLng(ItemObj("ItemID")), "ItemID")
            result = m_refApi.UpdateMenuItem(col)
            ' The same ItemType branch is used to re-read the item by ID after the write. This way
            ' OnAfterUpdateMenuItem receives the stored values rather than the input.
            Select Case Convert.ToInt32(existingMenuItemColl.Item("ItemType"))
                Case 1
                    itemData = m_refApi.ConvertCollectionToContentMenuItemData(GetMenuItemByID(0, CLng(ItemObj("ItemID")), False))
                Case 2
                    itemData = m_refApi.ConvertCollectionToLibraryMenuItemData(GetMenuItemByID(0, CLng(ItemObj("ItemID")), False))
                Case 5
                    itemData = m_refApi.ConvertCollectionToLinkMenuItemData(GetMenuItemByID(0, CLng(ItemObj("ItemID")), False))
            End Select

            OnAfterUpdateMenuItem(itemData)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Checks permission and sibling title uniqueness, then builds a Collection with the editor's
    ''' name. It routes that through the menu or submenu before-update handlers, writes it, and
    ''' re-reads the menu for the after-update handlers.
    ''' </summary>
    Public Function UpdateMenu(ByVal MenuObj As Object) As Boolean
        Dim m_refApi As DataIO.EkContentRW
        Dim col As New Collection
        Dim m_refUsers As New DataIO.EkUserRW(m_RequestInfo)
        Try
            m_refApi = New DataIO.EkContentRW(m_RequestInfo)
            ' Any one of four grants is enough: Collections permission on the folder, the
            ' AdminFolderUsers role for that folder, the AminCollectionMenu role, or the AdminMenu
            ' role.
            If Not ((Me.IsAllowed(CLng(MenuObj("FolderID")), 0, "Folder", "Collections", 0)) OrElse (Me.IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, CLng(MenuObj("FolderID")), m_RequestInfo.CallerId, False)) OrElse (Me.IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False)) OrElse (Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminMenu, m_RequestInfo.CallerId, False))) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            ' Both titles are lowercased before comparing, so a case-only rename such as "News" to
            ' "news" skips the sibling title check.
            Dim existingMenuTitle As String = GetMenuDataByID(CLng(MenuObj("MenuID"))).Title.ToLower()
            Dim updatedMenuTitle As String = MenuObj("MenuTitle").ToString().ToLower()
            If (existingMenuTitle <> updatedMenuTitle) Then
                ' The uniqueness check looks at the parent menu's submenus using the new title in
                ' its original case.
                If (m_refApi.IsSubmenuTitleExists(m_refApi.GetParentMenu(CLng(MenuObj("MenuID"))), CStr(MenuObj("MenuTitle")))) Then
                    ' Submenu title exists in the parent menu. Hence show error message and exit! 
                    Throw (New Exception(GetMessage("com: Menu Title Exists")))
                End If
            End If
            ' The caller's user record supplies the first and last names stored as EditorFName and
            ' EditorLName.
            Dim userInfo As Collection = m_refUsers.GetUserByID(m_iCallerId, False, False)

            Dim myMenu As Collection
            col = New Collection
            col.Add(CLng(MenuObj("MenuID")), "MenuID")
            col.Add(CLng(MenuObj("FolderID")), "FolderID")
            col.Add(CStr(MenuObj("MenuTitle")), "MenuTitle")
            col.Add(CStr(MenuObj("MenuLink")), "MenuLink")
            col.Add(CStr(MenuObj("MenuTemplate")), "MenuTemplate")
            col.Add(CStr(MenuObj("MenuDescription")), "MenuDescription")
            col.Add(CLng(MenuObj("Recursive")), "Recursive")
            col.Add(m_iCallerId, "UserID")
            col.Add(CStr(userInfo("FirstName")), "EditorFName")
            col.Add(CStr(userInfo("LastName")), "EditorLName")
            col.Add(CStr(MenuObj("MenuImage")), "MenuImage")
            col.Add(CStr(MenuObj("ImageOverride")), "ImageOverride")
            ' These three keys are added only when the caller supplied them, so an absent key is
            ' never sent as an empty value.
            If (EkFunctions.DoesKeyExist(MenuObj, "AssociatedFolderIdList")) Then
                col.Add(CStr(MenuObj("AssociatedFolderIdList")), "AssociatedFolderIdList")
            End If
            If (EkFunctions.DoesKeyExist(MenuObj, "AssociatedTemplates")) Then
                col.Add(CStr(MenuObj("AssociatedTemplates")), "AssociatedTemplates")
            End If

            If (EkFunctions.DoesKeyExist(MenuObj, "EnableReplication")) Then
                col.Add(CStr(MenuObj("EnableReplication")), "EnableReplication")
            End If

            ' IsSubMenu decides whether the MenuData or the SubMenuData converter is used and
            ' which before and after events fire. Before-handler changes are copied back into col
            ' ahead of the write.
            myMenu = m_refApi.GetMenuByID("", "", CLng(MenuObj("MenuID")), 0, 0, True)

            Dim menuInfo As Object = Nothing
            Select Case myMenu.Item("IsSubMenu")
                Case False
                    menuInfo = m_refApi.ConvertCollectionToMenuData(col)
                    OnBeforeUpdateMenu(menuInfo)
                    m_refApi.PopulateExistingCollectionFromMenuData(col, menuInfo)
                Case True
                    menuInfo = m_refApi.ConvertCollectionToSubMenuData(col)
                    OnBeforeUpdateSubMenu(menuInfo)
                    m_refApi.PopulateExistingCollectionFromSubMenuData(col, menuInfo)
            End Select

            UpdateMenu = m_refApi.UpdateMenu(col)

            menuInfo = Nothing
            ' The menu is re-read by ID after the write, so the after-update handlers get the
            ' stored state.
            Select Case myMenu.Item("IsSubMenu")
                Case False
                    menuInfo = m_refApi.ConvertCollectionToMenuData(GetMenuByID(CLng(MenuObj("MenuID")), False, True))
                    OnAfterUpdateMenu(menuInfo)
                Case True
                    menuInfo = m_refApi.ConvertCollectionToSubMenuData(GetMenuByID(CLng(MenuObj("MenuID")), False, True))
                    OnAfterUpdateSubMenu(menuInfo)
            End Select
        Catch ex As Exception
            ' Any failure, including the permission and duplicate-title exceptions above, is
            ' passed to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
    End Function
End Class
