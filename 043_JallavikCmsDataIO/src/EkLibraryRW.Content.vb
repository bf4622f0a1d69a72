#Region "Imports"

Imports System.Data.SqlClient
Imports System.Text
Imports Jallavik.Cms.Common

#End Region

''' <summary>
''' The folder, metadata, XML configuration and link helpers that the content and module readers
''' above EkLibraryRW call on their base.
''' </summary>
Partial Public Class EkLibraryRW

#Region "Folders"

    ''' <summary>
    ''' The direct subfolders of ParentId, one Collection each: ID, Name, Description, ParentID,
    ''' FolderType, Inherited (permissions), InheritMetadata and PrivateContent. OrderBy names
    ''' the sort: "name" (default) or the folder id ("id", "FolderID").
    ''' </summary>
    Public Function GetAllChildContentFoldersv2_0(ByVal ParentId As Long, ByVal OrderBy As String) As Collection
        ' Only the fixed column names below can reach the ORDER BY text. Any OrderBy other than
        ' "id", "folderid" or "folder_id" (after trimming and lower-casing, with Nothing read as
        ' "") sorts by name.
        Dim orderColumn As String = "folder_name"
        Select Case LCase(Trim(If(OrderBy, "")))
            Case "id", "folderid", "folder_id"
                orderColumn = "folder_id"
        End Select
        ' ReadLibraryRows gets the row builder, the query and the parameter name/value pairs. The
        ' keys added here must match what callers read, such as child("ID") in
        ' UpdateTemplateInheritance. The folder_id <> 0 test keeps folder 0 out of every result,
        ' including a query for ParentId 0.
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(CLng(dr("folder_id")), "ID")
                                   row.Add(EkFunctions.ReadDbString(dr("folder_name")), "Name")
                                   row.Add(EkFunctions.ReadDbString(dr("folder_description")), "Description")
                                   row.Add(EkFunctions.ReadDbLong(dr("parent_id")), "ParentID")
                                   ' folder_type and the three flags are read as whole numbers and
                                   ' narrowed to Integer, so callers compare them with Integer
                                   ' values.
                                   row.Add(CInt(EkFunctions.ReadDbLong(dr("folder_type"))), "FolderType")
                                   row.Add(CInt(EkFunctions.ReadDbLong(dr("inherit_permissions"))), "Inherited")
                                   row.Add(CInt(EkFunctions.ReadDbLong(dr("inherit_meta"))), "InheritMetadata")
                                   row.Add(CInt(EkFunctions.ReadDbLong(dr("private_content"))), "PrivateContent")
                                   Return row
                               End Function, "SELECT folder_id, folder_name, folder_description, parent_id, folder_type, inherit_permissions, inherit_meta, private_content FROM content_folder_tbl WHERE parent_id = @parent_id AND folder_id <> 0 ORDER BY " & orderColumn,
                               "@parent_id", ParentId)
    End Function

    Public Function GetFolderType(ByVal FolderId As Long) As EkEnumeration.FolderType
        ' The stored number is cast straight to the enumeration; it is not checked against the
        ' defined members.
        Return CType(EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT folder_type FROM content_folder_tbl WHERE folder_id = @folder_id", "@folder_id", FolderId)), EkEnumeration.FolderType)
    End Function

    ''' <summary>The ids from the root down to the folder, "0/12/34/" for folder 34 in 12.</summary>
    Public Function GetFolderIdPath(ByVal FolderId As Long) As String
        ' ids is built root-first by inserting each parent at the front.
        Dim ids As New List(Of Long)
        ' A FolderId of 0 or below skips the loop, so the result is just "0/".
        Dim current As Long = FolderId
        ' A folder chain longer than this would hold a loop.
        While current > 0 AndAlso ids.Count < 1000
            ' Inserting at index 0 reverses the upward walk. For 34 under 12 under the root, the
            ' list goes [34], then [12, 34], and the walk stops when parent_id reads 0.
            ids.Insert(0, current)
            current = EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT parent_id FROM content_folder_tbl WHERE folder_id = @folder_id", "@folder_id", current))
        End While
        ' The root 0 is never in ids, so it is written here once as the first segment. Every
        ' segment, the last included, ends with "/".
        Dim path As New StringBuilder("0/")
        For Each id As Long In ids
            path.Append(id).Append("/"c)
        Next
        Return path.ToString()
    End Function

    ''' <summary>
    ''' Appends "id," for StartFolder and every folder below it to Folders. Folders holds the
    ''' rows of content_folder_tbl (FolderID, ParentID), keyed by folder id.
    ''' </summary>
    Protected Sub GetAllSubFolderIdsRecussion(ByVal Folders As Collection, ByVal StartFolder As Long, ByRef FolderList As String)
        ' The folder is appended before its children, giving a depth-first, parent-first list.
        ' Rows (12,0), (34,12) and (56,34), started at 12, give "12,34,56,". The list always ends
        ' with a comma.
        FolderList &= StartFolder & ","
        For Each folder As Collection In Folders
            Dim id As Long = CLng(folder("FolderID"))
            ' The id <> StartFolder test stops a row that names itself as its own parent from
            ' calling this again on the same folder without end.
            If CLng(folder("ParentID")) = StartFolder AndAlso id <> StartFolder Then
                GetAllSubFolderIdsRecussion(Folders, id, FolderList)
            End If
        Next
    End Sub

    ''' <summary>The folder's breadcrumb (sitemap path) nodes in the language, in their order.</summary>
    Public Function GetFolderSitemapPath(ByVal FolderId As Long, ByVal LanguageId As Integer) As SitemapPath()
        ' Reads with its own connection and reader, because the nodes are typed SitemapPath
        ' objects rather than the Collections that ReadLibraryRows builds.
        Dim nodes As New List(Of SitemapPath)
        ' Only nodes in the requested language come back, sorted by their stored order. An unknown
        ' folder or language gives an empty array, not Nothing.
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("SELECT title, url, description, [order], contentid, language FROM sitemap WHERE folderid = @folderid AND language = @language ORDER BY [order]", conn)
            command.Parameters.AddWithValue("@folderid", FolderId)
            command.Parameters.AddWithValue("@language", LanguageId)
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                While dr.Read()
                    Dim node As New SitemapPath()
                    node.Title = EkFunctions.ReadDbString(dr("title"))
                    node.Url = EkFunctions.ReadDbString(dr("url"))
                    node.Description = EkFunctions.ReadDbString(dr("description"))
                    ' [order] is bracketed in the SQL because ORDER is a reserved word; the reader
                    ' column is still named "order".
                    node.Order = CInt(EkFunctions.ReadDbLong(dr("order")))
                    ' FolderId comes from the argument, since every row returned matched it.
                    node.FolderId = FolderId
                    node.ContentId = EkFunctions.ReadDbLong(dr("contentid"))
                    node.Language = CInt(EkFunctions.ReadDbLong(dr("language")))
                    nodes.Add(node)
                End While
            End Using
        End Using
        Return nodes.ToArray()
    End Function

    ''' <summary>Points the folders below FolderId that inherit their templates at FolderId's templates.</summary>
    Public Sub UpdateTemplateInheritance(ByVal FolderId As Long, ByVal IncludeFolder As Boolean)
        ' The children come ordered by id, so the inherit-template updates run in id order.
        Dim children As Collection = GetAllChildContentFoldersv2_0(FolderId, "id")
        For Each child As Collection In children
            Dim childId As Long = CLng(child("ID"))
            ' Children with inherit_template 0 keep their own templates, and their subtree is not
            ' visited at all.
            If EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT inherit_template FROM content_folder_tbl WHERE folder_id = @folder_id", "@folder_id", childId)) <> 0 Then
                ' Deleting before inserting makes the copy a replacement: the child ends with
                ' exactly the parent's template rows and isDefault flags.
                ExecLibrarySql("DELETE FROM folder_to_template_tbl WHERE folder_id = @folder_id", "@folder_id", childId)
                ExecLibrarySql("INSERT INTO folder_to_template_tbl (folder_id, template_id, isDefault) SELECT @folder_id, template_id, isDefault FROM folder_to_template_tbl WHERE folder_id = @parent_id",
                               "@folder_id", childId, "@parent_id", FolderId)
                ' Recursing only after the child's rows are replaced lets grandchildren copy the
                ' child's new templates. One call therefore pushes a change down a whole chain of
                ' inheriting folders.
                UpdateTemplateInheritance(childId, False)
            End If
        Next
    End Sub

