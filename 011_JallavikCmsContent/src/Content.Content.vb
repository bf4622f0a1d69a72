' Builds a nested array of MenuItemData from three menu DataTables by recursion. A root call, with
' MenuParentId -1, wraps the whole tree in one parent entry. Each deeper call filters
' MenuItemTable by menu id and turns each row into a content, submenu, hyperlink or library entry,
' and submenu rows call the method again with the submenu's id, so the nesting follows the
' mti_mnu_id links in the data. Links are built from request paths in m_RequestInfo and m_strSite.
' The method writes alias page names back into MenuItemTable rows and resets
' SubMenuTable.DefaultView.RowFilter, so both tables are shared, changing state across the
' recursion.
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Search.EkSearchResultInfo
Imports Jallavik.Cms.Search.Expression
Imports Jallavik.Cms.Framework.Search

Imports System.IO
Imports System.Collections.Generic
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.PageBuilder
Imports Jallavik.Cms.Controls
Imports Jallavik.Cms.Events
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Search.Solr

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission 'implement the interface  (! _____ IPermission ____ !)  ## ECM-3485 ##  6/15/2011  ##

    ''' <summary>
    ''' Used to populate the Menu dropdownlist.
    ''' </summary>
    ''' <param name="MenuTable">A datatable of all Menus and SubMenus and their associated folder_id</param>
    ''' <param name="SubMenuTable">A datatable of all SubMenus</param>
    ''' <param name="MenuItemTable">A datatable of all Menu's MenuItems</param>
    ''' <param name="MenuParentId">MenuId of the MenuItem's parent menu. If this is zero, MenuId is a MenuID</param>
    Private Function ConvertDataSetToMenuItemDataArr(ByVal MenuTable As DataTable, ByVal SubMenuTable As DataTable, ByVal MenuItemTable As DataTable, ByVal MenuId As Long, ByVal MenuParentId As Long, ByVal SuppressAddEdit As Boolean) As MenuItemData()
        ' Entries are collected in the order of the filtered view. The list is returned as an
        ' array even after an exception, so callers get an empty or partial array rather than
        ' Nothing.
        Dim menuItemList As New List(Of MenuItemData)
        Dim menuTreeObj As MenuItemData = Nothing
        Dim menuObj As MenuData = Nothing
        Dim pageUrl As String = String.Empty
        Dim menuImage As String = String.Empty
        Dim menuLink As String = String.Empty
        ' libFn1 keeps the row's stored file name as it was before an alias page name overwrites
        ' the file name columns. It later feeds ItemQuickLink for content and library items.
        Dim libFn1 As String = String.Empty


        Try

            ' -1 marks the root call. The first MenuTable row goes to AddParentMenu, and a
            ' recursive call with MenuParentId 0 fills that entry's children from MenuId. The
            ' placeholder check near the end excludes -1, so the root level returns just this one
            ' entry.
            If (MenuParentId = -1) Then
                menuTreeObj = New MenuItemData
                menuTreeObj = AddParentMenu(MenuTable.Rows(0))
                'using folder id from .menus table, not .menu_item table
                menuTreeObj.Menu.Item = ConvertDataSetToMenuItemDataArr(MenuTable, SubMenuTable, MenuItemTable, MenuId, 0, False)
                menuItemList.Add(menuTreeObj)
            Else
                ' Only items whose mti_mnu_id equals MenuId are kept. For example, MenuId 12 gives
                ' the filter "mti_mnu_id=12".
                Dim recs As DataView = New DataView(MenuItemTable, "mti_mnu_id=" & MenuId, "", DataViewRowState.CurrentRows)

                For Each row As DataRowView In recs
                    Dim t As CMSMenuItemType
                    t = CType(EkFunctions.ReadDbWholeNumber(row.Row("mti_item_type")), CMSMenuItemType)
                    Dim i As Long
                    i = EkFunctions.ReadDbLongNumber(row.Row("mti_item_id"))
                    Dim pageName As String = EkFunctions.ReadDbString(row.Row("alias_pagename"))
                    ' libFn1 is reset for every row so a previous row's name cannot carry over.
                    ' lib_filename is preferred, lib_filename2 is the fallback, and the value
                    ' stays empty when both are null.
                    libFn1 = String.Empty
                    If Not (IsDBNull(row.Row("lib_filename"))) Then
                        libFn1 = row.Row("lib_filename")
                    ElseIf Not (IsDBNull(row.Row("lib_filename2"))) Then
                        libFn1 = row.Row("lib_filename2")
                    End If
                    ' Writing the alias into both columns changes the DataTable itself. Later
                    ' reads in this row, recursive calls that receive recs.Table, and the caller's
                    ' table all see the alias in place of the stored file name.
                    If Not String.IsNullOrEmpty(pageName) Then
                        row.Row("lib_filename") = pageName
                        row.Row("lib_filename2") = pageName
                    End If
                    ' Rows whose item type matches none of the four cases add no entry.
                    Select Case t
                        Case CMSMenuItemType.Content
                            ' A content row with a null con_content_type adds nothing to the list.
                            If Not (IsDBNull(row.Row("con_content_type"))) Then
                                menuTreeObj = New MenuItemData
                                menuTreeObj.ItemID = EkFunctions.ReadDbLongNumber(row.Row("mti_item_id"))
                                If EkFunctions.ReadDbString(row.Row("mti_item_title")) <> "" Then
                                    menuTreeObj.ItemTitle = EkFunctions.ReadDbString(row.Row("mti_item_title"))
                                Else
                                    menuTreeObj.ItemTitle = EkFunctions.ReadDbString(row.Row("con_content_title"))
                                End If
                                menuTreeObj.ItemDescription = EkFunctions.ReadDbString(row.Row("mti_item_description"))
                                'only process non-null lib_filename's; ItemLink defaults to "Linkit..."
                                If (Convert.ToString(row.Row("lib_filename")) <> "") Then
                                    If row.Row("lib_filename").ToString().ToLower().IndexOf("javascript:") = 0 OrElse row.Row("lib_filename").ToString().ToLower().IndexOf("downloadasset.aspx") > -1 Then
                                        pageUrl = row.Row("lib_filename")
                                    ElseIf (Convert.ToInt32(row.Row("con_content_type")) <> EkEnumeration.CmsContentType.Assets) And ((Not EkConstants.IsAssetContentType(Convert.ToInt32(row.Row("con_content_type")))) OrElse (Convert.ToInt32(row.Row("con_content_type")) = EkEnumeration.CmsContentType.FilesAndImages)) Then
                                        pageUrl = m_RequestInfo.SitePath & row.Row("lib_filename")
                                        pageUrl = QualifyForDomainURL(m_RequestInfo.HostUrl, EkFunctions.ReadDbString(row.Row("staginghost_domain_name")), EkFunctions.ReadDbString(row.Row("productionhost_domain_name")), "", pageUrl)
                                    End If
                                Else
                                    ' Example: item 42 of a non-form type becomes ApplicationPath
                                    ' & "Linkit.aspx?ItemID=42&LinkIdentifier=id". Forms and
                                    ' archived forms use LinkIdentifier=ekfrm instead.
                                    pageUrl = "Linkit.aspx?ItemID=" & row.Row("mti_item_id")
                                    If (row.Row("con_content_type") = EkEnumeration.CMSContentType.Forms) Or (row.Row("con_content_type") = EkEnumeration.CMSContentType.Archive_Forms) Then
                                        pageUrl &= "&LinkIdentifier=ekfrm"
                                    Else
                                        pageUrl &= "&LinkIdentifier=id"
                                    End If
                                    pageUrl = m_RequestInfo.ApplicationPath & pageUrl
                                End If
                                ' Link type "1" with a non-empty template replaces any link built
                                ' above. Template "page.aspx?x=1" with item 42 gives SitePath &
                                ' "page.aspx?x=1&id=42". Without a "?", the separator is "?",
                                ' giving "page.aspx?id=42".
                                If (EkFunctions.ReadDbString(row.Row("mti_link_type")) = "1") AndAlso (EkFunctions.ReadDbString(row.Row("mti_menu_template")) <> "") Then
                                    pageUrl = EkFunctions.ReadDbString(row.Row("mti_menu_template"))
                                    If (pageUrl.IndexOf("?") > -1) Then
                                        pageUrl = pageUrl & "&"
                                    Else
                                        pageUrl = pageUrl & "?"
                                    End If
                                    If (row.Row("con_content_type") = EkEnumeration.CMSContentType.Forms) Or (row.Row("con_content_type") = EkEnumeration.CMSContentType.Archive_Forms) Then
                                        pageUrl = pageUrl & "ekfrm="
                                    Else
                                        pageUrl = pageUrl & "id="
                                    End If
                                    pageUrl = pageUrl & EkFunctions.ReadDbLongNumber(row.Row("mti_item_id"))
                                    pageUrl = m_RequestInfo.SitePath & pageUrl
                                End If

                                ' Decoding first brings the URL to a single level of encoding
                                ' before it is encoded once. "&amp;" is then turned back into
                                ' "&" so query separators stay literal while other special
                                ' characters stay encoded. Example: "a.aspx?x=1&amp;id=5" ends
                                ' as "a.aspx?x=1&id=5".
                                pageUrl = EkFunctions.HtmlDecode(pageUrl)
                                menuTreeObj.ItemLink = EkFunctions.HtmlEncode(pageUrl)
                                If menuTreeObj.ItemLink.Contains("&amp;") Then
                                    menuTreeObj.ItemLink = menuTreeObj.ItemLink.Replace("&amp;", "&")
                                End If
                                menuTreeObj.ItemTarget = EkFunctions.ReadDbString(row.Row("mti_item_target"))
                                menuTreeObj.ItemType = EkEnumeration.CMSMenuItemType.Content
                                menuImage = EkFunctions.ReadDbString(row.Row("mti_item_image"))
                                If (menuImage <> "" AndAlso menuImage.IndexOf("http://") < 0 AndAlso menuImage.IndexOf("https://") < 0) Then
                                    menuImage = m_RequestInfo.SitePath & menuImage
                                End If
                                Dim contentType As Integer = EkFunctions.ReadDbWholeNumber(row.Row("con_content_type"))
                                ' Only a positive content type sets ItemSubType and can replace
                                ' the link built above.
                                If contentType > 0 Then
                                    menuTreeObj.ItemSubType = EkFunctions.ReadDbWholeNumber(row.Row("con_content_type"))
                                    ' VB's And binds tighter than Or, so this holds when the type
                                    ' is Assets or an asset type and is not FilesAndImages. Such
                                    ' items drop the encoded link built above and restart from the
                                    ' raw lib_filename.
                                    If ((contentType <> EkEnumeration.CMSContentType.FilesAndImages) And (contentType = EkEnumeration.CMSContentType.Assets) Or (EkConstants.IsAssetContentType(contentType))) AndAlso contentType <> EkEnumeration.CMSContentType.FilesAndImages Then
                                        Dim newlibfn As String = EkFunctions.ReadDbString(row.Row("lib_filename"))
                                        menuTreeObj.ItemLink = newlibfn
                                        ' Links containing window.open( or downloadasset.aspx keep
                                        ' the raw file name. Otherwise an aliased asset gets
                                        ' SitePath plus a domain check, a private asset goes under
                                        ' SitePath "privateassets/", and an image goes under
                                        ' AssetPath. Any other file goes under a lowercased
                                        ' AssetPath with "assets/" removed, so "/Site/Assets/"
                                        ' becomes "/site/".
                                        If (newlibfn.IndexOf("window.open(") = -1 AndAlso newlibfn.ToLower().IndexOf("downloadasset.aspx") = -1) Then
                                            If ((contentType <> EkEnumeration.CMSContentType.Assets) And (Not EkConstants.IsAssetContentType(contentType))) Then
                                                ' This appears to be a content (html) file and should be linked to the site.
                                                menuTreeObj.ItemLink = m_RequestInfo.SitePath & newlibfn
                                            ElseIf (Not String.IsNullOrEmpty(pageName)) Then
                                                menuTreeObj.ItemLink = m_RequestInfo.SitePath & newlibfn
                                                menuTreeObj.ItemLink = QualifyForDomainURL(m_RequestInfo.HostUrl, EkFunctions.ReadDbString(row.Row("staginghost_domain_name")), EkFunctions.ReadDbString(row.Row("productionhost_domain_name")), "", menuTreeObj.ItemLink)
                                            Else
                                                If (EkFunctions.ReadDbBool(row.Row("private"))) Then
                                                    menuTreeObj.ItemLink = EkFunctions.QualifyURL(m_RequestInfo.SitePath & "privateassets/", newlibfn)
                                                Else
                                                    ' If this is an image or other supported file type should we link to the asset as it
                                                    ' was uploaded?
                                                    If (EkFunctions.IsImage(Path.GetExtension(newlibfn))) Then
                                                        menuTreeObj.ItemLink = EkFunctions.QualifyURL(m_RequestInfo.AssetPath, newlibfn)
                                                    Else
                                                        Dim tmpStr As String = String.Empty
                                                        tmpStr = m_RequestInfo.AssetPath.ToLower().Replace("assets/", "")
                                                        menuTreeObj.ItemLink = EkFunctions.QualifyURL(tmpStr, newlibfn)
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' The test reads newlibfn, not ItemLink, so
                                        ' ApplicationPath is added once, in front of the raw
                                        ' download link.
                                        If newlibfn.ToLower().IndexOf("downloadasset.aspx") > -1 Then
                                            menuTreeObj.ItemLink = m_RequestInfo.ApplicationPath & menuTreeObj.ItemLink
                                        End If
                                    End If
                                End If
                                menuTreeObj.ItemImage = menuImage
                                menuTreeObj.ItemImageOverride = EkFunctions.ReadDbBool(row.Row("mti_item_image_override"))
                                ' The quick link uses the pre-alias file name, so it points at the
                                ' stored file even when ItemLink uses an alias.
                                menuTreeObj.ItemQuickLink = m_RequestInfo.SitePath & libFn1
                                menuTreeObj.ItemQuickLink = QualifyForDomainURL(m_RequestInfo.HostUrl, EkFunctions.ReadDbString(row.Row("staginghost_domain_name")), EkFunctions.ReadDbString(row.Row("productionhost_domain_name")), "", menuTreeObj.ItemQuickLink)
                                menuItemList.Add(menuTreeObj)
                            End If
                        Case CMSMenuItemType.Menu
                            Dim menuId2 As Long = 0
                            Dim parentId2 As Long = 0
                            menuId2 = EkFunctions.ReadDbLongNumber(row.Row("mti_item_id"))
                            ' parentId2 equals MenuId because the view was filtered on it. It
                            ' becomes the nested call's MenuParentId.
                            parentId2 = EkFunctions.ReadDbLongNumber(row.Row("mti_mnu_id"))
                            ' RowFilter on the shared DefaultView is set again for every submenu
                            ' row because the recursive call below reassigns it. Every
                            ' DefaultView(0) read must therefore stay before that call. If no
                            ' submenu row matches, DefaultView(0) throws and the catch ends this
                            ' level's loop.
                            SubMenuTable.DefaultView.RowFilter = "mnu_id=" & menuId2
                            menuTreeObj = New MenuItemData
                            menuTreeObj.ItemID = SubMenuTable.DefaultView(0)("mnu_id")
                            menuTreeObj.ItemTitle = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_name"))
                            menuTreeObj.ItemType = CMSMenuItemType.Menu
                            menuImage = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_image"))
                            ' Images that IsAssetByImageLink accepts are kept as written; other
                            ' non-empty paths get SitePath prepended.
                            If ((menuImage <> "") AndAlso (Not (IsAssetByImageLink(menuImage)))) Then
                                menuImage = m_RequestInfo.SitePath & menuImage
                            End If
                            menuTreeObj.ItemImage = menuImage
                            menuTreeObj.ItemImageOverride = EkFunctions.ReadDbBool(SubMenuTable.DefaultView(0)("mnu_image_override"))
                            menuObj = New MenuData
                            menuObj.ID = SubMenuTable.DefaultView(0)("mnu_id")
                            menuObj.Title = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_name"))
                            menuObj.Type = EkFunctions.ReadDbWholeNumber(SubMenuTable.DefaultView(0)("mnu_type"), CMSMenuItemType.Menu)
                            If (EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_link")) <> "") Then
                                menuObj.Link = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_link"))
                                If (EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_link")).IndexOf("window.open(") = -1 AndAlso Not (EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_link")).ToLower().Contains("javascript:")) AndAlso Not (EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_link")).ToLower().Contains("ftp://")) AndAlso Not (EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_link")).ToLower().Contains("http://")) AndAlso Not (EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_link")).ToLower().Contains("https://"))) Then
                                    menuObj.Link = m_RequestInfo.SitePath & menuObj.Link
                                End If

                            Else
                                menuObj.Link = ""
                            End If
                            menuObj.ParentID = SubMenuTable.DefaultView(0)("parent_id")
                            menuObj.AncestorID = SubMenuTable.DefaultView(0)("ancestor_id")
                            menuObj.FolderID = SubMenuTable.DefaultView(0)("folder_id")
                            menuObj.Template = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("template_link"))
                            menuObj.Description = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_description"))
                            menuImage = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_image"))
                            If (menuImage <> "") AndAlso (Not (IsAssetByImageLink(menuImage))) AndAlso (menuImage.IndexOf("http://") < 0 AndAlso menuImage.IndexOf("https://") < 0) Then
                                menuImage = m_RequestInfo.SitePath & menuImage
                            End If
                            menuObj.Image = menuImage
                            menuObj.ImageOverride = EkFunctions.ReadDbBool(SubMenuTable.DefaultView(0)("mnu_image_override"))
                            menuObj.AssociatedFolders = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_to_folders"))
                            menuObj.AssociatedTemplates = EkFunctions.ReadDbString(SubMenuTable.DefaultView(0)("mnu_to_templates"))
                            menuTreeObj.Menu = menuObj
                            ' recs.Table is MenuItemTable itself, so the nested call filters the
                            ' same rows by the submenu id. SuppressAddEdit is passed as False, so
                            ' every nested menu ends with its own placeholder entry.
                            menuTreeObj.Menu.Item = ConvertDataSetToMenuItemDataArr(MenuTable, SubMenuTable, recs.Table, menuId2, parentId2, False)
                            menuItemList.Add(menuTreeObj)
                        Case CMSMenuItemType.HyperLink
                            menuTreeObj = New MenuItemData
                            ' A hyperlink entry takes mti_id, the menu item row's own id, while
                            ' content and library entries take mti_item_id.
                            menuTreeObj.ItemID = EkFunctions.ReadDbLongNumber(row.Row("mti_id"))
                            menuTreeObj.ItemTitle = EkFunctions.ReadDbString(row.Row("mti_item_title"))
                            menuTreeObj.ItemDescription = EkFunctions.ReadDbString(row.Row("mti_item_description"))
                            menuTreeObj.ItemLink = FixExternalHyperlink(EkFunctions.ReadDbString(row.Row("mti_item_link")))
                            ' Local links, meaning those that pIsHttpAddress rejects and that lack
                            ' javascript:, go through AppendSitePathToFile when m_strSite does not
                            ' appear in them. When the site root is "/", a link not starting with
                            ' "/" goes through it as well.
                            If (Not pIsHttpAddress(menuTreeObj.ItemLink)) AndAlso (Not menuTreeObj.ItemLink.ToLower().Contains("javascript:")) Then
                                If (0 > menuTreeObj.ItemLink.ToLower().IndexOf(m_strSite.ToLower())) Then
                                    menuTreeObj.ItemLink = AppendSitePathToFile(menuTreeObj.ItemLink)
                                End If
                                If m_strSite.ToLower() = "/" And Not menuTreeObj.ItemLink.StartsWith("/") Then
                                    menuTreeObj.ItemLink = AppendSitePathToFile(menuTreeObj.ItemLink)
                                End If
                            End If
                            ' Hyperlinks are only HTML-decoded, unlike content links, which are
                            ' decoded and then encoded once.
                            menuTreeObj.ItemLink = EkFunctions.HtmlDecode(menuTreeObj.ItemLink)
                            menuTreeObj.ItemType = CMSMenuItemType.HyperLink
                            menuTreeObj.ItemTarget = EkFunctions.ReadDbString(row.Row("mti_item_target"))
                            menuImage = EkFunctions.ReadDbString(row.Row("mti_item_image"))
                            If (menuImage <> "" AndAlso menuImage.IndexOf("http://") < 0 AndAlso menuImage.IndexOf("https://") < 0) Then
                                menuImage = m_RequestInfo.SitePath & menuImage
                            End If
                            menuTreeObj.ItemImage = menuImage
                            menuTreeObj.ItemImageOverride = EkFunctions.ReadDbBool(row.Row("mti_item_image_override"))
                            menuItemList.Add(menuTreeObj)
                        Case CMSMenuItemType.Library
                            menuTreeObj = New MenuItemData
                            menuTreeObj.ItemID = EkFunctions.ReadDbLongNumber(row.Row("mti_item_id"))

                            If EkFunctions.ReadDbString(row.Row("mti_item_title")) <> "" Then
                                menuTreeObj.ItemTitle = EkFunctions.ReadDbString(row.Row("mti_item_title"))
                            Else
                                menuTreeObj.ItemTitle = EkFunctions.ReadDbString(row.Row("lib_lib_title"))
                            End If
                            menuTreeObj.ItemDescription = EkFunctions.ReadDbString(row.Row("mti_item_description"))
                            menuTreeObj.ItemType = CMSMenuItemType.Library
                            If Not String.IsNullOrEmpty(pageName) AndAlso menuTreeObj.ItemType = CMSMenuItemType.Library Then
                                row.Row("lib_filename2") = pageName
                            End If
                            ' menuLink starts from lib_filename2, which holds the alias when one
                            ' exists, after FixExternalHyperlink.
                            menuLink = FixExternalHyperlink(EkFunctions.ReadDbString(row.Row("lib_filename2")))
                            ' The empty branch leaves links containing window.open( or
                            ' downloadasset.aspx unchanged here. The ElseIf rewrites only links
                            ' with no "://" that FixExternalHyperlink returned unchanged.
                            If Not (menuLink.ToString().IndexOf("window.open(") = -1 AndAlso menuLink.ToString().ToLower().IndexOf("downloadasset.aspx") = -1) Then

                            ElseIf ((InStr(EkFunctions.ReadDbString(row.Row("lib_filename2")), "://", CompareMethod.Text) = 0) And (EkFunctions.ReadDbString(row.Row("lib_filename2")) = menuLink)) Then
                                ' A non-asset type gets SitePath prepended. An asset with an alias
                                ' gets SitePath plus the alias. Otherwise the row's private flag
                                ' applies unless GetLibraryItemByIDv4_5 returns an IsPrivate key,
                                ' which then overrides it.
                                If (EkFunctions.ReadDbWholeNumber(row.Row("con_content_type")) <> EkEnumeration.CmsContentType.Assets) And (Not EkConstants.IsAssetContentType(EkFunctions.ReadDbWholeNumber(row.Row("con_content_type")))) Then
                                    menuLink = m_RequestInfo.SitePath & menuLink
                                Else
                                    If Not String.IsNullOrEmpty(pageName) Then
                                        menuLink = m_RequestInfo.SitePath & EkFunctions.ReadDbString(row.Row("lib_filename2"))
                                    Else
                                        Dim blnIsPrivate As Boolean = EkFunctions.ReadDbBool(row.Row("private"))
                                        Dim LibraryData As Collection
                                        Dim ObjLibrary As New Jallavik.Cms.Library.EkLibrary(m_RequestInfo)
                                        Dim cParams As New Collection
                                        cParams.Add(menuTreeObj.ItemID, "LibraryID")
                                        LibraryData = ObjLibrary.GetLibraryItemByIDv4_5(cParams, True)
                                        If EkFunctions.DoesKeyExist(LibraryData, "IsPrivate") Then
                                            blnIsPrivate = LibraryData("IsPrivate")
                                        End If
                                        If (blnIsPrivate) Then
                                            ' The Replace acts on the prefix alone. A SitePath of
                                            ' "/" would give "//privateassets/", which becomes
                                            ' "/privateassets/".
                                            menuLink = (m_RequestInfo.SitePath & "/privateassets/").Replace("//", "/") & menuLink
                                        Else
                                            menuLink = m_RequestInfo.AssetPath & menuLink
                                        End If
                                    End If
                                    menuTreeObj.ItemSubType = 7
                                End If
                                ' This collapses the doubled slash left by joining a path ending
                                ' in "/" with a name starting with "/". For example, "/site/" &
                                ' "/a.pdf" becomes "/site/a.pdf".
                                menuLink = menuLink.Replace("//", "/")
                            End If
                            ' This check runs for every library link, including those the empty
                            ' branch left alone, so download handler links get ApplicationPath
                            ' prepended.
                            If menuLink.ToString().ToLower().IndexOf("downloadasset.aspx") > -1 Then
                                menuLink = m_RequestInfo.ApplicationPath & menuLink
                            End If

                            menuTreeObj.ItemLink = menuLink
                            menuTreeObj.ItemTarget = row.Row("mti_item_target")
                            menuImage = EkFunctions.ReadDbString(row.Row("mti_item_image"))
                            If (Not String.IsNullOrEmpty(menuImage)) AndAlso (menuImage.IndexOf("http://") < 0 AndAlso menuImage.IndexOf("https://") < 0) Then
                                menuImage = m_RequestInfo.SitePath & menuImage
                            End If
                            menuTreeObj.ItemImage = menuImage
                            menuTreeObj.ItemImageOverride = EkFunctions.ReadDbBool(row.Row("mti_item_image_override"))

                            ' Unlike content items, the library quick link is the raw libFn1, with
                            ' no SitePath and no domain qualification.
                            menuTreeObj.ItemQuickLink = libFn1

                            menuItemList.Add(menuTreeObj)
                    End Select
                Next
            End If
            ' Every non-root call that is not suppressed ends its list with an entry whose ItemID
            ' is 0 and whose type is Menu. A menu with two items therefore returns three entries.
            If (MenuParentId <> -1) AndAlso (Not (SuppressAddEdit)) Then
                menuTreeObj = New MenuItemData
                menuTreeObj.ItemID = 0
                menuTreeObj.ItemType = CMSMenuItemType.Menu
                menuItemList.Add(menuTreeObj)
            End If

        Catch ex As Exception
        End Try
        Return menuItemList.ToArray()
    End Function

End Class
