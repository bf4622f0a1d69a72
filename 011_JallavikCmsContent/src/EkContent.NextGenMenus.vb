' Builds menu data for a menu ID in the request's content language, in two shapes: a flattened
' Collection built from ancestor menu rows, and a MenuData tree read from a DataSet.
' GetNextGenMenuDSByID first tries the HttpRuntime cache and otherwise falls back to GetMenu,
' which loads the rows, fills the header fields and caches the result. Add/edit links are appended
' to the MenuData on both the cached and the fresh path. Both cache entries use a key made from
' the menu ID and language, with "_mnu" holding the menu and "_p" holding the private flag.
Imports System.Web
Imports System.Xml.XPath
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Process
Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Member Variables"
#End Region

#Region "Methods"

#Region "GetNextGenMenuColByID"

    ''' <summary>
    ''' Loads ancestor menu info and all item/authorization data, flattens them with BuildMenu, then
    ''' lets AddBaseMenu add the root menu. The result is returned only if its first element has a
    ''' "MenuID" key; otherwise an empty Collection is returned. PrivateExists is filled in by the
    ''' data read.
    ''' </summary>
    Public Function GetNextGenMenuColByID(ByVal inMenuID As Object, ByVal inPreview As Object, ByVal SuppressAddEdit As Boolean, ByRef PrivateExists As Boolean) As Collection
        Dim FlattenedMenuCol As New Collection
        Dim MenuInfoCol As New Collection
        Dim AllItemsandAuth As New Collection
        Dim Preview As Boolean = False
        GetNextGenMenuColByID = Nothing

        Try
            ' A non-numeric ID is rejected before any database call, and the thrown error goes
            ' through the Catch below.
            If EkFunctions.IsNumeric(inMenuID) Then
                Dim menuIdCheck As Long = CLng(inMenuID)
            Else
                Throw New Exception("inMenuID must be a number")
            End If
            Preview = CBool(inPreview)
            Dim ContRead As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            MenuInfoCol = ContRead.GetMenusForAncestor(inMenuID, m_RequestInfo.ContentLanguage)
            AllItemsandAuth = ContRead.GetAllMenuDataForAncestor(inMenuID, m_RequestInfo.ContentLanguage, Preview, PrivateExists)
            FlattenedMenuCol = BuildMenu(CLng(inMenuID), m_RequestInfo.ContentLanguage, MenuInfoCol, AllItemsandAuth)
            FlattenedMenuCol = AddBaseMenu(CLng(inMenuID), m_RequestInfo.ContentLanguage, FlattenedMenuCol, MenuInfoCol)
            ' Collection is 1-based, so an empty flattened collection makes Item(1) raise an error
            ' that lands in the Catch.
            If EkFunctions.DoesKeyExist(FlattenedMenuCol.Item(1), "MenuID") Then
                Return FlattenedMenuCol
            Else
                Return New Collection
            End If
        Catch ex As Exception
            ' If ThrowException returns instead of throwing, the function yields Nothing from the
            ' earlier assignment.
            EkException.ThrowException(ex)
        Finally
            ' Clearing the locals here does not change the value already chosen by Return.
            FlattenedMenuCol = Nothing
            MenuInfoCol = Nothing
            AllItemsandAuth = Nothing
        End Try

    End Function

#End Region

