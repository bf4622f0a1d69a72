''' <summary>
''' Moving and copying folders (content_folder_tbl), as EkContent.MoveFolder and CopyFolder call them.
''' </summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' Puts the folder under the destination. A folder that inherits permissions then inherits the
    ''' destination's; with breakInheritance it keeps its own, inheriting from itself. A folder is
    ''' never moved below itself.
    ''' </summary>
    Public Sub MoveFolder(ByVal sourceFolderId As Long, ByVal destinationFolderId As Long, ByVal breakInheritance As Boolean)
        Dim ancestor As Long = destinationFolderId
        Do
            If ancestor = sourceFolderId Then Throw New ArgumentException("A folder cannot be moved below itself.")
            If ancestor = 0 Then Exit Do
            ancestor = ScalarLong("SELECT parent_id FROM content_folder_tbl WHERE folder_id = @id", "@id", ancestor)
        Loop
        ExecLibrarySql("UPDATE content_folder_tbl SET parent_id = @destination, inherit_permissions = CASE WHEN @break = 1 THEN 0 ELSE inherit_permissions END, inherit_permissions_from = CASE WHEN @break = 1 THEN folder_id WHEN inherit_permissions = 1 THEN (SELECT CASE WHEN f.inherit_permissions = 1 THEN f.inherit_permissions_from ELSE f.folder_id END FROM content_folder_tbl f WHERE f.folder_id = @destination) ELSE inherit_permissions_from END WHERE folder_id = @source",
            "@source", sourceFolderId, "@destination", destinationFolderId, "@break", Convert.ToInt32(breakInheritance))
    End Sub

    ''' <summary>
    ''' Adds a copy of the folder's own row (not its children or items) under the destination and
    ''' returns the copy's id. The copy inherits the destination's permissions, or with
    ''' breakInheritance keeps its own.
    ''' </summary>
    Public Function CopyFolderRow(ByVal sourceFolderId As Long, ByVal destinationFolderId As Long, ByVal breakInheritance As Boolean) As Long
        Dim id As Long = GetTableMaxID("content_folder_tbl", 1)
        ExecLibrarySql("INSERT INTO content_folder_tbl (folder_id, parent_id, folder_name, folder_description, folder_type, hidden, style_sheet, inherit_permissions, inherit_permissions_from, inherit_xml, inherit_xml_from, inherit_sitemap, inherit_sitemap_from, inherit_meta, inherit_meta_from, inherit_taxonomy, inherit_taxonomy_from, category_required, inherit_flag_def, inherit_flag_def_from, inherit_alias, inherit_alias_from, alias_required, is_content_searchable, inherit_content_searchable, inherit_content_searchable_from, display_settings, inherit_display_settings, inherit_display_settings_from, staginghost_domain_name, productionhost_domain_name, private_content, approval_method, inherit_template) " &
            "SELECT @id, @destination, s.folder_name, s.folder_description, s.folder_type, s.hidden, s.style_sheet, CASE WHEN @break = 1 THEN 0 ELSE 1 END, CASE WHEN @break = 1 THEN @id WHEN d.inherit_permissions = 1 THEN d.inherit_permissions_from ELSE d.folder_id END, s.inherit_xml, s.inherit_xml_from, s.inherit_sitemap, s.inherit_sitemap_from, s.inherit_meta, s.inherit_meta_from, s.inherit_taxonomy, s.inherit_taxonomy_from, s.category_required, s.inherit_flag_def, s.inherit_flag_def_from, s.inherit_alias, s.inherit_alias_from, s.alias_required, s.is_content_searchable, s.inherit_content_searchable, s.inherit_content_searchable_from, s.display_settings, s.inherit_display_settings, s.inherit_display_settings_from, s.staginghost_domain_name, s.productionhost_domain_name, s.private_content, s.approval_method, s.inherit_template " &
            "FROM content_folder_tbl s LEFT JOIN content_folder_tbl d ON d.folder_id = @destination WHERE s.folder_id = @source",
            "@id", id, "@source", sourceFolderId, "@destination", destinationFolderId, "@break", Convert.ToInt32(breakInheritance))
        Return id
    End Function

    ''' <summary>The ids of the folder's direct child folders.</summary>
    Public Function GetChildFolderIds(ByVal folderId As Long) As List(Of Long)
        Return IdsOf("SELECT folder_id AS id FROM content_folder_tbl WHERE parent_id = @id AND folder_id <> @id", folderId)
    End Function

    ''' <summary>The ids of the content items in the folder (each id once, whatever its languages).</summary>
    Public Function GetFolderContentIds(ByVal folderId As Long) As List(Of Long)
        Return IdsOf("SELECT DISTINCT content_id AS id FROM content WHERE folder_id = @id", folderId)
    End Function

    Private Function IdsOf(ByVal sql As String, ByVal folderId As Long) As List(Of Long)
        Dim ids As New List(Of Long)
        For Each row As Collection In ReadRowCollections(sql, "@id", folderId)
            ids.Add(CLng(row("id")))
        Next
        Return ids
    End Function

End Class
