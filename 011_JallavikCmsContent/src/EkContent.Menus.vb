' Reads menus for the content class and turns stored menu items into ready-to-render entries.
' GetMenuByID loads one menu, uses the caller's permissions to decide whether to attach its folder
' path and which caller id to resolve items under, then passes each item through pMenuItem.
' pMenuItem rewrites targets and links, fills empty titles from content, sub-menu or library data,
' and blanks items it cannot resolve so the loop drops them. For nested menus the two call each
' other, and the content branch briefly switches m_RequestInfo.ContentLanguage to the item's
' language. GetEcmMenuItems returns only the resolved items, and the GetMenuReport overloads list
' menus filtered by role or folder permission.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Library

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Builds the menu collection from the data layer, adds a "Path" entry, and replaces "Items"
    ''' with the resolved entries. An unknown id gives back the empty collection unchanged.
    ''' Recursive is passed to pMenuItem, which calls back here for nested menus.
    ''' </summary>
    Public Function GetMenuByID(ByVal MenuId As Object, ByVal PreviewMode As Object, Optional ByVal Recursive As Boolean = True) As Collection
        Dim coll As Collection = New Collection
        Dim folder As Collection = New Collection
        Dim items As Collection = New Collection
        Dim subitems As Collection = New Collection
        Dim itemcnt As Long

        Dim _bPreview As Boolean
        Dim ContentItem As Collection = New Collection
        Dim strPath As String = ""
        ' A value of -1 means "not yet chosen". A value of 0 makes pMenuItem resolve content the
        ' way it does for a caller with id 0. Otherwise the value becomes the caller's own id.
        Dim CSB As Long = -1

        Try
            _bPreview = CBool(PreviewMode)

            coll = (New EkContentRW(Me.m_RequestInfo)).GetMenuByID("", "", CLng(MenuId), 0, 0, True)
            If coll.Count > 0 Then
                ' When the caller id is 0 or less, the permission test is skipped. The path stays
                ' "" and CSB takes that caller id.
                If Me.m_iCallerId > 0 Then
                    ' The caller is restricted only when all four grants are missing: folder
                    ' Collections permission, CollectionAdmin, FolderSubmitWorkflow on this
                    ' folder, and TrustedEditor. Any one of them yields the folder path and
                    ' resolution under the caller's own id.
                    If Not IsAllowed(CLng(coll("FolderID")), 0, "Folder", "Collections", 0) And Not IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, Me.m_iCallerId, False) And Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.FolderSubmitWorkflow, CLng(coll("FolderID")), m_RequestInfo.CallerId, False) And Not IsARoleMember(EkEnumeration.CmsRoleIds.TrustedEditor, m_RequestInfo.CallerId, False) Then
                        CSB = 0
                        strPath = ""
                    Else
                        strPath = GetFolderPath(CLng(coll("FolderID")))
                    End If
                End If
                ' "Path" is added whenever the menu exists, and it is "" for restricted or id-less
                ' callers.
                coll.Add(strPath, "Path")
                If CSB = -1 Then
                    CSB = Me.m_iCallerId
                End If
                For Each ContentItem In coll("Items")
                    Call pMenuItem(CLng(coll("MenuID")), CLng(coll("FolderID")), CSB, _bPreview, ContentItem, Recursive)
                    ' pMenuItem receives ContentItem ByRef and sets it to Nothing for items it
                    ' cannot resolve. Those items, and any empty ones, are left out of the new
                    ' list.
                    If Not (ContentItem Is Nothing) Then
                        If (ContentItem.Count <> 0) Then
                            items.Add(ContentItem)
                        End If
                    End If
                Next
                ' "Items" is replaced by the entries that survive resolving.
                coll.Remove("Items")
                coll.Add(items, "Items")
            End If
            GetMenuByID = coll
            items = Nothing
            coll = Nothing
        Catch ex As Exception
            Call EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Completes one menu item in place according to its ItemType. Item is ByRef so that setting it
    ''' to Nothing tells GetMenuByID to drop the entry. A CallerID of 0 reads content through
    ''' ShowContentv2_0 with the preview flag, and any other value uses GetContentByIDv2_0.
    ''' </summary>
    Private Sub pMenuItem(ByVal MenuId As Long, ByVal FolderId As Long, ByVal CallerID As Long, ByVal bPreview As Boolean, ByRef Item As Collection, Optional ByVal Recursive As Boolean = True)
        Dim ObjContent As Object = New Object
        Dim XafcollCol As Collection = New Collection
        Dim DBObj As EkContentRW
        Dim LinkUrl As String
        Dim LibraryObj As EkLibrary
        Dim Target As String = "", ContentType As String = "", Path As String = "", sTitle As String = ""

        Try
            ' The request language is saved here because the content branch may switch to the
            ' item's own language and must set it back.
            Dim RequestLang As Integer = Me.m_RequestInfo.ContentLanguage
            DBObj = New EkContentRW(Me.m_RequestInfo)
            LibraryObj = New EkLibrary(Me.m_RequestInfo)
            ' The stored title is kept as "DefaultTitle" before later steps may fill an empty
            ' "ItemTitle" from content, menu or library data.
            Item.Add(Item("ItemTitle"), "DefaultTitle")
            Target = Item("ItemTarget").ToString
            ' A Collection value cannot be overwritten by key, so each rewrite in this method
            ' removes the key and adds it again.
            Item.Remove("ItemTarget")

            ' The target is stored as the text of a CMSLinkTarget member's numeric value, and
            ' GetHashCode on an enum returns that value. Matches become "popup", "parent", "top"
            ' or "self", and anything else is kept as stored.
            If (Target = Jallavik.Cms.Common.EkEnumeration.CMSLinkTarget.NewWindow.GetHashCode.ToString) Then
                Item.Add("popup", "ItemTarget")
            ElseIf (Target = Jallavik.Cms.Common.EkEnumeration.CMSLinkTarget.Parent.GetHashCode.ToString) Then
                Item.Add("parent", "ItemTarget")
            ElseIf (Target = Jallavik.Cms.Common.EkEnumeration.CMSLinkTarget.Top.GetHashCode.ToString) Then
                Item.Add("top", "ItemTarget")
            ElseIf (Target = Jallavik.Cms.Common.EkEnumeration.CMSLinkTarget.Self.GetHashCode.ToString) Then
                Item.Add("self", "ItemTarget")
            Else
                Item.Add(Target, "ItemTarget")
            End If

            If (Item("ItemType") = Cms.Common.EkEnumeration.CMSMenuItemType.Content) Then
                ' For this caller, content whose title comes back empty counts as not visible, and
                ' the item is dropped.
                If (CallerID = 0) Then
                    ObjContent = Nothing
                    ObjContent = Me.ShowContentv2_0(Item("ItemID"), bPreview, False)
                    If (ObjContent.Title = "") Then
                        Item = Nothing
                        Exit Sub
                    End If
                    ContentType = ObjContent.ContentType
                    Path = ObjContent.FolderID
                    sTitle = ObjContent.Title
                Else
                    ' A numeric ContentLanguage on the item decides which language version
                    ' GetContentByIDv2_0 fetches.
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(Item, "ContentLanguage") AndAlso Jallavik.Cms.Common.EkFunctions.IsNumeric(Item("ContentLanguage")) Then
                        m_RequestInfo.ContentLanguage = Item("ContentLanguage")
                    End If

                    Try
                        ObjContent = Me.GetContentByIDv2_0(Item("ItemID"))
                    Catch ex As Exception
                        m_RequestInfo.ContentLanguage = RequestLang
                        Item = Nothing
                        Exit Sub
                    End Try
                    If ObjContent.Count = 0 Then
                        m_RequestInfo.ContentLanguage = RequestLang
                        Item = Nothing
                        Exit Sub
                    Else
                        If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(Item, "ContentLanguage") Then
                            Item.Remove("ContentLanguage")
                        End If
                        ' The item's language is replaced by the language of the content actually
                        ' returned.
                        Item.Add(ObjContent("ContentLanguage"), "ContentLanguage")
                        m_RequestInfo.ContentLanguage = RequestLang
                        ContentType = ObjContent("ContentType")
                        Path = ObjContent("FolderID")
                        sTitle = ObjContent("ContentTitle")
                    End If

                End If
                ' With LinkType "1" and a stored link, the URL is built from the site root. For
                ' example, link "page.aspx", ItemID 15 and ContentType 1 give m_strSite &
                ' "page.aspx?id=15". ContentType 2 uses "?ekfrm=" instead.
                If (Item("LinkType") = "1") And (System.Convert.ToString(Item("ItemLink")) <> "") Then
                    If ContentType = 2 Then
                        LinkUrl = m_strSite & Item("ItemLink") & "?ekfrm=" & Item("ItemID")
                    Else
                        LinkUrl = m_strSite & Item("ItemLink") & "?id=" & Item("ItemID")
                    End If
                    Item.Remove("ItemLink")
                    Item.Add(LinkUrl, "ItemLink")
                Else
                    ' Otherwise the library entry for the content is looked up in its folder,
                    ' under "forms" for type 2 and "quicklinks" for other types. If no entry is
                    ' found, the stored link is left as it is.
                    If ContentType = 2 Then
                        XafcollCol = DBObj.GetLibItemByContentAndParentv2_0("forms", Item("ItemID"), CLng(Path))
                    Else
                        XafcollCol = DBObj.GetLibItemByContentAndParentv2_0("quicklinks", Item("ItemID"), CLng(Path))
                    End If

                    If (XafcollCol.Count <> 0) Then
                        Item.Remove("ItemLink")
                        LinkUrl = XafcollCol.Item(1)("LibraryFilename")
                        ' Site-relative filenames get the site path. Handler links to
                        ' downloadasset.aspx get the application path instead, for example
                        ' ApplicationPath & "downloadasset.aspx?id=3". Links containing
                        ' "javascript:" are left unchanged.
                        If (LinkUrl.ToString.ToLower().IndexOf("javascript:") = -1) AndAlso (LinkUrl.ToString.ToLower().IndexOf("downloadasset.aspx") = -1) Then
                            LinkUrl = AppendSitePathToFile(LinkUrl)
                        End If
                        If LinkUrl.ToString.ToLower().IndexOf("downloadasset.aspx") > -1 Then
                            LinkUrl = Me.m_RequestInfo.ApplicationPath & LinkUrl
                        End If
                        Item.Add(LinkUrl, "ItemLink")
                    End If
                End If
                If CStr(Item("ItemTitle")).Length = 0 Then
                    Item.Remove("ItemTitle")
                    Item.Add(sTitle, "ItemTitle")
                End If
                Item.Add(ContentType, "ContentType")
            ElseIf (Item("ItemType") = Jallavik.Cms.Common.EkEnumeration.CMSMenuItemType.Menu) Then
                Dim objSubMenu As SubMenuTitleLink = Nothing
                ObjContent = Nothing
                ' Recursive mode resolves the whole nested menu through GetMenuByID, including its
                ' permission rules, and drops the item if that menu comes back empty.
                ' Non-recursive mode reads only the sub-menu's title, link and language.
                If Recursive Then
                    ObjContent = Me.GetMenuByID(Item("ItemID"), bPreview)
                    If (ObjContent.Count = 0) Then
                        Item = Nothing
                        Exit Sub
                    End If
                Else
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(Item, "ContentLanguage") AndAlso Jallavik.Cms.Common.EkFunctions.IsNumeric(Item("ContentLanguage")) Then
                        objSubMenu = DBObj.GetSubMenuData(CLng(Item("ItemID")), CInt(Item("ContentLanguage")))
                    Else
                        objSubMenu = DBObj.GetSubMenuData(CLng(Item("ItemID")))
                    End If
                End If

                If CStr(Item("ItemTitle")).Length = 0 Then
                    Item.Remove("ItemTitle")
                    If Recursive Then
                        Item.Add(ObjContent("MenuTitle"), "ItemTitle")
                    Else
                        Item.Add(objSubMenu.MenuTitle, "ItemTitle")
                    End If
                End If

                If CStr(Item("ItemLink")).Length = 0 Then
                    Item.Remove("ItemLink")
                    If Recursive Then
                        Item.Add(ObjContent("MenuLink"), "ItemLink")
                    Else
                        Item.Add(objSubMenu.MenuLink, "ItemLink")
                    End If
                End If
                ' In non-recursive mode ObjContent is still Nothing at this point, so "Menu" holds
                ' Nothing.
                Item.Add(ObjContent, "Menu")
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(Item, "ContentLanguage") Then
                    Item.Remove("ContentLanguage")
                End If
                If Recursive Then
                    Item.Add(ObjContent("ContentLanguage"), "ContentLanguage")
                Else
                    Item.Add(objSubMenu.ContentLanguage, "ContentLanguage")
                End If

            ElseIf (Item("ItemType") = Jallavik.Cms.Common.EkEnumeration.CMSMenuItemType.Asset) Then
                ObjContent = Nothing
                XafcollCol = New Collection
                XafcollCol.Add(CLng(Item("ItemID")), "LibraryID")
                ' The item id is looked up as a library id. A missing library entry drops the
                ' item.
                ObjContent = LibraryObj.GetLibraryItemByIDv4_5(XafcollCol, False, -9999)
                If (ObjContent.Count = 0) Then
                    Item = Nothing
                    Exit Sub
                End If
                ' Unlike content items, an asset's link is always replaced by the raw library
                ' filename, with no site path added.
                Item.Remove("ItemLink")
                Item.Add(ObjContent("LibraryFilename"), "ItemLink")

                If CStr(Item("ItemTitle")).Length = 0 Then
                    Item.Remove("ItemTitle")
                    Item.Add(ObjContent("LibraryTitle"), "ItemTitle")
                End If
                If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ObjContent, "ContentID")) Then
                    Item.Add(ObjContent("ContentID"), "ContentID")
                End If
                Item.Add(ObjContent("LibraryType"), "ContentType")
            ElseIf (Item("ItemType") = Jallavik.Cms.Common.EkEnumeration.CMSMenuItemType.Submenu) Then
                ' do nothing for the sub-menu.
            End If
            ' Path is set only in the content branch, from the content's folder. A stored FolderId
            ' that differs is corrected, so FolderId 4 with content in folder 9 becomes "9".
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(Item, "FolderId") = True And Path <> "" Then
                If CLng(Item("FolderId")) <> CLng(Path) Then
                    Item.Remove("FolderId")
                    Item.Add(Path, "FolderId")
                End If
            End If

            DBObj = Nothing
            ObjContent = Nothing
            LibraryObj = Nothing
        Catch ex As Exception
            Call EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the resolved "Items" of the menu, or an empty collection when the menu is not found.
    ''' The Finally block clears the locals only after the return value has been taken, so the
    ''' caller still receives the list.
    ''' </summary>
    Public Function GetEcmMenuItems(ByVal ID As Object, ByVal GetHTML As Object, ByVal PreviewMode As Object) As Collection
        Dim objMenu As Collection = Nothing
        Dim objMenuItems As Collection = Nothing

        Try
            objMenu = GetMenuByID(ID, PreviewMode)
            If (objMenu.Count <> 0) Then
                objMenuItems = objMenu("Items")
            Else
                objMenuItems = New Collection
            End If
            Return objMenuItems
        Catch ex As Exception
            Call EkException.ThrowException(ex)
        Finally
            objMenuItems = Nothing
            objMenu = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Admins (CollectionAdmin or TrustedEditor) see every menu. Other callers must be logged in
    ''' and see only menus whose folder grants them Collections permission. Each kept menu gets its
    ''' folder "Path".
    ''' </summary>
    Public Function GetMenuReport(ByVal ErrString As String) As Collection
        Dim coll As Collection = New Collection
        Dim folder As Collection = New Collection
        Dim fcollCol As Collection = New Collection
        Dim bIsAdmin As Boolean = False

        GetMenuReport = Nothing

        Try
            bIsAdmin = (IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, Me.m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.TrustedEditor, Me.m_RequestInfo.CallerId, False))
            If Not bIsAdmin AndAlso Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            coll = (New EkContentRW(Me.m_RequestInfo)).GetAllMenuInfo(0, False, "")
            For Each folder In coll
                If bIsAdmin OrElse IsAllowed(CLng(folder.Item("FolderID")), 0, "Folder", "Collections", 0) Then
                    folder.Add(GetFolderPath(CLng(folder.Item("FolderID"))), "Path")
                    fcollCol.Add(folder)
                End If
            Next
            Return fcollCol
        Catch ex As Exception
            Call EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Uses the same permission filter as the other overload, but passes the search text and page
    ''' request to the data layer and adds no "Path".
    ''' </summary>
    Public Function GetMenuReport(ByVal SearchText As String, ByRef request As PageRequestData) As Collection
        Dim coll As Collection = New Collection
        Dim folder As Collection = New Collection
        Dim fcollCol As Collection = New Collection
        Dim bIsAdmin As Boolean = False

        GetMenuReport = Nothing
        Try
            bIsAdmin = (IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, Me.m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.TrustedEditor, Me.m_RequestInfo.CallerId, False))
            If Not bIsAdmin AndAlso Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            coll = (New EkContentRW(Me.m_RequestInfo)).GetMenuReport(0, False, "", SearchText, request)
            For Each folder In coll
                If bIsAdmin OrElse IsAllowed(CLng(folder.Item("FolderID")), 0, "Folder", "Collections", 0) Then
                    fcollCol.Add(folder)
                End If
            Next
            Return fcollCol
        Catch ex As Exception
            Call EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' A result of 0 from AddMenuItem is reported as True, and any other value as False.
    ''' </summary>
    Public Function AddItemToEcmMenu(ByVal MenuId As Object, ByVal ItemObj As Object) As Boolean
        Return (AddMenuItem(MenuId, ItemObj) = 0)
    End Function
End Class