#End Region

#Region "Metadata"

    ''' <summary>
    ''' Shared and taking an IDataRecord so it can be passed with AddressOf as the row builder of
    ''' the metadata readers below. The column names it reads are exactly those that
    ''' MetadataTypeSelect lists.
    ''' </summary>
    Protected Shared Function ReadMetadataType(ByVal dr As IDataRecord) As Collection
        Dim row As New Collection
        ' meta_type_id is converted directly with Convert.ToInt64; the other columns go through
        ' the EkFunctions readers.
        row.Add(Convert.ToInt64(dr("meta_type_id")), "MetaTypeID")
        row.Add(EkFunctions.ReadDbString(dr("meta_name")), "MetaTypeName")
        row.Add(EkFunctions.ReadDbString(dr("meta_name_title")), "MetaNameTitle")
        row.Add(EkFunctions.ReadDbString(dr("meta_default")), "MetaDefault")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_required")), "MetaRequired")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_tag_type")), "MetaTagType")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_editable")), "MetaEditable")
        row.Add(EkFunctions.ReadDbString(dr("meta_separator")), "MetaSeparator")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_case_sensitive")), "MetaCaseSensitive")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_remove_dups")), "MetaRemoveDuplicates")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_allow_search")), "MetaAllowSearch")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_display")), "MetaDisplay")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("selectable_only")), "SelectableOnly")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("allow_multi")), "AllowMulti")
        row.Add(EkFunctions.ReadDbString(dr("meta_selectabletext")), "MetaSelectableText")
        row.Add(EkFunctions.ReadDbString(dr("meta_language")), "MetaLanguage")
        row.Add(EkFunctions.ReadDbWholeNumber(dr("meta_display_ee")), "MetaDisplayEE")
        ' ObjectType holds the object_type column, which GetMetadataTypes uses to tell content
        ' metadata from types bound to other objects.
        row.Add(EkFunctions.ReadDbWholeNumber(dr("object_type")), "ObjectType")
        Return row
    End Function

    ''' <summary>
    ''' Ends with the alias m and a space, so each reader can append its own WHERE or INNER JOIN
    ''' directly.
    ''' </summary>
    Private Const MetadataTypeSelect As String = "SELECT m.meta_type_id, m.meta_name, m.meta_name_title, m.meta_default, m.meta_required, m.meta_tag_type, m.meta_editable, m.meta_separator, m.meta_case_sensitive, m.meta_remove_dups, m.meta_allow_search, m.meta_display, m.selectable_only, m.allow_multi, m.meta_selectabletext, m.meta_language, m.meta_display_ee, m.object_type FROM metadata_type m "

    ''' <summary>
    ''' Turns OrderBy into one of two fixed clauses, so caller text never reaches the SQL. "name" or
    ''' "meta_name" (any case, trimmed) sorts by name; anything else, Nothing included, sorts by id.
    ''' </summary>
    Private Shared Function MetadataOrder(ByVal OrderBy As String) As String
        Select Case LCase(Trim(If(OrderBy, "")))
            Case "name", "meta_name"
                Return " ORDER BY m.meta_name"
            Case Else
                Return " ORDER BY m.meta_type_id"
        End Select
    End Function

    ''' <summary>The content metadata types in LanguageId (0: the request's language), one Collection each.</summary>
    Public Function GetMetadataTypes(ByVal OrderBy As String, Optional ByVal LanguageId As Integer = 0) As Collection
        ' A LanguageId of 0 is replaced by the request's content language, passed through
        ' GetValidLanguage.
        If LanguageId = 0 Then LanguageId = GetValidLanguage(m_objRI.ContentLanguage)
        ' object_type 0 or NULL marks content metadata; types whose object_type holds any other
        ' value are left out.
        Return ReadLibraryRows(AddressOf ReadMetadataType, MetadataTypeSelect & "WHERE m.meta_language = @meta_language AND (m.object_type = 0 OR m.object_type IS NULL)" & MetadataOrder(OrderBy), "@meta_language", LanguageId)
    End Function

    ''' <summary>The metadata types the catalog's folder assigns for the product type (its XML configuration).</summary>
    Public Function GetCatalogMetadataTypes(ByVal FolderId As Long, ByVal XmlConfigId As Long, ByVal OrderBy As String) As Collection
        ' Joining on both id and language pairs each type with the folder's assignment in the same
        ' language. An assignment whose spare_int2 is NULL or 0 holds for every XML configuration;
        ' otherwise it holds only for XmlConfigId.
        Return ReadLibraryRows(AddressOf ReadMetadataType, MetadataTypeSelect & "INNER JOIN custom_field_folder_tbl cff ON cff.custom_field_set_id = m.meta_type_id AND cff.lang_id = m.meta_language " &
                               "WHERE cff.folder_id = @folder_id AND m.meta_language = @meta_language AND (cff.spare_int2 = @xml_id OR cff.spare_int2 IS NULL OR cff.spare_int2 = 0)" & MetadataOrder(OrderBy),
                               "@folder_id", FolderId, "@meta_language", GetValidLanguage(m_objRI.ContentLanguage), "@xml_id", XmlConfigId)
    End Function

    Public Function GetMetadataTypeByID(ByVal TypeId As Long) As Collection
        ' Reads one row through ReadLibraryRow, in the request's language only, so a type defined
        ' only in another language is not found.
        Return ReadLibraryRow(AddressOf ReadMetadataType, MetadataTypeSelect & "WHERE m.meta_type_id = @meta_type_id AND m.meta_language = @meta_language", "@meta_type_id", TypeId, "@meta_language", GetValidLanguage(m_objRI.ContentLanguage))
    End Function

    ''' <summary>Removes the metadata values that objects of ObjectType with this id hold (all languages for 0).</summary>
    Public Sub ClearRelatedMetadata(ByVal ObjectType As Integer, ByVal ObjectId As Long, ByVal LanguageId As Integer)
        ' @content_language = 0 switches the language test off: LanguageId 0 removes values in
        ' every language, while LanguageId 1033 removes only those with content_language 1033.
        ' Only values whose metadata type carries the given object_type are touched.
        ExecLibrarySql("DELETE FROM content_meta_tbl WHERE content_id = @object_id AND (@content_language = 0 OR content_language = @content_language) AND meta_type_id IN (SELECT meta_type_id FROM metadata_type WHERE object_type = @object_type)",
                       "@object_id", ObjectId, "@content_language", LanguageId, "@object_type", ObjectType)
    End Sub

    ''' <summary>The folder's metadata changed: the search crawler takes its content again.</summary>
    Protected Sub UpdateLastCrawlDateForMetadata(ByVal FolderId As Long)
        ' Clears last_crawl_date for every content row in the folder itself, whatever its
        ' language; subfolders are not touched.
        ExecLibrarySql("UPDATE content SET last_crawl_date = NULL WHERE folder_id = @folder_id", "@folder_id", FolderId)
    End Sub

#End Region

#Region "XML configurations"

    ''' <summary>
    ''' The XML configuration (Smart Form) with its keys: Source 0 reads configuration Id, 1 the
    ''' default configuration of folder Id, 2 the configuration of content item Id. An empty
    ''' Collection when there is none.
    ''' </summary>
    Protected Function pGetXmlConfiguration(ByVal Id As Long, ByVal Source As Integer) As Collection
        ' The column list ends with a space so the join or WHERE chosen below appends directly. x
        ' is the alias both joins rely on.
        Const columns As String = "SELECT x.xml_collection_id, x.collection_title, x.collection_description, x.edit_xslt, x.save_xslt, x.display_xslt1, x.display_xslt2, x.display_xslt3, x.display_xslt4, x.display_xslt5, x.xml_schema, x.xml_namespace, x.xml_adv_config, x.date_created, x.last_edit_date, x.user_id, x.last_edit_fname, x.last_edit_lname, x.physical_path, x.logical_path, x.default_xslt, x.design_stylesheet, x.package_xslt, x.package_display_xslt, x.fieldlist FROM xml_collection_tbl x "
        Dim where As String
        ' Sources 1 and 2 reach the configuration through a join. Any value other than 1 or 2
        ' reads Id as the configuration id itself.
        Select Case Source
            Case 1
                ' Only the folder's default assignment (isDefault = 1) counts, not every
                ' configuration assigned to the folder.
                where = "INNER JOIN folder_to_xml_tbl f ON f.xml_id = x.xml_collection_id WHERE f.folder_id = @id AND f.isDefault = 1"
            Case 2
                where = "INNER JOIN content c ON c.xml_config_id = x.xml_collection_id WHERE c.content_id = @id"
            Case Else
                where = "WHERE x.xml_collection_id = @id"
        End Select
        Return ReadLibraryRow(Function(dr)
                                  Dim row As New Collection
                                  row.Add(Convert.ToInt64(dr("xml_collection_id")), "CollectionID")
                                  row.Add(EkFunctions.ReadDbString(dr("collection_title")), "CollectionTitle")
                                  row.Add(EkFunctions.ReadDbString(dr("collection_description")), "CollectionDescription")
                                  row.Add(EkFunctions.ReadDbString(dr("edit_xslt")), "EditXslt")
                                  row.Add(EkFunctions.ReadDbString(dr("save_xslt")), "SaveXslt")
                                  row.Add(EkFunctions.ReadDbString(dr("display_xslt1")), "Xslt1")
                                  row.Add(EkFunctions.ReadDbString(dr("display_xslt2")), "Xslt2")
                                  row.Add(EkFunctions.ReadDbString(dr("display_xslt3")), "Xslt3")
                                  row.Add(EkFunctions.ReadDbString(dr("display_xslt4")), "Xslt4")
                                  row.Add(EkFunctions.ReadDbString(dr("display_xslt5")), "Xslt5")
                                  row.Add(EkFunctions.ReadDbString(dr("xml_schema")), "XmlSchema")
                                  row.Add(EkFunctions.ReadDbString(dr("xml_namespace")), "XmlNameSpace")
                                  row.Add(EkFunctions.ReadDbString(dr("xml_adv_config")), "XmlAdvConfig")
                                  ' Both dates are read as strings, not Date values.
                                  row.Add(EkFunctions.ReadDbString(dr("date_created")), "DateCreated")
                                  row.Add(EkFunctions.ReadDbString(dr("last_edit_date")), "LastEditDate")
                                  row.Add(EkFunctions.ReadDbLong(dr("user_id")), "UserID")
                                  row.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFName")
                                  row.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLName")
                                  row.Add(EkFunctions.ReadDbString(dr("physical_path")), "PhysicalPath")
                                  row.Add(EkFunctions.ReadDbString(dr("logical_path")), "LogicalPath")
                                  ' default_xslt is the one numeric setting here; the XSLT, schema
                                  ' and path values are all strings.
                                  row.Add(EkFunctions.ReadDbWholeNumber(dr("default_xslt")), "DefaultXslt")
                                  row.Add(EkFunctions.ReadDbString(dr("design_stylesheet")), "DesignStylesheet")
                                  row.Add(EkFunctions.ReadDbString(dr("package_xslt")), "PackageXslt")
                                  row.Add(EkFunctions.ReadDbString(dr("package_display_xslt")), "PackageDisplayXslt")
                                  row.Add(EkFunctions.ReadDbString(dr("fieldlist")), "FieldList")
                                  Return row
                              End Function, columns & where, "@id", Id)
    End Function

#End Region

#Region "Flags, menus, links"

    ''' <summary>Gives the content the flag definition (by default the one its folder assigns).</summary>
    Public Sub AssignFlagToContent(ByVal ContentId As Long, Optional ByVal FlagDefinitionId As Long = -1)
        ' -1 is the "not given" value, in which case the content's folder supplies the flag. TOP 1
        ' keeps a single flag if the folder marks more than one as default.
        If FlagDefinitionId = -1 Then
            FlagDefinitionId = EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT TOP 1 f.flag_def_id FROM folder_flag_tbl f INNER JOIN content c ON c.folder_id = f.folder_id WHERE c.content_id = @content_id AND f.is_default = 1", "@content_id", ContentId))
        End If
        ' The UPDATE writes flag_def_id on every language row of the content, since only
        ' content_id is tested.
        ExecLibrarySql("UPDATE content SET flag_def_id = @flag_def_id WHERE content_id = @content_id", "@flag_def_id", FlagDefinitionId, "@content_id", ContentId)
    End Sub

    ''' <summary>Removes the menu entries of ItemType that point at ItemId; False (no error), as the delete chain reads it.</summary>
    Protected Function DeleteMenuItemByItemID(ByVal ItemType As EkEnumeration.MenuItemType, ByVal ItemId As Long) As Boolean
        ' The enum is cast to Integer for the parameter. Every menu entry of that type naming
        ' ItemId is removed, in any menu.
        ExecLibrarySql("DELETE FROM menu_to_item_tbl WHERE item_type = @item_type AND item_id = @item_id", "@item_type", CInt(ItemType), "@item_id", ItemId)
        Return False
    End Function

    ''' <summary>The URL of a content item's quicklink, built the way QuickLinkRW builds them.</summary>
    Public Function GetQuicklink(ByVal Link As String, ByVal ContentId As Long, ByVal LanguageId As Integer, ByVal ContentType As Integer, ByVal Host As String, ByVal StagingHost As String, ByVal ProductionHost As String, ByVal IsPrivate As Boolean, ByVal AliasFileName As String) As String
        ' Fills a QuickLinkData and hands it to QuickLinkRW.BuildQuicklink, so this URL is built
        ' by the same code as the other quicklinks.
        Dim data As New QuickLinkData()
        data.Link = If(Link, "")
        data.ContentId = ContentId
        data.ContentLanguage = LanguageId
        data.ContentType = CType(ContentType, EkEnumeration.CMSContentType)
        ' An empty or Nothing Host falls back to the request's host URL. Link and the staging and
        ' production hosts become "" when Nothing, while AliasFileName passes through as given.
        data.Host = If(String.IsNullOrEmpty(Host), m_objRI.HostUrl, Host)
        data.StagingHostName = If(StagingHost, "")
        data.ProductionHostName = If(ProductionHost, "")
        data.IsPrivate = IsPrivate
        data.UrlAlias = AliasFileName
        ' The site and application paths always come from the request, never from the arguments.
        data.SitePath = m_objRI.SitePath
        data.ApplicationPath = m_objRI.ApplicationPath
        Return QuickLinkRW.BuildQuicklink(data)
    End Function

    ''' <summary>An image of the workarea's image folder, "../UI/Icons/x.png" relative to it.</summary>
    Protected Function AppendImagePathToImage(ByVal Image As String) As String
        Dim imagePath As String = If(m_objRI.AppImgPath, "")
        ' A slash is added only when the path is non-empty and lacks one. "/wa/images" and "x.png"
        ' give "/wa/images/x.png"; an empty path returns Image unchanged.
        If imagePath.Length > 0 AndAlso Not imagePath.EndsWith("/") Then imagePath &= "/"
        Return imagePath & Image
    End Function

#End Region

#Region "Content search"

    ''' <summary>
    ''' The select list of the content search readers (content c joined to content_folder_tbl cf),
    ''' ending in a space; with IncludeHtml the body and summary come too.
    ''' </summary>
    Protected Function GetContentBaseSelectStr(ByVal IncludeHtml As Boolean) As String
        ' Callers append FROM content c joined to content_folder_tbl cf themselves, so the aliases
        ' c and cf used here must match theirs.
        Dim sql As New StringBuilder("SELECT c.content_id, c.content_language, c.content_title, c.last_edit_fname, c.last_edit_lname, c.image, c.last_edit_comment, c.last_edit_date, c.date_created, c.user_id, c.folder_id, ")
        ' The folder's private_content is aliased folder_private_content so readers can tell it
        ' apart from the item's own c.private_content.
        sql.Append("c.inherit_permissions, c.inherit_permissions_from, c.content_status, c.private_content, c.published, c.content_type, cf.private_content AS folder_private_content, ")
        sql.Append("c.inherit_xml, c.inherit_xml_from, c.go_live, c.end_date, c.end_date_action")
        ' The HTML and teaser columns are read only when asked for.
        If IncludeHtml Then
            sql.Append(", c.content_html, c.content_teaser")
        End If
        ' The trailing space lets the FROM clause be appended without a separator.
        sql.Append(" "c)
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Content of ContentType in the folders of FolderIDs whose title (SearchType "ContentTitle"),
    ''' HTML ("HtmlContent") or text ("TextContent") holds SearchTerm; the staged copies when
    ''' Preview; only UserId's items unless UserId is 0. One Collection a match: ContentID,
    ''' ContentLanguage, ContentTitle, FolderID.
    ''' </summary>
    Protected Function pGetInternalContentSearch(ByVal SearchTerm As String, ByVal SearchType As String, ByVal FolderIDs As String, ByVal UserId As Long, ByVal Preview As Boolean, ByVal ContentType As EkEnumeration.CMSContentType) As Collection
        ' Preview reads the staged copies in content_edit; otherwise the published content table
        ' is read. Both tables must hold the columns named below.
        Dim table As String = If(Preview, "content_edit", "content")
        Dim column As String
        ' SearchType picks one of three fixed column names, so the caller's text is never put into
        ' the SQL. An unknown SearchType, Nothing included, searches titles.
        Select Case SearchType
            Case "HtmlContent"
                column = "content_html"
            Case "TextContent"
                column = "content_text"
            Case Else
                column = "content_title"
        End Select
        ' The term is wrapped in % when bound, so it matches anywhere in the column. The folder
        ' list is bound as one parameter and split by SplitId in the query. The user test is added
        ' only when UserId is not 0, though @user_id is bound either way.
        Dim sql As String = "SELECT content_id, content_language, content_title, folder_id FROM " & table & " WHERE " & column & " LIKE @search_term AND content_type = @content_type" &
            " AND folder_id IN (SELECT id FROM SplitId(@folder_ids, ','))" & If(UserId <> 0, " AND user_id = @user_id", "") & " ORDER BY folder_id, content_title"
        ' Each match becomes a four-key Collection. FolderIDs is passed through
        ' GetValididatedLongIntList before it is bound.
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                                   ' content_language is converted with CLng, so the key holds a
                                   ' Long like the ids.
                                   row.Add(CLng(dr("content_language")), "ContentLanguage")
                                   row.Add(EkFunctions.ReadDbString(dr("content_title")), "ContentTitle")
                                   row.Add(Convert.ToInt64(dr("folder_id")), "FolderID")
                                   Return row
                               End Function, sql, "@search_term", "%" & SearchTerm & "%", "@content_type", CInt(ContentType), "@folder_ids", GetValididatedLongIntList(If(FolderIDs, "")), "@user_id", UserId)
    End Function

