' Turns menu rows and menu/item record collections into menu structures for the content class. A
' single DataRow becomes a menu item wrapping its menu, with relative image and link values
' prefixed by the site path. BuildMenu walks item records recursively: submenus become nested
' collections that carry the submenu's fields, while other items must first pass the date, status,
' language and permission checks in VerifyItem. GetMenusForAncestor switches the shared request
' language around a data-layer call and always restores it afterwards.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Collections.Generic
Imports Jallavik.Cms.Common
Imports System.CodeDom
Imports System.Web
Imports Jallavik.Cms.Settings.UrlAliasing

#End Region

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Fills both the item and its nested MenuData from the same row. Errors are swallowed, so a
    ''' missing column or failed cast returns a partly filled item, and its Menu may be left
    ''' unassigned.
    ''' </summary>
    Private Function AddParentMenu(ByVal row As DataRow) As Jallavik.Cms.Common.MenuItemData
        Dim sGraphic As String = String.Empty
        Dim oMenuItem As New MenuItemData
        Try
            oMenuItem.ItemID = row("mnu_id")
            oMenuItem.ItemTitle = EkFunctions.ReadDbString(row("mnu_name"))
            oMenuItem.ItemType = EkEnumeration.CMSMenuItemType.Menu
            sGraphic = EkFunctions.ReadDbString(row("mnu_image"))
            If (sGraphic <> "") Then
                If Not (IsAssetByImageLink(sGraphic)) Then
                    If (sGraphic.IndexOf("http://") < 0 AndAlso sGraphic.IndexOf("https://") < 0) Then
                        sGraphic = m_RequestInfo.SitePath & sGraphic
                    End If
                End If
            End If
            oMenuItem.ItemImage = sGraphic
            oMenuItem.ItemImageOverride = EkFunctions.ReadDbBool(row("mnu_image_override"))
            Dim oMenu As New MenuData
            oMenu.ID = row("mnu_id")
            oMenu.Title = EkFunctions.ReadDbString(row("mnu_name"))
            oMenu.Type = EkEnumeration.CMSMenuItemType.MenuFolder
            ' Links containing "window.open(" are kept verbatim. Every other non-empty link is
            ' made site-relative, and an empty or null link becomes "".
            If EkFunctions.ReadDbString(row("mnu_link")) <> "" Then
                oMenu.Link = EkFunctions.ReadDbString(row("mnu_link"))
                If EkFunctions.ReadDbString(row("mnu_link")).IndexOf("window.open(") = -1 Then
                    oMenu.Link = m_RequestInfo.SitePath & oMenu.Link
                End If
            Else
                oMenu.Link = ""
            End If
            oMenu.ParentID = row("parent_id")
            oMenu.AncestorID = row("ancestor_id")
            oMenu.FolderID = row("folder_id")
            oMenu.Template = EkFunctions.ReadDbString(row("template_link"))
            oMenu.Description = EkFunctions.ReadDbString(row("mnu_description"))
            ' The image is worked out again by the same rule, so ItemImage and Menu.Image always
            ' end up equal.
            sGraphic = EkFunctions.ReadDbString(row("mnu_image"))
            If (sGraphic <> "") Then
                If Not (IsAssetByImageLink(sGraphic)) Then
                    If (sGraphic.IndexOf("http://") < 0 AndAlso sGraphic.IndexOf("https://") < 0) Then
                        sGraphic = m_RequestInfo.SitePath & sGraphic
                    End If
                End If
            End If
            oMenu.Image = sGraphic
            oMenu.ImageOverride = EkFunctions.ReadDbBool(row("mnu_image_override"))
            oMenu.AssociatedFolders = EkFunctions.ReadDbString(row("mnu_to_folders"))
            oMenu.AssociatedTemplates = EkFunctions.ReadDbString(row("mnu_to_templates"))
            oMenuItem.Menu = oMenu
        Catch ex As Exception

        End Try
        Return oMenuItem
    End Function
    ''' <summary>
    ''' The language is set on the shared request info before the data object is built from it and
    ''' queried. Finally puts the caller's language back even when the query throws.
    ''' </summary>
    Public Function GetMenusForAncestor(MenuId As Long, MenuLanguage As Integer) As Collection
        Dim coll As Collection
        Dim savedLanguageId As Integer = m_RequestInfo.ContentLanguage
        Try

            m_RequestInfo.ContentLanguage = MenuLanguage
            Dim ekContentRW As Jallavik.Cms.DataIO.EkContentRW = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            coll = ekContentRW.GetMenusForAncestor(MenuId, MenuLanguage)

        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Reached only if EkException.ThrowException returns instead of raising; the caller
            ' then gets an empty collection.
            Return New Collection
        Finally
            ' This resets the language to the value it had before the call. It runs on both
            ' success and failure.
            m_RequestInfo.ContentLanguage = savedLanguageId
        End Try
        Return coll
    End Function
    ''' <summary>
    ''' For each root menu (parent id 0) in the requested language, copies inCurCol's entries
    ''' without keys and then the menu's fields with keys into one accumulating collection. The
    ''' result wraps that collection in a one-element collection. If two root menus match, the
    ''' second keyed Add raises a duplicate-key error, which goes to ThrowException.
    ''' </summary>
    Private Function AddBaseMenu(ByVal inMenuID As Long, ByVal inLangID As Object, ByVal inCurCol As Object, ByVal inMenuCol As Object)
        Dim Counter As Collection = New Collection
        Dim subcol As Collection = New Collection
        Dim m_rtCol As Collection = New Collection
        ' The function holds Nothing until the end, so a failure that does not rethrow returns
        ' Nothing rather than a partial result.
        AddBaseMenu = Nothing

        Try
            For Each Counter In inMenuCol
                If Counter("MenuParentID") = 0 And CLng(Counter("MenuLang")) = CLng(inLangID) Then
                    For Each subcol In inCurCol
                        m_rtCol.Add(subcol)
                    Next
                    m_rtCol.Add(Counter.Item("MenuID"), "MenuID")
                    m_rtCol.Add(Counter.Item("MenuName"), "MenuName")
                    m_rtCol.Add(Counter.Item("MenuType"), "MenuType")
                    m_rtCol.Add(Counter.Item("MenuLink"), "MenuLink")
                    m_rtCol.Add(Counter.Item("MenuParentID"), "MenuParentID")
                    m_rtCol.Add(Counter.Item("MenuAncestorID"), "MenuAncestorID")
                    m_rtCol.Add(Counter.Item("MenuFolderID"), "MenuFolderID")
                    m_rtCol.Add(Counter.Item("MenuTemplate"), "MenuTemplate")
                    m_rtCol.Add(Counter.Item("MenuLang"), "MenuLang")
                    m_rtCol.Add(Counter.Item("MenuDescription"), "MenuDescription")
                    m_rtCol.Add(Counter.Item("MenuImage"), "MenuImage")
                    m_rtCol.Add(Counter.Item("ImageOverride"), "ImageOverride")
                    m_rtCol.Add(Counter.Item("AssociatedFolders"), "AssociatedFolders")
                    ' AssociatedTemplates is read from the menu record.
                    If (EkFunctions.DoesKeyExist(Counter, "AssociatedTemplates")) Then
                        m_rtCol.Add(Counter.Item("AssociatedTemplates"), "AssociatedTemplates")
                    Else
                        ' A missing key is stored as "", so consumers can always read
                        ' AssociatedTemplates.
                        m_rtCol.Add("", "AssociatedTemplates")
                    End If
                    ' The ItemType tag is what BuildMenu's keep/drop test and its quicklink logic
                    ' look at.
                    m_rtCol.Add(EkEnumeration.CMSMenuItemType.Menu, "ItemType")
                End If
            Next
            AddBaseMenu = New Collection
            AddBaseMenu.Add(m_rtCol)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Counter = Nothing
            subcol = Nothing
            m_rtCol = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns -1 when the data-layer call throws; the error itself is discarded.
    ''' </summary>
    Function GetParentIdByFolderId(FolderId As Long) As Long
        Dim iRet As Long = -1
        Try
            Dim oContentRw As New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)
            iRet = oContentRw.GetParentIdByFolderId(FolderId)
        Catch ex As Exception

        End Try
        Return iRet
    End Function
    ''' <summary>
    ''' Processes the item records whose MenuID equals inMenuID, in record order. A submenu node is
    ''' the collection returned by the recursive call (its children, unkeyed) with the submenu's own
    ''' keyed fields appended. A node is added to the result only if it ends up with an ItemType
    ''' key.
    ''' </summary>
    Private Function BuildMenu(ByVal inMenuID As Long, ByVal inLangID As Object, ByVal MenuRecords As Collection, ByVal ItemRecords As Collection) As Collection
        Dim retCol As Collection = New Collection
        Dim outCol As Collection = New Collection
        Dim inCurCol As Collection = New Collection
        Dim MenuCounter, ItemCounter As Object

        Try

            For Each ItemCounter In ItemRecords
                If (ItemCounter("MenuID") = inMenuID) Then
                    Select Case CLng(ItemCounter("ItemType"))
                        Case (EkEnumeration.CMSMenuItemType.Menu)
                            ' A submenu in another language leaves inCurCol empty, so the ItemType
                            ' test below drops it.
                            If CLng(ItemCounter("ItemLanguage")) = CLng(inLangID) Then
                                inCurCol = Me.BuildMenu(ItemCounter("ItemID"), inLangID, MenuRecords, ItemRecords)
                                If (ItemCounter("ItemType") = EkEnumeration.CMSMenuItemType.Menu) Then
                                    For Each MenuCounter In MenuRecords
                                        ' Only the first matching menu record is used. Exit For
                                        ' stops before a second match could re-add the same keys
                                        ' and fail.
                                        If MenuCounter("MenuID") = CLng(ItemCounter("ItemID")) And CLng(ItemCounter("ItemLanguage")) = CLng(inLangID) Then
                                            inCurCol.Add(MenuCounter("MenuID"), "MenuID")
                                            inCurCol.Add(MenuCounter("MenuName"), "MenuName")
                                            inCurCol.Add(MenuCounter("MenuType"), "MenuType")
                                            inCurCol.Add(MenuCounter("MenuLink"), "MenuLink")
                                            inCurCol.Add(MenuCounter("MenuParentID"), "MenuParentID")
                                            inCurCol.Add(MenuCounter("MenuAncestorID"), "MenuAncestorID")
                                            inCurCol.Add(MenuCounter("MenuFolderID"), "MenuFolderID")
                                            inCurCol.Add(MenuCounter("MenuTemplate"), "MenuTemplate")
                                            inCurCol.Add(MenuCounter("MenuDescription"), "MenuDescription")
                                            inCurCol.Add(MenuCounter("MenuImage"), "MenuImage")
                                            inCurCol.Add(MenuCounter("ImageOverride"), "ImageOverride")
                                            inCurCol.Add(MenuCounter("AssociatedFolders"), "AssociatedFolders")
                                            If (EkFunctions.DoesKeyExist(MenuCounter, "AssociatedTemplates")) Then
                                                inCurCol.Add(MenuCounter("AssociatedTemplates"), "AssociatedTemplates")
                                            Else
                                                inCurCol.Add("", "AssociatedTemplates")
                                            End If
                                            inCurCol.Add(EkEnumeration.CMSMenuItemType.Menu, "ItemType")
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Case Else
                            ' VerifyItem hands back the same record when it is visible and Nothing
                            ' when it is not.
                            inCurCol = Me.VerifyItem(ItemCounter, inLangID)
                    End Select
                    'populate values
                    Dim ds As DataSet = New DataSet
                    If (EkFunctions.DoesKeyExist(inCurCol, "ItemType")) Then
                        If inCurCol("ItemType") <> EkEnumeration.CMSMenuItemType.Menu Then
                            ' The quicklink is rebuilt only for non-menu, non-asset items that
                            ' have a template and LinkType 1. For example, template "page.aspx"
                            ' and content 42 give "page.aspx?id=42", while a form with template
                            ' "p.aspx?x=1" gives "p.aspx?x=1&ekfrm=42".
                            If (inCurCol("ContentType") <> EkEnumeration.CMSContentType.Assets) AndAlso inCurCol("MenuTemplate") <> "" AndAlso inCurCol("LinkType") = 1 Then
                                Dim itm As String = inCurCol("MenuTemplate")
                                Dim tempt As String = "id"
                                If inCurCol("ContentType") = EkEnumeration.CMSContentType.Forms Then
                                    tempt = "ekfrm"
                                End If
                                If (EkFunctions.DoesKeyExist(inCurCol, "Quicklink")) Then
                                    ' Any old Quicklink is removed first, because Collection.Add
                                    ' fails on a key that already exists.
                                    inCurCol.Remove("Quicklink")
                                End If
                                ' InStr returns the position of "?" or 0. A nonzero position
                                ' counts as true, and the parameter is then joined with "&".
                                If InStr(itm, "?") Then
                                    inCurCol.Add(itm & "&" & tempt & "=" & inCurCol("ItemID"), "Quicklink")
                                Else
                                    inCurCol.Add(itm & "?" & tempt & "=" & inCurCol("ItemID"), "Quicklink")
                                End If
                            ElseIf Trim(inCurCol("Quicklink")) = "" Then
                            End If
                        End If
                        retCol.Add(inCurCol)
                    End If
                    ' Each item starts from a fresh collection, so the next node cannot write into
                    ' the node just added to retCol.
                    inCurCol = New Collection
                End If
            Next

            ' The function value already holds the reference, so clearing retCol in Finally does
            ' not affect what is returned.
            BuildMenu = retCol
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            retCol = Nothing
            inCurCol = Nothing
            MenuCounter = Nothing
            ItemCounter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the incoming record itself when it is visible, otherwise Nothing. Item types not
    ''' listed below keep bIsValid True and pass.
    ''' </summary>
    Private Function VerifyItem(ByVal inItem, ByVal inLangID) As Collection
        Dim bIsValid As Boolean
        Dim outCol As Collection = Nothing

        Try
            bIsValid = True
            Select Case CInt(inItem("Itemtype"))
                Case 1 ' a content item
                    If CLng(inItem("ContentLanguage")) <> CLng(inLangID) Then bIsValid = False
                    If Not IsDBNull(inItem("ContentStartDate")) Then
                        If Trim(inItem("ContentStartDate")) <> "" Then
                            ' Start and end dates are compared against UtcNow. A future start date
                            ' hides the item only while ContentPublished is 0.
                            If Date.Compare(Date.UtcNow, EkFunctions.ReadDbDate(inItem("ContentStartDate"))) < 0 AndAlso inItem("ContentPublished") = 0 Then bIsValid = False
                        End If
                    End If
                    If Not IsDBNull(inItem("ContentEndDate")) Then
                        If Trim(inItem("ContentEndDate")) <> "" Then
                            ' A past end date hides the item unless ContentEndDateAction is 3.
                            If Date.Compare(Date.UtcNow, EkFunctions.ReadDbDate(inItem("ContentEndDate"))) > 0 AndAlso CLng(inItem("ContentEndDateAction")) <> 3 Then bIsValid = False
                        End If
                    End If
                    ' Status A always passes. M, T, S, I, O and P pass only when ContentPublished
                    ' is 0 or 1, and any other status hides the item.
                    If bIsValid = True Then
                        If inItem("ContentStatus") = "A" Then
                            bIsValid = True
                        ElseIf (inItem("ContentStatus") = "M" Or inItem("ContentStatus") = "T" Or _
                               inItem("ContentStatus") = "S" Or inItem("ContentStatus") = "I" Or _
                               inItem("ContentStatus") = "O" Or inItem("ContentStatus") = "P") And _
                               (inItem("ContentPublished") = 1 Or inItem("ContentPublished") = 0) Then
                            bIsValid = True
                        Else : bIsValid = False
                        End If
                    End If
                    ' Private content must also pass the permission check. A
                    ' caller id of 0 always hides it, whatever the dates or status said.
                    If inItem("ContentIsPrivate") = 1 Then
                        If m_iCallerId <> 0 Then
                            ' AndAlso skips the permission lookup when the item is already hidden.
                            bIsValid = bIsValid AndAlso IsAllowed(inItem("ItemID"), 0, "content", "ReadOnly", 0)
                        Else : bIsValid = False
                        End If
                    End If
                Case 5 ' a folder
                    ' Folders are checked only for language; their dates and status are ignored.
                    If CLng(inItem("ItemLanguage")) = CLng(inLangID) Then bIsValid = True Else bIsValid = False
                Case 2
                    bIsValid = True
            End Select
            If bIsValid = True Then outCol = inItem
            VerifyItem = outCol
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
End Class