#Region "GetMenuStructure"
    Public Function GetNextGenMenuDSByID(ByVal inMenuID As Long, ByVal inPreview As Object, ByVal SuppressAddEdit As Boolean, ByVal CacheInterval As Double, ByRef PrivateExists As Boolean) As Common.MenuData
        Dim m_MenuData As MenuData = Nothing, CachedMenuData As MenuData = Nothing
        Dim bPrivate As Boolean = False
        ' The language falls back to the site default when the request has no positive content
        ' language.
        Dim languageID As Integer = m_RequestInfo.DefaultContentLanguage
        Try
            If m_RequestInfo.ContentLanguage > 0 Then
                languageID = m_RequestInfo.ContentLanguage
            End If
            ' Cache read errors are swallowed, so any failure here simply leads to a fresh load
            ' below.
            Try
                If CBool(inPreview = False) AndAlso CacheInterval > 0 Then
                    ' Keys join the ID and language with no separator, e.g. menu 12 in language
                    ' 1033 gives "menu_121033_mnu".
                    CachedMenuData = CType(HttpRuntime.Cache.Get("menu_" + CStr(inMenuID) + CStr(languageID) + "_mnu"), Common.MenuData)
                    bPrivate = CBool(HttpRuntime.Cache.Get("menu_" + CStr(inMenuID) + CStr(languageID) + "_p"))
                    If Not (CachedMenuData Is Nothing) Then
                        If Not (bPrivate) Then
                            ' Works on a clone, so the Item reassignment by the add/edit step acts
                            ' on the copy and not on the cached instance.
                            m_MenuData = CType(CachedMenuData.Clone(), Common.MenuData)
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            ' Reloads when there is no usable cached copy, when the private flag was set, or when
            ' preview is requested.
            If (m_MenuData Is Nothing OrElse bPrivate OrElse inPreview = True) Then
                If CacheInterval > 0 AndAlso CBool(inPreview = False) Then
                    ' Loads that may populate the cache are serialized under lkMenu.
                    SyncLock lkMenu
                        m_MenuData = GetMenu(inMenuID, languageID, CacheInterval, CBool(inPreview), SuppressAddEdit, PrivateExists)
                    End SyncLock
                Else
                    m_MenuData = GetMenu(inMenuID, languageID, CacheInterval, CBool(inPreview), SuppressAddEdit, PrivateExists)
                End If
            End If
            m_MenuData.Item = AppendAddEditLinkToMenu(m_MenuData, False, SuppressAddEdit)
        Catch ex As Exception
            Throw ex
        End Try
        Return m_MenuData
    End Function

    ''' <summary>
    ''' Reads the menu DataSet, converts its item tables into a MenuItemData array and copies the
    ''' header columns from the first menu row. The result is cached only for non-preview menus
    ''' without private items, and a clone is returned.
    ''' </summary>
    Private Function GetMenu(ByVal menuId As Long, ByVal languageId As Integer, ByVal cacheInterval As Double, ByVal Preview As Boolean, ByVal SuppressAddEdit As Boolean, ByRef PrivateExists As Boolean) As Common.MenuData

        Dim menuData As New MenuData()
        Dim MenuItemArr As MenuItemData() = Nothing

        Try
            ' IDs of zero or below skip the database and return a clone of an empty MenuData.
            If Not menuId <= 0 Then
                Dim menuDs As System.Data.DataSet = (New EkContentRW(m_RequestInfo)).GetMenu(menuId, languageId, PrivateExists)
                If menuDs IsNot Nothing AndAlso menuDs.Tables.Count > 0 Then
                    ' Table 0 holds the menu row, and tables 1 and 2 feed the item array; table 2
                    ' is passed as a copy.
                    MenuItemArr = ConvertDataSetToMenuItemDataArr(menuDs.Tables(0), menuDs.Tables(1), menuDs.Tables(2).Copy, menuId, -1, SuppressAddEdit)
                    If menuDs.Tables(0).Rows.Count > 0 Then
                        menuData = New MenuData
                        menuData.ID = EkFunctions.ReadDbLongNumber(menuDs.Tables(0).Rows(0).Item("mnu_id"), 0)
                        menuData.Title = EkFunctions.ReadDbString(menuDs.Tables(0).Rows(0).Item("mnu_name"))
                        menuData.Image = EkFunctions.ReadDbString(menuDs.Tables(0).Rows(0).Item("mnu_image"))
                        menuData.ImageOverride = EkFunctions.ReadDbBool(menuDs.Tables(0).Rows(0).Item("mnu_image_override"))
                        menuData.Type = Common.EkEnumeration.CMSMenuItemType.Menu
                        menuData.Link = EkFunctions.ReadDbString(menuDs.Tables(0).Rows(0).Item("mnu_link"))
                        menuData.ParentID = CType(menuDs.Tables(0).Rows(0).Item("parent_id"), Long)
                        menuData.AncestorID = CType(menuDs.Tables(0).Rows(0).Item("ancestor_id"), Long)
                        menuData.FolderID = EkFunctions.ReadDbLongNumber(menuDs.Tables(0).Rows(0).Item("folder_id"), 0)
                        menuData.Template = EkFunctions.ReadDbString(menuDs.Tables(0).Rows(0).Item("template_link"))
                        menuData.Description = EkFunctions.ReadDbString(menuDs.Tables(0).Rows(0).Item("mnu_description"))
                        menuData.AssociatedFolders = EkFunctions.ReadDbString(menuDs.Tables(0).Rows(0).Item("mnu_to_folders"))
                        menuData.AssociatedTemplates = EkFunctions.ReadDbString(menuDs.Tables(0).Rows(0).Item("mnu_to_templates"))
                        menuData.Item = MenuItemArr
                    End If
                End If
                ' Because PrivateExists must be False to get here, the "_p" entry written is
                ' always False. A missing "_p" entry also reads as False through CBool.
                If Not menuData Is Nothing AndAlso cacheInterval > 0 AndAlso Not (Preview) AndAlso Not (PrivateExists) Then
                    ' Entries expire cacheInterval seconds from now with no sliding expiry;
                    ' Cache.Add leaves an existing entry with the same key in place.
                    HttpRuntime.Cache.Add("menu_" + CStr(menuId) + CStr(languageId) + "_p", PrivateExists, Nothing, DateTime.UtcNow.AddSeconds(cacheInterval), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.Normal, Nothing)
                    HttpRuntime.Cache.Add("menu_" + CStr(menuId) + CStr(languageId) + "_mnu", menuData, Nothing, DateTime.UtcNow.AddSeconds(cacheInterval), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.Normal, Nothing)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
        ' Returning a clone keeps the instance placed in the cache apart from the one the caller
        ' modifies.
        Return CType(menuData.Clone(), Common.MenuData)
    End Function
#End Region

#End Region

End Class