#End Region

#Region "History and catalog"

    ''' <summary>
    ''' Keeps the content item being published (ContObj, the merged record: ContentID,
    ''' ContentLanguage, ContentTitle, ContentHtml, ContentTeaser, ContentStatus, FolderID, UserID,
    ''' EditorFname, EditorLname, Comment, LastEditDate, Approvers) as a new row of
    ''' content_history, written by cms_InsertIntoHistoryTbl like the save and edit rows.
    ''' </summary>
    Public Function InsertIntoHistoryTbl(ByVal ContObj As Collection) As Long
        ' The id is taken from GetTableMaxID before the insert and returned, so the caller can
        ' refer to the new history row.
        Dim historyId As Long = GetTableMaxID("content_history", 1)
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("cms_InsertIntoHistoryTbl", conn)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@history_id", SqlDbType.BigInt).Value = historyId
            ' ContentID, ContentLanguage and FolderID are converted directly, so they must be
            ' present. The text keys go through ValueOrEmpty and may be missing.
            command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(ContObj("ContentID"))
            command.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(ContObj("ContentLanguage"))
            command.Parameters.Add("@content_title", SqlDbType.NVarChar, 200).Value = ValueOrEmpty(ContObj, "ContentTitle")
            command.Parameters.Add("@content_status", SqlDbType.NVarChar, 1).Value = ValueOrEmpty(ContObj, "ContentStatus")
            ' A size of -1 makes the HTML and teaser parameters nvarchar(max).
            command.Parameters.Add("@content_html", SqlDbType.NVarChar, -1).Value = ValueOrEmpty(ContObj, "ContentHtml")
            command.Parameters.Add("@content_teaser", SqlDbType.NVarChar, -1).Value = ValueOrEmpty(ContObj, "ContentTeaser")
            command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(ContObj("FolderID"))
            command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = EkFunctions.ReadDbLong(ContObj("UserID"))
            command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar, 50).Value = ValueOrEmpty(ContObj, "EditorFname")
            command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar, 50).Value = ValueOrEmpty(ContObj, "EditorLname")
            command.Parameters.Add("@last_edit_comment", SqlDbType.NVarChar).Value = ValueOrEmpty(ContObj, "Comment")
            Dim lastEdit As Date
            ' A LastEditDate that is missing or does not parse as a date is replaced by the
            ' current UTC time.
            command.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = If(Date.TryParse(ValueOrEmpty(ContObj, "LastEditDate"), lastEdit), lastEdit, DateTime.UtcNow)
            command.Parameters.Add("@approvers", SqlDbType.NVarChar).Value = ValueOrEmpty(ContObj, "Approvers")
            conn.Open()
            command.ExecuteNonQuery()
        End Using
        Return historyId
    End Function

    ''' <summary>Publishes the catalog entry of a product that is being published (ecom_Entry_Publish).</summary>
    Protected Sub PublishEntry(ByVal EntryId As Long, ByVal UserId As Long, ByVal Comments As String, ByVal Transaction As IDbTransaction)
        ' With no transaction, this Using owns a new connection and disposes it at the end. With a
        ' transaction, conn is Nothing, which Using accepts, and the transaction's connection is
        ' used and left open.
        Using conn As SqlConnection = If(Transaction Is Nothing, New SqlConnection(m_objRI.ConnectionString), Nothing)
            Using command As New SqlCommand("ecom_Entry_Publish")
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add("@entryId", SqlDbType.BigInt).Value = EntryId
                ' @auditId is declared as an output parameter of the procedure.
                command.Parameters.Add("@auditId", SqlDbType.BigInt).Direction = ParameterDirection.Output
                command.Parameters.Add("@userId", SqlDbType.BigInt).Value = UserId
                command.Parameters.Add("@comments", SqlDbType.NVarChar, 255).Value = If(Comments, "")
                If Transaction Is Nothing Then
                    command.Connection = conn
                    conn.Open()
                Else
                    ' The command carries both the caller's connection and its transaction;
                    ' ADO.NET will not run a command without its transaction on a connection that
                    ' has a pending local transaction.
                    command.Connection = CType(Transaction.Connection, SqlConnection)
                    command.Transaction = CType(Transaction, SqlTransaction)
                End If
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

#End Region

#Region "Custom property search"

    ''' <summary>
    ''' The join that pairs content with the metadata values matching the custom search items; one
    ''' joined row a matching item, so a content row that matches them all counts as many rows as
    ''' there are items. Text items match a value holding the text (ExactMatchText: equal to it),
    ''' number and date items a value within their range. The values go into Parameters.
    ''' </summary>
    Protected Function pBuildSqlJoinForCustomSearchProperties(ByVal MetaTable As String, ByVal Items As SearchItemCustom(), ByVal Parameters As List(Of SqlParameter)) As String
        ' Any MetaTable other than "edit_meta_tbl" becomes content_meta_tbl, and the content table
        ' follows it: edit_meta_tbl joins content_edit, otherwise content is joined.
        Dim contentTable As String = If(MetaTable = "edit_meta_tbl", "content_edit", "content")
        If MetaTable <> "edit_meta_tbl" Then MetaTable = "content_meta_tbl"
        Dim conditions As New List(Of String)
        ' Nothing for Items gives 0 - 1 = -1 as the bound, so the loop does not run and the method
        ' returns "".
        For i As Integer = 0 To If(Items Is Nothing, 0, Items.Length) - 1
            Dim item As SearchItemCustom = Items(i)
            ' Each item's parameters carry its index i, so several items never share a name: item
            ' 2 uses @sic_id_2 and @sic_min_2.
            Dim id As String = "@sic_id_" & i
            Parameters.Add(New SqlParameter(id, SqlDbType.BigInt) With {.Value = item.SIC_Id})
            Dim condition As String
            Select Case item.SearchStyle
                ' All the numeric styles compare as float; a value that ISNUMERIC rejects is not
                ' matched.
                Case EkEnumeration.SearchItemStyle.searchNumeric, EkEnumeration.SearchItemStyle.searchByte, EkEnumeration.SearchItemStyle.searchDouble,
                     EkEnumeration.SearchItemStyle.searchFloat, EkEnumeration.SearchItemStyle.searchInteger, EkEnumeration.SearchItemStyle.searchLong, EkEnumeration.SearchItemStyle.searchShort
                    Parameters.Add(New SqlParameter("@sic_min_" & i, SqlDbType.Float) With {.Value = CDbl(item.SearchNumberMin)})
                    Parameters.Add(New SqlParameter("@sic_max_" & i, SqlDbType.Float) With {.Value = CDbl(item.SearchNumberMax)})
                    ' Item 0 with min 5 and max 10 becomes "(m.meta_type_id = @sic_id_0 AND
                    ' ISNUMERIC(m.meta_value) = 1 AND CAST(m.meta_value AS float) BETWEEN
                    ' @sic_min_0 AND @sic_max_0)".
                    condition = "ISNUMERIC(m.meta_value) = 1 AND CAST(m.meta_value AS float) BETWEEN @sic_min_" & i & " AND @sic_max_" & i
                Case EkEnumeration.SearchItemStyle.searchDate
                    ' A bound left at Date.MinValue becomes the edge of SQL Server's datetime
                    ' range, 1753-01-01 or 9999-12-31. An open end therefore matches every date on
                    ' that side.
                    Parameters.Add(New SqlParameter("@sic_min_" & i, SqlDbType.DateTime) With {.Value = If(item.SearchDateMin = Date.MinValue, New Date(1753, 1, 1), item.SearchDateMin)})
                    Parameters.Add(New SqlParameter("@sic_max_" & i, SqlDbType.DateTime) With {.Value = If(item.SearchDateMax = Date.MinValue, New Date(9999, 12, 31), item.SearchDateMax)})
                    condition = "ISDATE(m.meta_value) = 1 AND CAST(m.meta_value AS datetime) BETWEEN @sic_min_" & i & " AND @sic_max_" & i
                Case EkEnumeration.SearchItemStyle.ExactMatchText
                    Parameters.Add(New SqlParameter("@sic_text_" & i, SqlDbType.NVarChar) With {.Value = If(item.SearchText, "")})
                    condition = "m.meta_value = @sic_text_" & i
                Case Else
                    ' Any other style, plain text included, is a contains match: "red" is bound as
                    ' "%red%".
                    Parameters.Add(New SqlParameter("@sic_text_" & i, SqlDbType.NVarChar) With {.Value = "%" & If(item.SearchText, "") & "%"})
                    condition = "m.meta_value LIKE @sic_text_" & i
            End Select
            ' Each item's condition is tested together with its own metadata type id, so one
            ' item's range never applies to another item's values.
            conditions.Add("(m.meta_type_id = " & id & " AND " & condition & ")")
        Next
        ' With no items, no join text is returned and nothing is appended to the caller's query.
        If conditions.Count = 0 Then Return ""
        ' The conditions are joined with OR inside the ON clause, and content_id and
        ' content_language must both match the content row.
        Return " INNER JOIN " & MetaTable & " m ON m.content_id = " & contentTable & ".content_id AND m.content_language = " & contentTable & ".content_language AND (" & String.Join(" OR ", conditions) & ")"
    End Function

#End Region

#Region "Permissions, ratings, distribution, taxonomy configuration"

    ''' <summary>
    ''' Removes the permission rows of a folder (FolderID numeric: every language) or of a content
    ''' item (ContentID, in the request's language unless that is -1). False (no error), as the
    ''' delete chain reads it.
    ''' </summary>
    Public Function DeleteAllItemPermissions(ByVal PermissionObj As Collection) As Boolean
        ' When EnsureValidLanguage fails, nothing is deleted and the same False comes back.
        If Not EnsureValidLanguage() Then
            Return False
        End If
        ' A numeric FolderID selects the folder branch. Otherwise ContentID is read and must be
        ' present.
        If IsNumeric(PermissionObj("FolderID")) Then
            ExecLibrarySql("DELETE FROM permissions_tbl WHERE folder_id = @id", "@id", CLng(PermissionObj("FolderID")))
        Else
            ' @content_language = -1 switches the language test off, so a request language of -1
            ' removes the item's rows in every language.
            ExecLibrarySql("DELETE FROM permissions_tbl WHERE content_id = @id AND (@content_language = -1 OR content_language = @content_language)",
                           "@id", CLng(PermissionObj("ContentID")), "@content_language", m_objRI.ContentLanguage)
        End If
        Return False
    End Function

    ''' <summary>Removes the ratings of the content given between FromDate and ToDate.</summary>
    Public Sub PurgeContentRatings(ByVal ContentId As Long, ByVal FromDate As Date, ByVal ToDate As Date)
        ' The dates are clamped to SQL Server's datetime range: Date.MinValue becomes 1753-01-01,
        ' and Date.MaxValue (9999-12-31 23:59:59.9999999) becomes midnight of 9999-12-31. BETWEEN
        ' includes both ends.
        ExecLibrarySql("DELETE FROM content_rating_tbl WHERE content_id = @content_id AND rating_date BETWEEN @from_date AND @to_date",
                       "@content_id", ContentId, "@from_date", If(FromDate < New Date(1753, 1, 1), New Date(1753, 1, 1), FromDate), "@to_date", If(ToDate > New Date(9999, 12, 31), New Date(9999, 12, 31), ToDate))
    End Sub

    ''' <summary>Forgets which content the item was distributed from (cms_DeleteDistributionRelationship).</summary>
    Public Sub DeleteDistributionRelationship(ByVal SourceContentId As Long, ByVal LanguageId As Integer)
        ' The work is done by the stored procedure; the source id and the language are its only
        ' inputs.
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("cms_DeleteDistributionRelationship", conn)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@source_content_id", SqlDbType.BigInt).Value = SourceContentId
            command.Parameters.Add("@language_id", SqlDbType.Int).Value = LanguageId
            conn.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Sets which configurations (the comma-separated ids of ConfigList) the taxonomy is used
    ''' with, in LanguageId (-1: every language it has).
    ''' </summary>
    Public Sub UpdateTaxonomyConfig(ByVal TaxonomyId As Long, ByVal LanguageId As Integer, ByVal ConfigList As String)
        ' Deleting first makes the list a replacement. With LanguageId 1033, that language's rows
        ' are removed and ConfigList's ids are written back; with -1, every language's rows are
        ' removed.
        ExecLibrarySql("DELETE FROM taxonomy_config_tbl WHERE taxonomy_id = @taxonomy_id AND (@taxonomy_language_id = -1 OR taxonomy_language_id = @taxonomy_language_id)",
                       "@taxonomy_id", TaxonomyId, "@taxonomy_language_id", LanguageId)
        ' Empty pieces are skipped, so "3,5," adds only 3 and 5. An empty ConfigList leaves the
        ' taxonomy with no configurations in the chosen language or languages.
        For Each id As String In GetValididatedLongIntList(If(ConfigList, "")).Split(","c)
            If id.Length = 0 Then Continue For
            If LanguageId = -1 Then
                ' For -1, one row per language is written for each config id, taken as DISTINCT
                ' from taxonomy_tbl. A taxonomy in two languages gets two rows per id; one with no
                ' taxonomy_tbl rows gets none.
                ExecLibrarySql("INSERT INTO taxonomy_config_tbl (taxonomy_id, taxonomy_language_id, config_id) SELECT DISTINCT taxonomy_id, taxonomy_language_id, @config_id FROM taxonomy_tbl WHERE taxonomy_id = @taxonomy_id",
                               "@config_id", CLng(id), "@taxonomy_id", TaxonomyId)
            Else
                ExecLibrarySql("INSERT INTO taxonomy_config_tbl (taxonomy_id, taxonomy_language_id, config_id) VALUES (@taxonomy_id, @taxonomy_language_id, @config_id)",
                               "@taxonomy_id", TaxonomyId, "@taxonomy_language_id", LanguageId, "@config_id", CLng(id))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The two-argument form applies ConfigList in every language the taxonomy has.
    ''' </summary>
    Public Sub UpdateTaxonomyConfig(ByVal TaxonomyId As Long, ByVal ConfigList As String)
        UpdateTaxonomyConfig(TaxonomyId, -1, ConfigList)
    End Sub

    ''' <summary>
    ''' A LanguageId of -1 reads every language. DISTINCT counts a config assigned in several
    ''' languages once, and the ids come back sorted.
    ''' </summary>
    Public Function GetAllConfigIdListByTaxonomy(ByVal TaxonomyId As Long, ByVal LanguageId As Integer) As List(Of Integer)
        Dim ids As New List(Of Integer)
        ' The rows come back as one-key Collections from ReadLibraryRows and are unwrapped into
        ' the list.
        For Each row As Collection In ReadLibraryRows(Function(dr)
                                                          Dim r As New Collection
                                                          r.Add(CInt(dr("config_id")), "ID")
                                                          Return r
                                                      End Function, "SELECT DISTINCT config_id FROM taxonomy_config_tbl WHERE taxonomy_id = @taxonomy_id AND (@taxonomy_language_id = -1 OR taxonomy_language_id = @taxonomy_language_id) ORDER BY config_id",
                                                      "@taxonomy_id", TaxonomyId, "@taxonomy_language_id", LanguageId)
            ids.Add(CInt(row("ID")))
        Next
        Return ids
    End Function

#End Region

#Region "Library search"

    ''' <summary>
    ''' The library items in the folders of FolderIds whose title (or, when asked, file name with
    ''' SearchLink, summary with SearchTeaser) holds SearchParams("SearchTerm"), of library type
    ''' LibTypeID (0: any), owned by OwnerId (0: anyone), in ContentLanguage (-1: any), last edited
    ''' by LastEditorsLastName when one is given, and, when ContentIds lists any, linked to one of
    ''' those content items. One Collection an item: LibID, LibTitle, LibTypeID, FileName, ParentID,
    ''' ContentID, ContentLanguage, ContentType, ContentTeaser, ContentExist, Private.
    ''' </summary>
    Public Function GetInternalLibrarySearch(ByVal SearchParams As Collection, ByVal OwnerId As Long, ByVal FolderIds As String, ByVal ContentIds As String) As Collection
        ' A missing SearchTerm gives "%%", which LIKE matches against any non-NULL title.
        Dim term As String = "%" & ValueOrEmpty(SearchParams, "SearchTerm") & "%"
        ' textMatch is built only from fixed fragments and is wrapped in parentheses in the query,
        ' so its ORs do not mix with the ANDs that follow.
        Dim textMatch As String = "l.lib_title LIKE @term"
        ' Each optional flag is read only when its key exists, so a missing key means that column
        ' is not searched.
        If EkFunctions.DoesKeyExist(SearchParams, "SearchLink") AndAlso CBool(SearchParams("SearchLink")) Then textMatch &= " OR l.filename LIKE @term"
        If EkFunctions.DoesKeyExist(SearchParams, "SearchTeaser") AndAlso CBool(SearchParams("SearchTeaser")) Then textMatch &= " OR c.content_teaser LIKE @term"
        ' The validated list is computed once, so the IN test is added and bound from the same
        ' value. An empty list adds no content filter.
        Dim contentIdList As String = GetValididatedLongIntList(If(ContentIds, ""))
        ' The LEFT JOINs keep library items that have no content row or folder row; their content
        ' columns come back NULL.
        Dim sql As String = "SELECT l.lib_id, l.lib_title, l.libtype_id, l.filename, l.parent_id, l.content_id, l.content_language, c.content_type, c.content_teaser, f.private_content " &
            "FROM library l LEFT JOIN content c ON c.content_id = l.content_id AND c.content_language = l.content_language LEFT JOIN content_folder_tbl f ON f.folder_id = l.parent_id " &
            "WHERE (" & textMatch & ") AND (@libtype_id = 0 OR l.libtype_id = @libtype_id) AND (@owner_id = 0 OR l.user_id = @owner_id) " &
            "AND (@content_language = -1 OR l.content_language = @content_language OR l.content_language IS NULL) AND l.parent_id IN (SELECT id FROM SplitId(@folder_ids, ',')) " &
            "AND (@last_edit_lname = '' OR l.last_edit_lname = @last_edit_lname)" &
            If(contentIdList.Length > 0, " AND l.content_id IN (SELECT id FROM SplitId(@content_ids, ','))", "") & " ORDER BY l.parent_id, l.lib_title"
        ' Without a ContentLanguage key, the request's language is used. -1 searches every
        ' language, and items with a NULL content_language match any language.
        Dim language As Integer = If(EkFunctions.DoesKeyExist(SearchParams, "ContentLanguage"), CInt(SearchParams("ContentLanguage")), m_objRI.ContentLanguage)
        ' LibTypeID is read from SearchParams without a key test, and 0 matches any type. An empty
        ' LastEditorsLastName matches any editor.
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(CLng(dr("lib_id")), "LibID")
                                   row.Add(EkFunctions.ReadDbString(dr("lib_title")), "LibTitle")
                                   row.Add(CLng(dr("libtype_id")), "LibTypeID")
                                   row.Add(EkFunctions.ReadDbString(dr("filename")), "FileName")
                                   row.Add(EkFunctions.ReadDbLong(dr("parent_id")), "ParentID")
                                   row.Add(EkFunctions.ReadDbLong(dr("content_id")), "ContentID")
                                   row.Add(EkFunctions.ReadDbLong(dr("content_language")), "ContentLanguage")
                                   row.Add(EkFunctions.ReadDbLong(dr("content_type")), "ContentType")
                                   row.Add(EkFunctions.ReadDbString(dr("content_teaser")), "ContentTeaser")
                                   ' ContentExist is True only when the left join found a content
                                   ' row, judged by content_type being non-NULL.
                                   row.Add(Not IsDBNull(dr("content_type")), "ContentExist")
                                   row.Add(CInt(EkFunctions.ReadDbLong(dr("private_content"))), "Private")
                                   Return row
                               End Function, sql, "@term", term, "@libtype_id", EkFunctions.ReadDbLong(SearchParams("LibTypeID")), "@owner_id", OwnerId,
                               "@content_language", language, "@folder_ids", GetValididatedLongIntList(If(FolderIds, "")), "@last_edit_lname", ValueOrEmpty(SearchParams, "LastEditorsLastName"),
                               "@content_ids", contentIdList)
    End Function

#End Region

End Class
