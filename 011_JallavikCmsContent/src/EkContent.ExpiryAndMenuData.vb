' Handles content expiry and menu data for the partial EkContent class. A collection describing a
' content item goes into pCheckEndDate_action. That method asks pCheckEndDate whether the end date
' is late and raises the before and after archive events around the change. It switches the item
' to its archive type or archives a product, then drops the item from the search index.
' CheckForExpiration builds that collection from a ContentData, and pFixMetaData rebuilds a
' metadata-type record as a normalized collection. The menu methods recurse through MenuData to
' swap placeholder items for Add and Edit Menu links, and thin wrappers pass menu lookups to
' EkContentRW.
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

#Region "EkContent"
Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Extra pMethods"
    ''' <summary>
    ''' Returns True only when the end date is late and EndDateAction is neither 2 nor 3. With
    ''' action 1 on type 1, the type becomes ArchiveContent, the result is True and the index
    ''' document is removed. With action 2 the type still changes but the result is False, so index
    ''' removal is skipped. With action 3 nothing changes and the result is False, though both
    ''' archive events still fire.
    ''' </summary>
    Public Function pCheckEndDate_action(ByVal cObj1 As Collection, Optional ByVal doEndDate As Boolean = False) As Boolean
        pCheckEndDate_action = False
        Dim EndAction As Long
        Dim LateEndDate As Boolean
        Dim cType1 As Long
        Dim cSubType1 As Long

        Try
            EndAction = cObj1("EndDateAction")
            ' Any nonzero result from pCheckEndDate counts as late.
            LateEndDate = (pCheckEndDate(cObj1("ContentStatus"), cObj1("ContentID"), cObj1("EndDate")) <> 0)
            cType1 = cObj1("ContentType")
            ' ContentSubType is optional. When it is absent, cSubType1 stays 0, which passes the
            ' subtype test before UpdatePageBuilderSearch.
            If EkFunctions.DoesKeyExist(cObj1, "ContentSubType") = True Then
                cSubType1 = cObj1("ContentSubType")
            End If
            If (LateEndDate = True) Then
                ' Builds the ContentData in memory from the collection, so the archive event
                ' handlers get it without reloading the item from the database.
                Dim conContentData As ContentData = (New EkContentRW(m_RequestInfo)).ConvertCollectionToContentData(cObj1) ' to avoid a full DB roundtrip. we do a hack here.
                ' Raised before any state change. An EventCancelledException thrown from here or
                ' later is rethrown as is, not wrapped, so the archive step is abandoned.
                OnBeforeContentArchive(conContentData)

                ' Action 3 leaves the content type untouched and yields False.
                If EndAction = 3 Then ' 1 = add to archive; 2 = delete content
                    pCheckEndDate_action = False ' only unpublish request
                Else
                    ' Maps the live type to its archive type: 1 becomes ArchiveContent, 2 becomes
                    ' ArchiveForm, and an asset type t becomes 1000 + t. Type 3333 is archived as
                    ' a product instead. Any other type is left alone but still reaches the
                    ' return-value logic below.
                    If cType1 = 1 Then
                        SetContentType(cObj1("ContentID"), EkEnumeration.CMSContentType.ArchiveContent, EndAction)
                        cType1 = 3
                    ElseIf cType1 = 2 Then
                        SetContentType(cObj1("contentID"), EkEnumeration.CMSContentType.ArchiveForm, EndAction)
                        cType1 = 4
                    ElseIf EkConstants.IsAssetContentType(cType1, False) Then
                        ' EndAction is passed on, so the stored type change carries the chosen
                        ' end-date action.
                        SetContentType(cObj1("contentID"), CType(1000 + cType1, EkEnumeration.CMSContentType), EndAction)
                        cType1 += 1000
                    ElseIf cType1 = 3333 Then ' Products
                        'cObj1("contentID") refers here as Productid 
                        SetProductAsArchive(Convert.ToInt64(cObj1("contentID").ToString))
                    End If

                    ' Action 2 archives the type as above but reports False, so the index cleanup
                    ' below does not run.
                    If EndAction = 2 Then ' delete content
                        pCheckEndDate_action = False
                    Else
                        pCheckEndDate_action = True
                    End If
                End If
                ' Fires for every late item, action 3 included, after the type change.
                Me.OnAfterContentArchive(conContentData)
            Else
                pCheckEndDate_action = False
            End If

            ' Reached with True only for a late item whose action is neither 2 nor 3.
            If pCheckEndDate_action = True Then
                'remove expired/archived content from the search index
                Dim ekremote As New EkContentRW(m_RequestInfo)
                Dim xIndex As New EkXmlIndexing(m_RequestInfo)
                ' The index document is keyed by the same ContentID the collection carries.
                xIndex.RemoveIndexDoc(cObj1("ContentID"))
                'a page builder request shouldn't update search indexing
                If HttpContext.Current.Request.QueryString("pbwebrequest") Is Nothing AndAlso EndAction = 1 AndAlso cSubType1 <> 1 AndAlso cSubType1 <> 3 Then
                    UpdatePageBuilderSearch(Convert.ToInt64(cObj1("contentID")))
                End If

                ' Collection.Add throws ArgumentException on a duplicate key, so with doEndDate
                ' the caller's collection must not already hold "ActionToPerform".
                If (doEndDate = True) Then
                    cObj1.Add(CType(2097234, Jallavik.ASM.AssetConfig.ActionToPerform), "ActionToPerform")
                End If
            End If
        Catch ex As Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            ' Any other failure is handed to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
        Return pCheckEndDate_action
    End Function

    ''' <summary>
    ''' Helper method to set Product as archive when expired.
    ''' </summary>
    ''' <param name="contentId"></param>
    Private Sub SetProductAsArchive(ByVal contentId As Long)
        ' The content is read before the product is archived, so OnAfterUpdateContent receives the
        ' record as loaded, converted to ContentData.
        Try
            Dim dbObject = New EkContentRW(m_RequestInfo)
            Dim content As Collection = dbObject.GetContentByID(contentId, False, False, True)
            dbObject.SetProductAsArchive(contentId)
            dbObject.OnAfterUpdateContent(dbObject.ConvertCollectionToContentData(content))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks whether a ContentData has expired. If expired, the content's state (e.g., content, archive, delete) is changed based
    ''' the content's EndDateAction.
    ''' </summary>
    ''' <param name="contentData"></param>
    ''' <returns></returns>
    Public Function CheckForExpiration(ByVal contentData As ContentData) As Boolean
        ' The collection gets only the five keys pCheckEndDate_action reads. ContentSubType is
        ' left out, so the subtype counts as 0, and doEndDate keeps its default of False.
        Dim expired As Boolean
        Dim cObj1 As New Collection

        Try
            cObj1.Add(contentData.EndDateAction, "EndDateAction")
            cObj1.Add(contentData.Status, "ContentStatus")
            cObj1.Add(contentData.Id, "ContentID")
            cObj1.Add(contentData.EndDate, "EndDate")
            cObj1.Add(contentData.Type, "ContentType")

            ' The result is True only for an expired item whose end action archives it, as traced
            ' in pCheckEndDate_action.
            expired = pCheckEndDate_action(cObj1)
        Catch ex As Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return expired
    End Function
    ''' <summary>
    ''' Reads the record by key through late binding, so any keyed object with these names works. It
    ''' throws when the trimmed name or title is empty, and only the title message passes through
    ''' GetMessage. Numeric flags become True when nonzero. MetaDisplay is always True, and
    ''' MetaDisplayEE defaults to 0 when absent.
    ''' </summary>
    Private Function pFixMetaData(ByVal cType1 As Object) As Collection
        Dim cTemp1 As New Collection
        Dim sMsg As String

        Try
            ' CLng throws on a non-numeric ID, and the Catch below sends that to ThrowException.
            cTemp1.Add(CLng(cType1("MetaTypeID")), "MetaTypeID")
            If Len(Trim(cType1("MetaTypeName"))) = 0 Then
                Throw New Exception("com: meta name required")
            Else
                cTemp1.Add(Trim(cType1("MetaTypeName")), "MetaTypeName")
            End If
            If Len(Trim(cType1("MetaNameTitle"))) = 0 Then
                sMsg = "com: metadata title missing"
                Throw New Exception(GetMessage(sMsg))
            Else
                cTemp1.Add(Trim(cType1("MetaNameTitle")), "MetaNameTitle")
            End If
            cTemp1.Add(Trim(cType1("MetaDefault")), "MetaDefault")
            cTemp1.Add(Trim(cType1("MetaSelectableText")), "MetaSelectableText")
            ' Example: a stored value of 5 or -1 gives True, and 0 gives False.
            If CLng(cType1("MetaRequired")) <> 0 Then
                cTemp1.Add(True, "MetaRequired")
            Else
                cTemp1.Add(False, "MetaRequired")
            End If
            If (CLng(cType1("MetaTagType")) <> 0) Then
                cTemp1.Add(cType1("MetaTagType"), "MetaTagType")
            Else
                cTemp1.Add(cType1("MetaTagType"), "MetaTagType")
            End If
            If CLng(cType1("MetaEditable")) <> 0 Then
                cTemp1.Add(True, "MetaEditable")
            Else
                cTemp1.Add(False, "MetaEditable")
            End If
            cTemp1.Add(cType1("MetaSeparator"), "MetaSeparator")
            If CLng(cType1("MetaCaseSensitive")) <> 0 Then
                cTemp1.Add(True, "MetaCaseSensitive")
            Else
                cTemp1.Add(False, "MetaCaseSensitive")
            End If
            If CLng(cType1("MetaRemoveDuplicates")) <> 0 Then
                cTemp1.Add(True, "MetaRemoveDuplicates")
            Else
                cTemp1.Add(False, "MetaRemoveDuplicates")
            End If
            If CLng(cType1("SelectableOnly")) <> 0 Then
                cTemp1.Add(True, "SelectableOnly")
            Else
                cTemp1.Add(False, "SelectableOnly")
            End If
            If CLng(cType1("AllowMulti")) <> 0 Then
                cTemp1.Add(True, "AllowMulti")
            Else
                cTemp1.Add(False, "AllowMulti")
            End If
            cTemp1.Add(cType1("MetaAllowSearch"), "MetaAllowSearch")
            cTemp1.Add(True, "MetaDisplay")
            If EkFunctions.DoesKeyExist(cType1, "MetaDisplayEE") Then
                cTemp1.Add(cType1("MetaDisplayEE"), "MetaDisplayEE")
            Else
                cTemp1.Add(0, "MetaDisplayEE")
            End If

            ' The three data-type keys are copied only when all three exist. A record with just
            ' one or two of them gets none copied.
            If (EkFunctions.DoesKeyExist(cType1, "SrcDataType") AndAlso EkFunctions.DoesKeyExist(cType1, "TargDataType") AndAlso EkFunctions.DoesKeyExist(cType1, "UpdateMethod")) Then
                cTemp1.Add(Trim(cType1("SrcDataType")), "SrcDataType")
                cTemp1.Add(Trim(cType1("TargDataType")), "TargDataType")
                cTemp1.Add(Trim(cType1("UpdateMethod")), "UpdateMethod")
            End If
            pFixMetaData = cTemp1
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Nothing is returned on the path that leaves the Catch.
            Return Nothing
        End Try
    End Function 'pFixMetadata


#End Region
#Region "Public Methods"

#Region "Special methods calls for new menu (collections) that uses the same design pattern as TreeViewer"
    ''' <summary>
    ''' Keeps every item with a nonzero ItemID and recurses into its submenu with the same flags. An
    ''' item with ItemID 0 is a placeholder. It becomes an Add link plus an Edit Menu link only when
    ''' add/edit is not suppressed, the caller is logged in, preview is off, the menu is not root,
    ''' and the caller is an admin or is allowed Collections on the folder. Otherwise it is dropped.
    ''' </summary>
    Public Function AppendAddEditLinkToMenu(ByVal mnudata As MenuData, ByVal IsRoot As Boolean, ByVal SuppressAddEdit As Boolean) As MenuItemData()
        Dim appUrl As String
        Dim updateCollectionPermission As Boolean
        Dim isAdmin As Boolean
        Dim arMenuData As MenuItemData()
        Dim newMnuItemData As MenuItemData
        Dim newarMenuData As List(Of MenuItemData) = New List(Of MenuItemData)
        ' Local to each call and keyed by this menu's ID. The first qualifying placeholder adds
        ' the pair, and later placeholders at the same level are dropped.
        Dim addedCollList As List(Of Long) = New List(Of Long)
        updateCollectionPermission = False
        isAdmin = False
        arMenuData = mnudata.Item
        newMnuItemData = Nothing
        If arMenuData IsNot Nothing Then
            For i = 0 To arMenuData.Length - 1
                If (arMenuData(i).ItemID <> 0) Then
                    'Construct new item using the current menu items
                    newMnuItemData = arMenuData(i)
                    If newMnuItemData.Menu IsNot Nothing Then
                        If newMnuItemData.Menu.Item IsNot Nothing Then
                            newMnuItemData.Menu.Item = AppendAddEditLinkToMenu(newMnuItemData.Menu, IsRoot, SuppressAddEdit)
                        End If
                    End If
                    newarMenuData.Add(newMnuItemData)
                ElseIf SuppressAddEdit = False AndAlso m_RequestInfo.CallerId > 0 AndAlso (m_RequestInfo.PreviewMode = False) AndAlso (IsRoot = False) Then
                    isAdmin = IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AdminMenu, m_RequestInfo.CallerId, False)
                    Try
                        ' Any failure in the permission check counts as no permission.
                        updateCollectionPermission = isAdmin OrElse IsAllowed(mnudata.FolderID, 0, "Folder", "Collections", 0)
                    Catch ex As Exception
                        updateCollectionPermission = False
                    End Try
                    If (updateCollectionPermission AndAlso addedCollList.IndexOf(mnudata.ID) = -1) Then
                        appUrl = ""
                        addedCollList.Add(mnudata.ID)
                        ' The placeholder itself is reused as the Add item, with its title, link
                        ' and display fields overwritten.
                        newMnuItemData = arMenuData(i)
                        newMnuItemData.ItemID = 0
                        newMnuItemData.ItemTitle = "<img border=""0"" style=""text-decoration:none;"" align=""absmiddle"" src=""" & m_RequestInfo.AppImgPath & "btn_add_item.gif""/> Add"
                        ' The popup URL carries menu, folder, language and ancestor. The parentid
                        ' falls back to the menu's own ID when ParentID is 0.
                        appUrl = "collections.aspx?action=AddMenuItem&noworkarea=1&nid=" & CStr(mnudata.ID) & "&folderid=" & CStr(mnudata.FolderID) & "&LangType=" & CStr(m_RequestInfo.ContentLanguage) & "&ancestorid=" & CStr(mnudata.AncestorID)
                        If (mnudata.ParentID <> 0) Then
                            appUrl = appUrl & "&amp;parentid=" & CStr(mnudata.ParentID)
                        Else
                            appUrl = appUrl & "&amp;parentid=" & CStr(mnudata.ID)
                        End If

                        ' The whole JavaScript call goes through pEscapeChar before it is stored
                        ' as the link.
                        newMnuItemData.ItemLink = pEscapeChar("EkTbWebMenuPopUpWindow(""" & m_RequestInfo.ApplicationPath & appUrl & """, ""Admin400"",900, 600, 1, 1);")

                        newMnuItemData.ItemType = EkEnumeration.CMSMenuItemType.EkLink
                        newMnuItemData.ItemTarget = CStr(1)
                        newMnuItemData.ItemImage = ""
                        newMnuItemData.ItemImageOverride = False
                        newarMenuData.Add(newMnuItemData)
                        ' The Edit Menu item is a new MenuItemData, so it shares no fields with
                        ' the Add item.
                        newMnuItemData = New MenuItemData()
                        newMnuItemData.ItemID = 0
                        newMnuItemData.ItemTitle = "<img border=""0"" style=""text-decoration:none;"" align=""absmiddle"" src=""" & m_RequestInfo.AppImgPath & "icon_edit.gif""/> Edit Menu"
                        Dim Ekapp As String = ""
                        Dim fldid As Long = mnudata.FolderID
                        ' The folder path goes inside a JavaScript string. A trailing backslash is
                        ' cut and the rest are doubled, so "Root\Sub\" becomes "Root\\Sub".
                        Ekapp = GetFolderPath(fldid)
                        If Right(Ekapp, 1) = "\" Then
                            Ekapp = Left(Ekapp, Len(Ekapp) - 1)
                        End If
                        Ekapp = Replace(Ekapp, "\", "\\")
                        Ekapp = "&ContentNav=" & Ekapp & "&TreeVisible=Menu"
                        Ekapp += "&folderid=" + fldid.ToString
                        newMnuItemData.ItemLink = "EkTbWebMenuPopUpWindow(""" & m_RequestInfo.ApplicationPath & "workarea.aspx?page=menu.aspx&Action=viewcontent&treeViewId=-3&menuid=" & CStr(mnudata.ID) & Ekapp & "&LangType=" & CStr(m_RequestInfo.ContentLanguage) & """, ""Admin400"",900, 600, 1, 1);"
                        newMnuItemData.ItemType = EkEnumeration.CMSMenuItemType.EkLink
                        newMnuItemData.ItemTarget = CStr(1)
                        newMnuItemData.ItemImage = ""
                        newMnuItemData.ItemImageOverride = False
                        newarMenuData.Add(newMnuItemData)
                    End If
                End If
            Next
        End If

        ' Returns a new array, and the submenu arrays above are replaced in place with their
        ' rebuilt versions.
        Return newarMenuData.ToArray
    End Function
    ''' <summary>
    ''' Looks at the text after the last "/", which is the whole string when there is no "/", and
    ''' splits it on ".". It needs at least one dot. A 32-character base counts only if every
    ''' character is a hex digit. A 36-character base counts if it splits on "-" into five parts
    ''' whose first, third and fifth lengths are 8, 4 and 12.
    ''' </summary>
    Private Function IsAssetByImageLink(ByVal ImageLink As String) As Boolean
        Dim i As Integer = 0
        Dim FileNameLength As Integer = 0
        Dim CheckSum As Integer = 0
        Dim FilelessImageLink As String
        Dim FileParts() As String
        Dim IsImageAsset As Boolean = False

        FileNameLength = ImageLink.ToString().Length
        CheckSum = ImageLink.ToString().LastIndexOf("/")
        ' With no "/", CheckSum is -1, and the substring starts at 0 and takes the full length.
        FilelessImageLink = ImageLink.ToString().Substring(CheckSum + 1, FileNameLength - CheckSum - 1)
        FileParts = FilelessImageLink.ToString().Split(CChar("."))

        If FileParts.Length > 1 Then
            If FileParts(0).ToString().Length = 32 Then
                FileParts(0) = FileParts(0).ToLower()
                IsImageAsset = True
                i = 0
                ' Lowercasing the base first lets "A" to "F" pass the letter test.
                Do While (i < 32)
                    Dim x As String = FileParts(0).Substring(i, 1)
                    If Not ((EkFunctions.IsNumeric(x)) Or (x = "a") Or (x = "b") Or (x = "c") Or (x = "d") Or (x = "e") Or (x = "f")) Then
                        IsImageAsset = False
                    End If
                    i = i + 1
                Loop
            ElseIf FileParts(0).ToString().Length = 36 Then 'this only accounts for hivelet guid 
                FileParts = FileParts(0).Split(CChar("-"))
                If FileParts.Length = 5 Then
                    If (FileParts(0).ToString().Length = 8 And FileParts(2).ToString().Length = 4 And FileParts(4).ToString().Length = 12) Then
                        IsImageAsset = True
                    End If
                End If
            End If
        End If

        Return IsImageAsset
    End Function
    Function FixExternalHyperlink(ByVal Link As String) As String
        Dim blnPutHTTP As Boolean = False
        Dim FixedLink As String = Link
        Dim aryTopLevelDomains() As String
        Dim DomainName As String
        aryTopLevelDomains = {".com", ".net", ".org", ".us", ".biz", ".info", ".tv", ".cc", ".ws", ".co.uk", ".ca", ".de", ".jp", ".ro", ".be", ".fm", ".ms", ".tc", ".co.za", ".co.nz", ".ph", ".dk", ".st", ".ac", ".com.ro", ".gs", ".net.nz", ".vg", ".sh", ".kz", ".as", ".org.uk", ".org.nz", ".it.to", ".co.il", ".org.il", ".com.ph"}

        If Not Link.Contains("://") Then ' make sure we don't break existing links
            'e.g. if http:// or ftp://

            Dim LinkParts() As String
            LinkParts = Split(Link, "?") 'Split the query string
            LinkParts = Split(LinkParts(0), "/") 'Grab the domain portion

            ' A host part with no dot cannot match any suffix, so the scan is skipped.
            If LinkParts(0).ToLower().Contains(".") Then
                For Each DomainName In aryTopLevelDomains
                    If LinkParts(0).ToLower().EndsWith(DomainName) Then
                        Dim indexProtocol As Integer = LinkParts(0).IndexOf("://")
                        If indexProtocol >= 0 Then
                            Exit For
                        Else
                            blnPutHTTP = True
                            Exit For
                        End If
                    End If
                Next
            End If

            If blnPutHTTP Then
                FixedLink = "http://" + Link
            End If
        End If
        Return FixedLink
    End Function
#End Region

#Region "Public Methods Special Menu"
    ''' <summary>
    ''' Delegates to the five-argument overload with the third argument False, the fourth 0, and
    ''' add/edit links not suppressed.
    ''' </summary>
    Public Function GetNextGenMenuDSByID(ByVal inMenuID As Long, ByVal inPreview As Object) As MenuData
        Dim blnSuppressAddEdit As Boolean = False
        Return GetNextGenMenuDSByID(inMenuID, inPreview, False, 0, blnSuppressAddEdit)
    End Function

    ''' <summary>
    ''' Reads the menu's data for the request's current content language through EkContentRW.
    ''' </summary>
    Public Function GetMenuDataByID(ByVal inMenuID As Long) As AxMenuData

        Try
            If Not (EkFunctions.IsNumeric(inMenuID)) Then
                Throw (New Exception("inMenuID must be a number"))
            Else
                Return (New EkContentRW(m_RequestInfo).GetAllMenuDataForParent(inMenuID, m_RequestInfo.ContentLanguage))
            End If
        Catch ex As Exception
            ' Failures go to EkException.ThrowException, and the Return Nothing after the block
            ' covers the path that continues past the Catch.
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (Nothing)
    End Function

    ''' <summary>
    ''' Unlike GetMenuDataByID, the language comes from the LangID argument, not from the request.
    ''' </summary>
    Public Function GetSubMenus(ByVal inMenuID As Long, ByVal LangID As Integer) As System.Collections.Generic.List(Of AxMenuData)

        Try
            If Not (EkFunctions.IsNumeric(inMenuID)) Then
                Throw (New Exception("inMenuID must be a number"))
            Else
                Return (New EkContentRW(m_RequestInfo).GetSubMenus(inMenuID, LangID))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (Nothing)
    End Function

    ''' <summary>
    ''' Returns the menu's items for the given language, with failures handled as in GetSubMenus.
    ''' </summary>
    Public Function GetMenuContent(ByVal inMenuID As Long, ByVal LangID As Integer) As System.Collections.Generic.List(Of AxMenuItemData)

        Try
            If Not (EkFunctions.IsNumeric(inMenuID)) Then
                Throw (New Exception("inMenuID must be a number"))
            Else
                Return (New EkContentRW(m_RequestInfo).GetMenuContent(inMenuID, LangID))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (Nothing)
    End Function

    ''' <summary>
    ''' Both parameters are untyped and passed on as given to the four-argument overload, with
    ''' add/edit links not suppressed.
    ''' </summary>
    Public Function GetNextGenMenuColByID(ByVal inMenuID, ByVal inPreview) As Collection
        Dim blnSuppressAddEdit As Boolean = False
        Return GetNextGenMenuColByID(inMenuID, inPreview, False, blnSuppressAddEdit)
    End Function
#End Region
#End Region

End Class
#End Region
