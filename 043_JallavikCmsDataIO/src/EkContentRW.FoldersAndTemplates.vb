''' <summary>
''' Folders (content_folder_tbl), templates (templates_tbl, folder_to_template_tbl, with the
''' devices a template serves in template_device_tbl) and integrated search folders
''' (integrated_search), as EkContent's folder and template methods read and write them.
''' </summary>
Partial Public Class EkContentRW

#Region "Folders"
    ''' <summary>
    ''' Matches the name without regard to case: blog, discussionboard, discussionforum,
    ''' communityfolder, catalog and calendarfolder each give their own folder type. Any other text
    ''' gives Content, including the "folder" default that AddContentFolderv2_0 passes and the empty
    ''' string that Convert.ToString makes of Nothing.
    ''' </summary>
    Private Shared Function FolderTypeOf(ByVal name As Object) As Integer
        Select Case Convert.ToString(name).ToLowerInvariant()
            Case "blog" : Return EkEnumeration.FolderType.Blog
            Case "discussionboard" : Return EkEnumeration.FolderType.DiscussionBoard
            Case "discussionforum" : Return EkEnumeration.FolderType.DiscussionForum
            Case "communityfolder" : Return EkEnumeration.FolderType.Community
            Case "catalog" : Return EkEnumeration.FolderType.Catalog
            Case "calendarfolder" : Return EkEnumeration.FolderType.Calendar
            Case Else : Return EkEnumeration.FolderType.Content
        End Select
    End Function

    ''' <summary>
    ''' Returns the fallback only when the key is absent or its item is Nothing, so a stored DBNull
    ''' counts as present. Collection keys are matched without regard to case, which is why
    ''' "IscontentSearchable" still finds an "IsContentSearchable" entry.
    ''' </summary>
    Private Shared Function Value(ByVal folder As Collection, ByVal key As String, ByVal fallback As Object) As Object
        Return If(folder.Contains(key) AndAlso folder(key) IsNot Nothing, folder(key), fallback)
    End Function

    ''' <summary>
    ''' Adds the folder the Collection describes (FolderName, ParentID, FolderType, the inheritance
    ''' keys, ...) under a new id, which it adds to the Collection as FolderID.
    ''' </summary>
    Public Sub AddContentFolderv2_0(ByVal folder As Collection)
        ' The new row's folder_id is taken before the insert, and this same value is written back
        ' to the Collection as FolderID afterwards.
        Dim id As Long = GetTableMaxID("content_folder_tbl", 1)
        ' A missing ParentID files the folder under 0.
        Dim parentId As Long = CLng(Value(folder, "ParentID", 0L))
        ' Each inheritance source defaults to the parent, for permissions here and for every
        ' *_from key below. For example, ParentID 12 with no InheritedFrom key stores
        ' inherit_permissions_from 12, and likewise 12 for xml, sitemap, meta and the others.
        Dim inheritedFrom As Long = CLng(Value(folder, "InheritedFrom", parentId))
        ' inherit_permissions and inherit_template are always 1. private_content and
        ' approval_method are copied from the parent row. Selecting from the one-row derived table
        ' x with a LEFT JOIN inserts exactly one row even when no parent row exists, for example
        ' parent 0. In that case ISNULL makes both columns 0.
        ExecLibrarySql("INSERT INTO content_folder_tbl (folder_id, parent_id, folder_name, folder_description, folder_type, hidden, style_sheet, inherit_permissions, inherit_permissions_from, inherit_xml, inherit_xml_from, inherit_sitemap, inherit_sitemap_from, inherit_meta, inherit_meta_from, inherit_taxonomy, inherit_taxonomy_from, category_required, inherit_flag_def, inherit_flag_def_from, inherit_alias, inherit_alias_from, alias_required, is_content_searchable, inherit_content_searchable, inherit_content_searchable_from, display_settings, inherit_display_settings, inherit_display_settings_from, staginghost_domain_name, productionhost_domain_name, private_content, approval_method, inherit_template) " &
            "SELECT @id, @parent, @name, @description, @type, @hidden, @style, 1, @inherited_from, @xml, @xml_from, @sitemap, @sitemap_from, @meta, @meta_from, @taxonomy, @taxonomy_from, @category_required, @flag, @flag_from, @alias, @alias_from, @alias_required, @searchable, @searchable_inherited, @searchable_from, @display, @display_inherited, @display_from, @staging, @production, ISNULL(p.private_content, 0), ISNULL(p.approval_method, 0), 1 FROM (SELECT 1 AS one) x LEFT JOIN content_folder_tbl p ON p.folder_id = @parent",
            "@id", id, "@parent", parentId, "@name", Convert.ToString(Value(folder, "FolderName", "")), "@description", Convert.ToString(Value(folder, "FolderDescription", "")),
            "@type", FolderTypeOf(Value(folder, "FolderType", "folder")), "@hidden", CBool(Value(folder, "IsHidden", False)), "@style", Convert.ToString(Value(folder, "StyleSheet", "")),
            "@inherited_from", inheritedFrom, "@xml", CInt(Value(folder, "XmlInherited", 1)), "@xml_from", CLng(Value(folder, "XmlInheritedFrom", parentId)),
            "@sitemap", CInt(Value(folder, "SitemapPathInherit", 1)), "@sitemap_from", CLng(Value(folder, "SitemapPathInheritFrom", parentId)),
            "@meta", CInt(Value(folder, "InheritMetadata", 1)), "@meta_from", CLng(Value(folder, "InheritMetadataFrom", parentId)),
            "@taxonomy", CInt(Value(folder, "InheritTaxonomy", 1)), "@taxonomy_from", CLng(Value(folder, "InheritTaxonomyFrom", parentId)), "@category_required", CBool(Value(folder, "CategoryRequired", False)),
            "@flag", CInt(Value(folder, "InheritFlag", 1)), "@flag_from", CLng(Value(folder, "InheritFlagFrom", parentId)),
            "@alias", CInt(Value(folder, "InheritAlias", 1)), "@alias_from", CLng(Value(folder, "InheritAliasFrom", parentId)), "@alias_required", CBool(Value(folder, "AliasRequired", False)),
            "@searchable", CBool(Value(folder, "IscontentSearchable", True)), "@searchable_inherited", CBool(Value(folder, "IsContentSearchableInherited", True)), "@searchable_from", CLng(Value(folder, "IsContentSearchableInheritedFrom", parentId)),
            "@display", CInt(Value(folder, "DisplaySettings", 0)), "@display_inherited", CBool(Value(folder, "IsDisplaySettingsInherited", True)), "@display_from", CLng(Value(folder, "DisplaySettingsInheritedFrom", parentId)),
            "@staging", Convert.ToString(Value(folder, "DomainStaging", "")), "@production", Convert.ToString(Value(folder, "DomainProduction", "")))
        ' Collection.Add throws on a key that is already present, so an incoming FolderID is
        ' removed first and then replaced by the new id.
        If folder.Contains("FolderID") Then folder.Remove("FolderID")
        folder.Add(id, "FolderID")
        ' The sitemap is written only when the item is a SitemapPath array. Any other value under
        ' that key is ignored without error.
        If folder.Contains("SitemapPath") AndAlso TypeOf folder("SitemapPath") Is SitemapPath() Then
            AddFolderSitemapPath(id, CType(folder("SitemapPath"), SitemapPath()))
        End If
    End Sub

    ''' <summary>Saves the folder's name, description, style sheet and domains from the Collection (FolderID names it).</summary>
    Public Sub UpdateFolderPropertiesv2_0(ByVal folder As Collection)
        ' FolderID is required; the Collection indexer throws when the key is missing.
        Dim id As Long = CLng(folder("FolderID"))
        ' Missing keys are passed as DBNull, and ISNULL then keeps the stored column. Only the
        ' keys the caller supplies change the row. For example, a Collection holding just FolderID
        ' and FolderName renames the folder and leaves the description, style sheet, domains and
        ' flags as they were.
        ExecLibrarySql("UPDATE content_folder_tbl SET folder_name = ISNULL(@name, folder_name), folder_description = ISNULL(@description, folder_description), style_sheet = ISNULL(@style, style_sheet), staginghost_domain_name = ISNULL(@staging, staginghost_domain_name), productionhost_domain_name = ISNULL(@production, productionhost_domain_name), category_required = ISNULL(@category_required, category_required), alias_required = ISNULL(@alias_required, alias_required) WHERE folder_id = @id",
            "@id", id, "@name", Value(folder, "FolderName", DBNull.Value), "@description", Value(folder, "FolderDescription", DBNull.Value), "@style", Value(folder, "StyleSheet", DBNull.Value),
            "@staging", Value(folder, "DomainStaging", DBNull.Value), "@production", Value(folder, "DomainProduction", DBNull.Value), "@category_required", Value(folder, "CategoryRequired", DBNull.Value), "@alias_required", Value(folder, "AliasRequired", DBNull.Value))
    End Sub

    ''' <summary>Deletes the (emptied) folder with its template, sitemap and taxonomy links.</summary>
    Public Sub DeleteContentFolderv2_0(ByVal folderId As Long)
        ' Runs as one batch: template links, taxonomy links and sitemap rows first, then the
        ' folder row itself. Child folders and content rows are not touched here, so emptying the
        ' folder is the caller's precondition.
        ExecLibrarySql("DELETE FROM folder_to_template_tbl WHERE folder_id = @id; DELETE FROM folder_taxonomy_tbl WHERE folder_id = @id; DELETE FROM sitemap WHERE folderid = @id; DELETE FROM content_folder_tbl WHERE folder_id = @id", "@id", folderId)
    End Sub

    ''' <summary>The child folder of that name, as GetFolderInfov2_0 reads it; empty when there is none.</summary>
    Public Function GetChildContentFolderByNamev2_0(ByVal parentId As Long, ByVal folderName As String) As Collection
        ' Only an id above 0 counts as found. Otherwise callers get an empty Collection, never
        ' Nothing.
        Dim id As Long = GetFolderIdFromName(parentId, folderName)
        Return If(id > 0, GetFolderInfov2_0(id), New Collection)
    End Function

    ''' <summary>
    ''' The folder_id &lt;&gt; parent_id test drops a row that is its own parent, such as a root
    ''' stored with parent 0 and id 0, so a folder never lists itself. Results are ordered by id.
    ''' </summary>
    Public Function GetChildFolderList(ByVal folderId As Long) As List(Of Long)
        Return ReadList(Function(r) Num(r, "folder_id"), "SELECT folder_id FROM content_folder_tbl WHERE parent_id = @id AND folder_id <> @id ORDER BY folder_id", "@id", folderId)
    End Function

    ''' <summary>
    ''' Loads the whole child list just to test whether it is empty.
    ''' </summary>
    Public Function HasChildFolders(ByVal folderId As Long) As Boolean
        Return GetChildFolderList(folderId).Count > 0
    End Function

    ''' <summary>The content items of the folder, in every language.</summary>
    Public Function GetFolderContentList(ByVal folderId As Long) As List(Of ContentData)
        ' Gives one ContentData per language row, so an item in three languages appears three
        ' times. FolderId is set from the argument rather than read from the row.
        Return ReadList(Function(r) New ContentData With {.Id = Num(r, "content_id"), .LanguageId = CInt(Num(r, "content_language")), .Title = Text(r, "content_title"), .Type = CInt(Num(r, "content_type")), .FolderId = folderId, .Status = Text(r, "content_status")},
            "SELECT content_id, content_language, content_title, content_type, content_status FROM content WHERE folder_id = @id ORDER BY content_id", "@id", folderId)
    End Function

    ''' <summary>The folder at the path (e.g. \Site\News), 0 when none.</summary>
    Public Function GetFolderId(ByVal folderPath As String) As Long
        ' Delegates the path lookup unchanged.
        Return GetFolderIdFromPathName(folderPath)
    End Function

    ''' <summary>The folder's path of names, e.g. \Site\News\.</summary>
    Public Function GetFolderPath(ByVal folderId As Long) As String
        ' The path is built by the database function dbo.FindFolderPath; ReadDbString turns the
        ' scalar into a String.
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT dbo.FindFolderPath(@id)", "@id", folderId))
    End Function

    ''' <summary>The folder the folder takes its permissions (and subscriptions) from.</summary>
    Public Function GetFolderInheritedFrom(ByVal folderId As Long) As Long
        ' A folder that inherits reports its stored source; one that does not reports itself. For
        ' example, folder 40 inheriting from 7 gives 7, and with inherit_permissions 0 it gives
        ' 40.
        Return ScalarLong("SELECT CASE WHEN inherit_permissions = 1 THEN inherit_permissions_from ELSE folder_id END FROM content_folder_tbl WHERE folder_id = @id", "@id", folderId)
    End Function

    ''' <summary>The style sheet the folder uses (its own, else its nearest ancestor's with one).</summary>
    Public Function GetStyleSheetByFolderId(ByVal folderId As Long) As String
        ' Walks up parent_id from the folder itself, one query per level.
        Dim id As Long = folderId
        ' Stops after 101 levels, which also ends the walk if parent links ever form a loop.
        For depth As Integer = 0 To 100
            Dim row As Collection = ReadLibraryRow(AddressOf RowToCollection, "SELECT style_sheet, parent_id FROM content_folder_tbl WHERE folder_id = @id", "@id", id)
            ' A missing row, either an unknown folder or a parent that does not exist, ends the
            ' walk and returns "".
            If row.Count = 0 Then Exit For
            Dim style As String = EkFunctions.ReadDbString(row("style_sheet"))
            ' Returns the first non-empty style sheet found. At folder 0 it returns that row's
            ' value even when empty, so the root ends the search. For example, 40 (empty) goes to
            ' parent 12 ("site.css"), which returns "site.css".
            If style.Length > 0 OrElse id = 0 Then Return style
            id = EkFunctions.ReadDbLong(row("parent_id"))
        Next
        ' Reached when a row is missing or the depth limit runs out.
        Return ""
    End Function

    ''' <summary>Every folder (FolderID, ParentID, FolderName, ...) in the order asked (name or id).</summary>
    Public Function GetAllContentFolders(ByVal orderBy As String) As Collection
        ' Reads the folder rows without the smart form configurations.
        Return ReadFolders(orderBy, False)
    End Function

    ''' <summary>As GetAllContentFolders, with each folder's smart form configurations (XmlConfiguration).</summary>
    Public Function GetAllContentFoldersWithXMLInfo(ByVal orderBy As String) As Collection
        ' Adds one XmlConfiguration query per folder on top of the single folder query.
        Return ReadFolders(orderBy, True)
    End Function

    ''' <summary>
    ''' Shared by both GetAllContentFolders variants; withXml decides whether each folder also gets
    ''' its XmlConfiguration.
    ''' </summary>
    Private Function ReadFolders(ByVal orderBy As String, ByVal withXml As Boolean) As Collection
        ' Only "id", in any case, orders by folder_id; anything else, including Nothing, orders by
        ' name. Only these two fixed column names ever reach the ORDER BY text.
        Dim order As String = If(String.Equals(orderBy, "id", StringComparison.OrdinalIgnoreCase), "folder_id", "folder_name")
        ' Each folder becomes a Collection keyed FolderID, ParentID, FolderName,
        ' FolderDescription, FolderType, PrivateContent, InheritedFrom and Inherited.
        Dim folders As Collection = ReadLibraryRows(Function(r) New Collection From {{Num(r, "folder_id"), "FolderID"}, {Num(r, "parent_id"), "ParentID"}, {Text(r, "folder_name"), "FolderName"}, {Text(r, "folder_description"), "FolderDescription"}, {CInt(Num(r, "folder_type")), "FolderType"}, {Flag(r, "private_content"), "PrivateContent"}, {Num(r, "inherit_permissions_from"), "InheritedFrom"}, {Flag(r, "inherit_permissions"), "Inherited"}},
            "SELECT folder_id, parent_id, folder_name, folder_description, folder_type, private_content, inherit_permissions, inherit_permissions_from FROM content_folder_tbl ORDER BY " & order)
        ' Runs after all rows are read, calling GetXmlConfigsForFolder once per folder with its
        ' FolderID.
        If withXml Then
            For Each folder As Collection In folders
                folder.Add(GetXmlConfigsForFolder(CLng(folder("FolderID"))), "XmlConfiguration")
            Next
        End If
        Return folders
    End Function

    ''' <summary>
    ''' With a non-zero inherit the source is inheritFrom; with 0 the folder becomes its own source.
    ''' For example, (40, 1, 12) stores 12, and (40, 0, 12) stores 40.
    ''' </summary>
    Public Sub SetItemMetadataInheritance(ByVal folderId As Long, ByVal inherit As Integer, ByVal inheritFrom As Long)
        ExecLibrarySql("UPDATE content_folder_tbl SET inherit_meta = @inherit, inherit_meta_from = @from WHERE folder_id = @id", "@id", folderId, "@inherit", inherit, "@from", If(inherit <> 0, inheritFrom, folderId))
    End Sub

    ''' <summary>The folder's approval method (0 when it inherits it from parentId); true once saved.</summary>
    Public Function UpdateFolderApprovalMethod(ByVal folderId As Long, ByVal approvalMethod As Long, Optional ByVal parentId As Long = -1) As Boolean
        ' With the default parentId of -1 the given approvalMethod is saved. Any parentId of 0 or
        ' more discards it and copies that parent's stored method instead.
        If parentId >= 0 Then
            approvalMethod = ScalarLong("SELECT approval_method FROM content_folder_tbl WHERE folder_id = @parent", "@parent", parentId)
        End If
        ' True when the folder row exists and was updated.
        Return ExecLibrarySql("UPDATE content_folder_tbl SET approval_method = @method WHERE folder_id = @id", "@id", folderId, "@method", approvalMethod) > 0
    End Function

    ''' <summary>
    ''' Updates every language row of the item; true when at least one row changed.
    ''' </summary>
    Public Function UpdateContentApprovalMethod(ByVal contentId As Long, ByVal approvalMethod As Long) As Boolean
        Return ExecLibrarySql("UPDATE content SET approval_method = @method WHERE content_id = @id", "@id", contentId, "@method", approvalMethod) > 0
    End Function

    ''' <summary>The folder's preapproval group (cFolder: FolderID, UserGroupID; 0 or none removes it).</summary>
    Public Function UpdateFolderPreapproval(ByVal folder As Collection) As Boolean
        ' FolderID is required, while a missing UserGroupID is read as 0.
        Dim folderId As Long = CLng(folder("FolderID"))
        Dim groupId As Long = CLng(Value(folder, "UserGroupID", 0L))
        ' The old row is always deleted first, so a folder has at most one preapproval row from
        ' this method. A group of 0 or less simply clears it.
        ExecLibrarySql("DELETE FROM preapproval_tbl WHERE folder_id = @folder", "@folder", folderId)
        If groupId > 0 Then
            ExecLibrarySql("INSERT INTO preapproval_tbl (folder_id, usergroup_id) VALUES (@folder, @group)", "@folder", folderId, "@group", groupId)
        End If
        ' Returns True whenever both statements run without throwing.
        Return True
    End Function
#End Region

#Region "Templates"
    ''' <summary>
    ''' Maps a templates_tbl row to the Collection keys EkContent reads: TemplateID,
    ''' TemplateFileName, TemplateType, TemplateSubType, Description and TemplateName.
    ''' </summary>
    Private Shared Function TemplateRow(ByVal r As IDataRecord) As Collection
        Return New Collection From {{Num(r, "template_id"), "TemplateID"}, {Text(r, "template_filename"), "TemplateFileName"}, {CInt(Num(r, "type")), "TemplateType"}, {CInt(Num(r, "subtype")), "TemplateSubType"}, {Text(r, "description"), "Description"}, {Text(r, "template_name"), "TemplateName"}}
    End Function

    ''' <summary>
    ''' The trailing space lets WHERE or ORDER BY text be appended directly.
    ''' </summary>
    Private Const TemplateSelect As String = "SELECT template_id, template_filename, type, subtype, description, template_name FROM templates_tbl "

    ''' <summary>
    ''' Adds the template (TemplateFileName, type, SubType, Description, TemplateName, Thumbnail,
    ''' layout_id, as EkContent names them) and gives its id; without a name it is named by its file.
    ''' </summary>
    Public Function AddTemplatev2_0(ByVal template As Collection) As Long
        ' The id is taken before the insert and returned to the caller.
        Dim id As Long = GetTableMaxID("templates_tbl", 1)
        Dim file As String = Convert.ToString(Value(template, "TemplateFileName", ""))
        Dim name As String = Convert.ToString(Value(template, "TemplateName", ""))
        ' An empty or missing TemplateName stores the file name as the name. type, SubType and
        ' layout_id default to 0, and the text fields default to "".
        ExecLibrarySql("INSERT INTO templates_tbl (template_id, template_filename, type, subtype, description, template_name, thumbnail, layout_id) VALUES (@id, @file, @type, @subtype, @description, @name, @thumbnail, @layout)",
            "@id", id, "@file", file, "@type", CInt(Value(template, "type", 0)), "@subtype", CInt(Value(template, "SubType", 0)), "@description", Convert.ToString(Value(template, "Description", "")),
            "@name", If(name = "", file, name), "@thumbnail", Convert.ToString(Value(template, "Thumbnail", "")), "@layout", CLng(Value(template, "layout_id", 0)))
        Return id
    End Function

    ''' <summary>Every template, in the order asked (file name unless "id").</summary>
    Public Function GetAllTemplatesv2_0(ByVal orderBy As String) As Collection
        ' Orders like ReadFolders: "id" in any case orders by id, and anything else by file name.
        Return ReadLibraryRows(AddressOf TemplateRow, TemplateSelect & "ORDER BY " & If(String.Equals(orderBy, "id", StringComparison.OrdinalIgnoreCase), "template_id", "template_filename"))
    End Function

    ''' <summary>The template with the file name and sub type; empty when there is none.</summary>
    Public Function GetTemplateByNamev2_0(ByVal fileName As String, ByVal subType As Integer) As Collection
        ' A Nothing file name is matched as "". Type is not filtered, so if several types share
        ' the file and sub type, one of those rows is returned.
        Return ReadLibraryRow(AddressOf TemplateRow, TemplateSelect & "WHERE template_filename = @file AND subtype = @subtype", "@file", If(fileName, ""), "@subtype", subType)
    End Function

    ''' <summary>
    ''' Same as GetTemplateByNamev2_0 but also filters on type.
    ''' </summary>
    Public Function GetTemplateByNamev2_01(ByVal fileName As String, ByVal type As Short, ByVal subType As Short) As Collection
        Return ReadLibraryRow(AddressOf TemplateRow, TemplateSelect & "WHERE template_filename = @file AND type = @type AND subtype = @subtype", "@file", If(fileName, ""), "@type", type, "@subtype", subType)
    End Function

    ''' <summary>Makes the template (TemplateID) the folder's (FolderID) default.</summary>
    Public Sub LinkTemplateToFolderv2_0(ByVal template As Collection)
        ' Clears isDefault on all of the folder's links first. It then either marks the existing
        ' link or inserts a new default one, so the chosen template ends up as the folder's only
        ' default and no duplicate link is created.
        ExecLibrarySql("UPDATE folder_to_template_tbl SET isDefault = 0 WHERE folder_id = @folder; IF EXISTS (SELECT 1 FROM folder_to_template_tbl WHERE folder_id = @folder AND template_id = @template) UPDATE folder_to_template_tbl SET isDefault = 1 WHERE folder_id = @folder AND template_id = @template ELSE INSERT INTO folder_to_template_tbl (folder_id, template_id, isDefault) VALUES (@folder, @template, 1)",
            "@folder", CLng(template("FolderID")), "@template", CLng(template("TemplateID")))
    End Sub

    ''' <summary>
    ''' Removes the single folder-template link whether or not it was the default.
    ''' </summary>
    Public Sub DeleteFolderTemplatev2_0(ByVal templateId As Long, ByVal folderId As Long)
        ExecLibrarySql("DELETE FROM folder_to_template_tbl WHERE folder_id = @folder AND template_id = @template", "@folder", folderId, "@template", templateId)
    End Sub

    ''' <summary>
    ''' Sorted by sub type, then file name; TemplateName is not read into the result.
    ''' </summary>
    Public Function GetCommunityTemplate(ByVal type As EkEnumeration.TemplateType) As TemplateData()
        Return ReadList(Function(r) New TemplateData With {.Id = Num(r, "template_id"), .FileName = Text(r, "template_filename"), .Type = CType(Num(r, "type"), EkEnumeration.TemplateType), .SubType = CType(Num(r, "subtype"), EkEnumeration.TemplateSubType), .Description = Text(r, "description")},
            TemplateSelect & "WHERE type = @type ORDER BY subtype, template_filename", "@type", CInt(type)).ToArray()
    End Function
#End Region

#Region "Device templates"
    ''' <summary>
    ''' Maps a template_device_tbl row to DeviceTemplateData.
    ''' </summary>
    Private Shared Function ReadDeviceTemplate(ByVal r As IDataRecord) As DeviceTemplateData
        Return New DeviceTemplateData With {.TemplateId = Num(r, "template_id"), .DeviceId = Num(r, "device_id"), .FileName = Text(r, "template_filename"), .IsEnabled = Flag(r, "is_enabled")}
    End Function

    ''' <summary>
    ''' A Nothing file name is stored as "".
    ''' </summary>
    Public Sub AddDeviceTemplate(ByVal template As DeviceTemplateData)
        ExecLibrarySql("INSERT INTO template_device_tbl (template_id, device_id, template_filename, is_enabled) VALUES (@template, @device, @file, @enabled)", "@template", template.TemplateId, "@device", template.DeviceId, "@file", If(template.FileName, ""), "@enabled", template.IsEnabled)
    End Sub

    ''' <summary>
    ''' The row is keyed by the template and device pair. If no such row exists, nothing changes and
    ''' no row is added.
    ''' </summary>
    Public Sub UpdateDeviceTemplate(ByVal template As DeviceTemplateData)
        ExecLibrarySql("UPDATE template_device_tbl SET template_filename = @file, is_enabled = @enabled WHERE template_id = @template AND device_id = @device", "@template", template.TemplateId, "@device", template.DeviceId, "@file", If(template.FileName, ""), "@enabled", template.IsEnabled)
    End Sub

    ''' <summary>
    ''' Removes only the one template and device pair.
    ''' </summary>
    Public Sub DeleteDeviceToTemplate(ByVal templateId As Long, ByVal deviceId As Long)
        ExecLibrarySql("DELETE FROM template_device_tbl WHERE template_id = @template AND device_id = @device", "@template", templateId, "@device", deviceId)
    End Sub

    ''' <summary>
    ''' Lists the template's device rows ordered by device id.
    ''' </summary>
    Public Function GetTemplateDevicesByID(ByVal templateId As Long) As List(Of DeviceTemplateData)
        Return ReadList(AddressOf ReadDeviceTemplate, "SELECT template_id, device_id, template_filename, is_enabled FROM template_device_tbl WHERE template_id = @template ORDER BY device_id", "@template", templateId)
    End Function

    ''' <summary>Enables the template for exactly the devices of the comma list.</summary>
    Public Sub UpdateEnabledDeviceList(ByVal deviceIds As String, ByVal templateId As Long)
        ' Rewrites is_enabled on every device row of the template. For example, the list "2,5"
        ' with rows for devices 1, 2 and 5 disables 1 and enables 2 and 5. Listed devices with no
        ' row are not added.
        ExecLibrarySql("UPDATE template_device_tbl SET is_enabled = CASE WHEN device_id IN (SELECT id FROM dbo.splitid(@devices, ',')) THEN 1 ELSE 0 END WHERE template_id = @template", "@devices", If(deviceIds, ""), "@template", templateId)
    End Sub

    ''' <summary>
    ''' Counts device rows across all templates.
    ''' </summary>
    Public Function HasDeviceConfigurations() As Boolean
        Return ScalarLong("SELECT COUNT(*) FROM template_device_tbl") > 0
    End Function
#End Region

#Region "Integrated search folders"
    ''' <summary>
    ''' Maps an integrated_search row to IntegratedFolderData.
    ''' </summary>
    Private Shared Function ReadIntegratedFolder(ByVal r As IDataRecord) As IntegratedFolderData
        Return New IntegratedFolderData With {.TypeId = Num(r, "typeid"), .DirectoryName = Text(r, "directory"), .ExcludeFiles = Text(r, "extsToExclude"), .ExcludeDirs = Text(r, "dirsToExclude"), .IncludeFiles = Text(r, "extsToInclude"), .Recursive = Flag(r, "recursive"), .UserName = Text(r, "username"), .Password = Text(r, "password"), .AbsolutePath = Text(r, "absolutePath")}
    End Function

    ''' <summary>
    ''' The trailing space lets WHERE or ORDER BY text be appended.
    ''' </summary>
    Private Const IntegratedSelect As String = "SELECT typeid, directory, extsToExclude, dirsToExclude, extsToInclude, recursive, username, password, absolutePath FROM integrated_search "

    ''' <summary>
    ''' Returns every integrated search folder ordered by directory.
    ''' </summary>
    Public Function GetIntegratedFolders() As IntegratedFolderData()
        Return ReadList(AddressOf ReadIntegratedFolder, IntegratedSelect & "ORDER BY directory").ToArray()
    End Function

    ''' <summary>
    ''' Returns Nothing when no row has the type id.
    ''' </summary>
    Public Function GetIntegratedFolderByID(ByVal typeId As Long) As IntegratedFolderData
        Return ReadList(AddressOf ReadIntegratedFolder, IntegratedSelect & "WHERE typeid = @id", "@id", typeId).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Nothing in any text field is stored as "". Returns true when a row with the TypeId was
    ''' updated.
    ''' </summary>
    Public Function UpdateIntegratedFolderByID(ByVal folder As IntegratedFolderData) As Boolean
        Return ExecLibrarySql("UPDATE integrated_search SET directory = @directory, extsToExclude = @exclude, dirsToExclude = @dirs, extsToInclude = @include, recursive = @recursive, username = @user, password = @password, absolutePath = @path WHERE typeid = @id",
            "@id", folder.TypeId, "@directory", If(folder.DirectoryName, ""), "@exclude", If(folder.ExcludeFiles, ""), "@dirs", If(folder.ExcludeDirs, ""), "@include", If(folder.IncludeFiles, ""), "@recursive", folder.Recursive, "@user", If(folder.UserName, ""), "@password", If(folder.Password, ""), "@path", If(folder.AbsolutePath, "")) > 0
    End Function
#End Region

End Class

Partial Public Class EkContentRW
    ''' <summary>
    ''' Moves the content item (every language, and its library entry) to the folder; an item that
    ''' inherits permissions then inherits the new folder's. setOriginalFolder keeps the old folder
    ''' as the item's original folder.
    ''' </summary>
    Public Sub MoveContentToFolder(ByVal contentId As Long, ByVal folderId As Long, ByVal setOriginalFolder As Boolean)
        ' Both statements run in one batch. Inside the UPDATE, the CASE reads the row's folder_id
        ' before it is reassigned, so setOriginalFolder saves the old folder. Rows that inherit
        ' permissions take the new folder's effective source, the same way MoveFolder does. For
        ' example, moving into folder 40, which inherits from 7, stores 7, while a non-inheriting
        ' folder 40 stores 40. All language rows move together, and then the library entry is
        ' re-parented.
        ExecLibrarySql("UPDATE content SET original_folder_id = CASE WHEN @keep = 1 THEN folder_id ELSE original_folder_id END, folder_id = @folder, inherit_permissions_from = CASE WHEN inherit_permissions = 1 THEN (SELECT CASE WHEN f.inherit_permissions = 1 THEN f.inherit_permissions_from ELSE f.folder_id END FROM content_folder_tbl f WHERE f.folder_id = @folder) ELSE inherit_permissions_from END WHERE content_id = @id; UPDATE library SET parent_id = @folder WHERE content_id = @id",
            "@id", contentId, "@folder", folderId, "@keep", Convert.ToInt32(setOriginalFolder))
    End Sub
End Class

Partial Public Class EkContentRW
    ''' <summary>
    ''' Saves the template's file name, kind, sub kind, description, name, thumbnail and master
    ''' layout; without a name it is named by its file, as AddTemplatev2_0 names it.
    ''' </summary>
    Public Sub UpdateTemplate(ByVal template As TemplateData)
        ' A Nothing file name is saved as "".
        Dim file As String = If(template.FileName, "")
        ' A Nothing or empty TemplateName saves the file name as the name. MasterLayoutID is
        ' written to layout_id, and Type and SubType are stored as their integer values.
        ExecLibrarySql("UPDATE templates_tbl SET template_filename = @file, type = @type, subtype = @subtype, description = @description, template_name = @name, thumbnail = @thumbnail, layout_id = @layout WHERE template_id = @id",
            "@id", template.Id, "@file", file, "@type", CInt(template.Type), "@subtype", CInt(template.SubType), "@description", If(template.Description, ""),
            "@name", If(String.IsNullOrEmpty(template.TemplateName), file, template.TemplateName), "@thumbnail", If(template.Thumbnail, ""), "@layout", template.MasterLayoutID)
    End Sub
End Class
