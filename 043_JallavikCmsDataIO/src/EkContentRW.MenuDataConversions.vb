Imports Jallavik.Cms.Organization

''' <summary>
''' Menus as data objects: the conversions between the keyed Collections the menu readers give
''' (MenuID, MenuTitle, ParentMenuId, MenuTemplate, ... and ID, MenuID, ItemID, ItemTitle,
''' ItemLink, ItemTarget, Order, ...) and the Organization menu data the menu strategies take, and
''' the menu rows (menu_tbl, menu_to_item_tbl) those Collections describe.
''' </summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' Gives "" both when the key is absent and when its value is Nothing; anything else goes
    ''' through Convert.ToString.
    ''' </summary>
    Private Shared Function Text(ByVal col As Collection, ByVal key As String) As String
        Return If(col.Contains(key) AndAlso col(key) IsNot Nothing, Convert.ToString(col(key)), "")
    End Function

    ''' <summary>
    ''' Gives 0 when the key is absent or its text does not parse as a whole Long, so "abc" and
    ''' "12.5" both come back as 0.
    ''' </summary>
    Private Shared Function Number(ByVal col As Collection, ByVal key As String) As Long
        Dim value As Long
        Return If(col.Contains(key) AndAlso Long.TryParse(Convert.ToString(col(key)), value), value, 0)
    End Function

    ''' <summary>
    ''' A missing key reads as False; otherwise EkFunctions.ReadDbBool decides.
    ''' </summary>
    Private Shared Function Truth(ByVal col As Collection, ByVal key As String) As Boolean
        Return col.Contains(key) AndAlso EkFunctions.ReadDbBool(col(key))
    End Function

    ''' <summary>
    ''' Collection.Add throws on an existing key, so the old entry is removed first. The new entry
    ''' goes to the end of the collection, so only key lookups stay stable.
    ''' </summary>
    Private Shared Sub Put(ByVal col As Collection, ByVal key As String, ByVal value As Object)
        If col.Contains(key) Then col.Remove(key)
        col.Add(value, key)
    End Sub

    ''' <summary>
    ''' Shared by MenuData and SubMenuData. The title falls back to "Title" only when the
    ''' "MenuTitle" key is absent, not when its value is empty.
    ''' </summary>
    Private Shared Sub FillMenu(ByVal col As Collection, ByVal menu As MenuData)
        menu.Id = Number(col, "MenuID")
        menu.Text = If(col.Contains("MenuTitle"), Text(col, "MenuTitle"), Text(col, "Title"))
        menu.Description = Text(col, "MenuDescription")
        menu.Href = Text(col, "MenuLink")
        menu.Template = Text(col, "MenuTemplate")
        menu.FolderId = Number(col, "FolderID")
        menu.ImagePath = Text(col, "MenuImage")
        menu.ImageOverride = Truth(col, "ImageOverride")
        ' Splits on ';' or ',' and drops empty parts, so "a;;b," gives the two entries "a" and
        ' "b".
        menu.AssociatedTemplates = New List(Of String)(Text(col, "AssociatedTemplates").Split(";"c, ","c).Where(Function(s) s.Length > 0))
        ' Same split as above, but each part goes through CLng, so a non-numeric entry throws here
        ' instead of becoming 0 as Number would.
        menu.AssociatedFolders = Text(col, "AssociatedFolderIdList").Split(";"c, ","c).Where(Function(s) s.Length > 0).Select(Function(s) CLng(s)).ToList()
    End Sub

    ''' <summary>
    ''' A missing "ParentMenuId" leaves ParentId at 0.
    ''' </summary>
    Public Function ConvertCollectionToMenuData(ByVal col As Collection) As MenuData
        Dim menu As New MenuData()
        FillMenu(col, menu)
        menu.ParentId = Number(col, "ParentMenuId")
        Return menu
    End Function

    Public Function ConvertCollectionToSubMenuData(ByVal col As Collection) As SubMenuData
        Dim menu As New SubMenuData()
        FillMenu(col, menu)
        menu.ParentId = Number(col, "ParentMenuId")
        Return menu
    End Function

    ''' <summary>
    ''' Id comes from "ID", the menu_to_item_tbl row key, while the item's own id ("ItemID") goes to
    ''' the constructors. Ordinal is narrowed with CInt, so an "Order" outside the Integer range
    ''' throws.
    ''' </summary>
    Private Shared Sub FillItem(ByVal col As Collection, ByVal item As MenuItemData)
        item.Id = Number(col, "ID")
        item.Text = Text(col, "ItemTitle")
        item.Description = Text(col, "ItemDescription")
        item.Target = Text(col, "ItemTarget")
        item.Ordinal = CInt(Number(col, "Order"))
        item.ImagePath = Text(col, "ItemImage")
        item.ImageOverride = Truth(col, "ImageOverride")
    End Sub

    Public Function ConvertCollectionToContentMenuItemData(ByVal col As Collection) As ContentMenuItemData
        Dim item As New ContentMenuItemData(Number(col, "ItemID"), Number(col, "MenuID"))
        FillItem(col, item)
        Return item
    End Function

    Public Function ConvertCollectionToLibraryMenuItemData(ByVal col As Collection) As LibraryMenuItemData
        Dim item As New LibraryMenuItemData(Number(col, "ItemID"), Number(col, "MenuID"), Text(col, "ItemTitle"))
        FillItem(col, item)
        Return item
    End Function

    ''' <summary>
    ''' A link item gets no item id. The menu id, title and link are passed to its constructor
    ''' before FillItem sets the shared fields.
    ''' </summary>
    Public Function ConvertCollectionToLinkMenuItemData(ByVal col As Collection) As LinkMenuItemData
        Dim item As New LinkMenuItemData(Number(col, "MenuID"), Text(col, "ItemTitle"), Text(col, "ItemLink"))
        FillItem(col, item)
        Return item
    End Function

    ''' <summary>Writes the menu's values back under the Collection's keys (a strategy may have changed them).</summary>
    Public Sub PopulateExistingCollectionFromMenuData(ByVal col As Collection, ByVal menu As MenuData)
        ' MenuID, ParentMenuId and the associated template and folder lists are not written back
        ' here. A title read from "Title" is written under "MenuTitle".
        Put(col, "MenuTitle", menu.Text)
        Put(col, "MenuDescription", menu.Description)
        Put(col, "MenuLink", menu.Href)
        Put(col, "MenuTemplate", menu.Template)
        Put(col, "FolderID", menu.FolderId)
        Put(col, "MenuImage", menu.ImagePath)
        Put(col, "ImageOverride", menu.ImageOverride)
    End Sub

    Public Sub PopulateExistingCollectionFromSubMenuData(ByVal col As Collection, ByVal menu As SubMenuData)
        PopulateExistingCollectionFromMenuData(col, menu)
        ' ParentMenuId is written only for submenus.
        Put(col, "ParentMenuId", menu.ParentId)
    End Sub

    Public Sub PopulateExistingCollectionFromMenuItemData(ByVal col As Collection, ByVal item As MenuItemData)
        Put(col, "ItemTitle", item.Text)
        Put(col, "ItemDescription", item.Description)
        Put(col, "ItemTarget", item.Target)
        Put(col, "ItemImage", item.ImagePath)
        Put(col, "ImageOverride", item.ImageOverride)
        ' An empty Href leaves any existing "ItemLink" untouched rather than clearing it.
        If Not String.IsNullOrEmpty(item.Href) Then Put(col, "ItemLink", item.Href)
    End Sub

    ''' <summary>Saves a menu item's title, description, link, target and image (ID names its row).</summary>
    Public Function UpdateMenuItem(ByVal col As Collection) As Boolean
        ' The language comes from "ContentLanguage" when that key is present, otherwise from the
        ' request. ImageOverride is stored as 1 or 0. Returns True only when at least one row was
        ' updated.
        Return ExecLibrarySql("UPDATE menu_to_item_tbl SET item_title = @title, item_description = @description, item_link = @link, item_target = @target, item_image = @image, item_image_override = @override WHERE id = @id AND content_language = @language",
            "@id", Number(col, "ID"), "@language", If(col.Contains("ContentLanguage"), CInt(Number(col, "ContentLanguage")), m_objRI.ContentLanguage), "@title", Text(col, "ItemTitle"), "@description", Text(col, "ItemDescription"), "@link", Text(col, "ItemLink"),
            "@target", Text(col, "ItemTarget"), "@image", Text(col, "ItemImage"), "@override", If(Truth(col, "ImageOverride"), 1, 0)) > 0
    End Function

    ''' <summary>The submenu of the menu (at any depth) that holds the content item, 0 when none.</summary>
    Public Function GetActiveSubmenuId(ByVal menuId As Long, ByVal contentId As Long) As Long
        ' Breadth-first walk from menuId through submenu items (item_type 4, whose item_id is the
        ' child menu id), checking each menu for the content as item_type 1. If menuId itself
        ' holds the content, it is returned. For example, if menu 5 holds submenu 7, which holds
        ' content 42, then 5 fails, 7 is queued and 7 is returned.
        Dim pending As New Queue(Of Long)({menuId})
        Dim seen As New HashSet(Of Long)
        While pending.Count > 0
            Dim id As Long = pending.Dequeue()
            ' HashSet.Add returns False for an id already visited, so a menu reached twice, or
            ' through a cycle, is checked only once.
            If Not seen.Add(id) Then Continue While
            If ScalarLong("SELECT COUNT(*) FROM menu_to_item_tbl WHERE mnu_id = @menu AND item_id = @content AND item_type = 1 AND content_language = @language", "@menu", id, "@content", contentId, "@language", m_objRI.ContentLanguage) > 0 Then Return id
            For Each child As Long In ReadList(Function(r) Num(r, "item_id"), "SELECT item_id FROM menu_to_item_tbl WHERE mnu_id = @menu AND item_type = 4 AND content_language = @language", "@menu", id, "@language", m_objRI.ContentLanguage)
                pending.Enqueue(child)
            Next
        End While
        ' No menu reachable from menuId holds the content.
        Return 0
    End Function

    ''' <summary>The menu as Ax menu data with its items (submenus marked HasChildren), in their order.</summary>
    Public Function GetAllMenuDataForParent(ByVal menuId As Long, ByVal languageId As Integer) As AxMenuData
        Dim menu As New AxMenuData()
        Dim row As Collection = ReadLibraryRow(AddressOf RowToCollection, "SELECT mnu_id, mnu_name, mnu_description, mnu_link FROM menu_tbl WHERE mnu_id = @id AND content_language = @language", "@id", menuId, "@language", languageId)
        ' With no menu row, the returned object keeps its defaults: no ID, no items.
        If row.Count = 0 Then Return menu
        menu.ID = menuId
        menu.Title = EkFunctions.ReadDbString(row("mnu_name"))
        menu.Description = EkFunctions.ReadDbString(row("mnu_description"))
        menu.Link = EkFunctions.ReadDbString(row("mnu_link"))
        ' Items keep the order_loc order. HasChildren is set only for submenu items (type 4), and
        ' every item takes languageId as its language.
        menu.Item = ReadList(Function(r) New AxMenuItemData With {.ID = Num(r, "id"), .ItemID = Num(r, "item_id"), .ItemTitle = Text(r, "item_title"), .ItemLink = Text(r, "item_link"), .ItemTarget = Text(r, "item_target"), .ItemType = CType(Num(r, "item_type"), EkEnumeration.CMSMenuItemType), .HasChildren = Num(r, "item_type") = 4, .ContentLanguage = languageId},
            "SELECT id, item_id, item_title, item_link, item_target, item_type FROM menu_to_item_tbl WHERE mnu_id = @id AND content_language = @language ORDER BY order_loc", "@id", menuId, "@language", languageId).ToArray()
        menu.ItemCount = menu.Item.Length
        ' The menu has children as soon as it has any item, of any type.
        menu.HasChildren = menu.ItemCount > 0
        Return menu
    End Function
End Class
