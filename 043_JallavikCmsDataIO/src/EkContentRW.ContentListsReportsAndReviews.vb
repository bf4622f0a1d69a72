Imports System.Data.SqlClient

''' <summary>
''' Content reads and writes EkContent calls: folder listings (ContentBase lists), lookups by asset,
''' summaries, metadata types (metadata_type), page-builder associations (widget_pages), catalog
''' orders (ecom_order_item_tbl), reports (content, search_phrase_tbl), the link checker's lists,
''' reply attachments (attachment_tbl) and ratings and reviews (content_rating_tbl,
''' content_statistics_tbl, content_hits_tbl).
''' </summary>
Partial Public Class EkContentRW

#Region "Folder listings"
    ''' <summary>
    ''' Turns one row of ContentBaseSelect into a ContentBase. The column names read here must stay
    ''' in step with that SELECT, and ListFolder passes this mapper to ReadList.
    ''' </summary>
    Private Function ReadContentBase(ByVal r As IDataRecord) As ContentBase
        Dim item As New ContentBase()
        item.Id = Num(r, "content_id")
        item.Language = CInt(Num(r, "content_language"))
        item.Title = Text(r, "content_title")
        item.Teaser = Text(r, "content_teaser")
        item.FolderId = Num(r, "folder_id")
        item.ContentType = CInt(Num(r, "content_type"))
        item.ContentStatus = Text(r, "content_status")
        item.IsPrivate = Flag(r, "private_content")
        item.IsInherited = Flag(r, "inherit_permissions")
        item.DateCreated = DateOf(r, "date_created")
        item.DateModified = DateOf(r, "last_edit_date")
        item.GoLiveDate = DateOf(r, "go_live")
        item.LastEditorFname = Text(r, "last_edit_fname")
        item.LastEditorLname = Text(r, "last_edit_lname")
        Return item
    End Function

    ''' <summary>
    ''' The SELECT ends in a space so that a caller can append a WHERE clause straight after
    ''' "content c".
    ''' </summary>
    Private Const ContentBaseSelect As String = "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_type, c.content_status, c.private_content, c.inherit_permissions, c.date_created, c.last_edit_date, c.go_live, c.last_edit_fname, c.last_edit_lname, c.content_subtype FROM content c "

    ''' <summary>
    ''' A folder's content (of a type, or of every type but forms when none is named), in the
    ''' order asked, a page of pageSize (totalPages gets the page count).
    ''' </summary>
    Private Function ListFolder(ByVal folderId As Long, ByVal orderBy As String, ByVal direction As String, ByVal contentType As Integer, ByVal isContentType As Boolean, ByVal subType As Integer, ByVal archived As Boolean, ByVal page As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer) As EkContentCol
        ' Only these fixed column names ever enter the ORDER BY text. orderBy is matched against
        ' known spellings, ignoring case, and anything else (Nothing or "" included) sorts by
        ' title. For example, "LastModified" becomes "c.last_edit_date".
        Dim order As String
        Select Case If(orderBy, "").ToLowerInvariant()
            Case "id" : order = "c.content_id"
            Case "datecreated", "date_created" : order = "c.date_created"
            Case "datemodified", "last_edit_date", "lastmodified" : order = "c.last_edit_date"
            Case "golive", "go_live" : order = "c.go_live"
            Case Else : order = "c.content_title"
        End Select
        ' Any direction other than "desc" (in any case) keeps the ascending default, so "asc", ""
        ' and Nothing all sort ascending.
        If String.Equals(direction, "desc", StringComparison.OrdinalIgnoreCase) Then order &= " DESC"
        ' The whole folder is read here and paged in memory below. With isContentType False every
        ' type but 2 is kept, and with it True only contentType is kept. A contentType equal to
        ' AllTypes matches every type, whatever isContentType says. A subType of -1 skips the
        ' subtype test. archived True keeps only the type codes 3, 4, 1101 and 1103; archived
        ' False keeps every other type.
        Dim items As List(Of ContentBase) = ReadList(AddressOf ReadContentBase, ContentBaseSelect &
            "WHERE c.folder_id = @folder AND c.content_language = @language AND (@typed = 0 AND c.content_type <> 2 OR @typed = 1 AND c.content_type = @type OR @type = @all) AND (@subtype = -1 OR c.content_subtype = @subtype) AND ((@archived = 1 AND c.content_type IN (3, 4, 1101, 1103)) OR (@archived = 0 AND c.content_type NOT IN (3, 4, 1101, 1103))) ORDER BY " & order,
            "@folder", folderId, "@language", m_objRI.ContentLanguage, "@typed", Convert.ToInt32(isContentType), "@type", contentType, "@all", CInt(EkEnumeration.CMSContentType.AllTypes), "@subtype", subType, "@archived", Convert.ToInt32(archived))
        ' A pageSize of 0 or less makes the whole list one page. With no items it becomes 1, so
        ' the division below never divides by zero.
        If pageSize <= 0 Then pageSize = Math.Max(1, items.Count)
        ' Example: 23 items with pageSize 10 give Ceiling(2.3) = 3 pages. An empty folder still
        ' reports 1 page.
        totalPages = CInt(Math.Max(1, Math.Ceiling(items.Count / pageSize)))
        Dim result As New EkContentCol()
        ' page is 1-based, and anything below 1 is read as page 1. Page 3 of size 10 skips 20
        ' items and takes up to 10, so a page past the end yields an empty collection.
        For Each item As ContentBase In items.Skip(Math.Max(0, page - 1) * pageSize).Take(pageSize)
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Lists the folder's non-archived content in ascending order, with no subtype filter, on a
    ''' single page. The 0 pageSize makes ListFolder return every item and set totalPages to 1, so
    ''' any currentPage above 1 yields an empty collection.
    ''' </summary>
    Public Function GetAllChildContentInfov4_7(ByVal folderId As Long, ByVal orderBy As String, ByVal contentType As Integer, ByVal isContentType As Boolean, ByVal currentPage As Integer, ByRef totalPages As Integer) As EkContentCol
        Return ListFolder(folderId, orderBy, "asc", contentType, isContentType, -1, False, currentPage, 0, totalPages)
    End Function

    Public Function GetAllChildContentInfov5_0(ByVal folderId As Long, ByVal orderBy As String, ByVal orderByDirection As String, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByVal contentType As Integer, ByVal isContentType As Boolean, ByVal subType As Integer, ByRef count As Integer, ByVal includePrimaryAlias As Boolean) As EkContentCol
        Dim result As EkContentCol = ListFolder(folderId, orderBy, orderByDirection, contentType, isContentType, subType, False, currentPage, pageSize, totalPages)
        ' count gets the number of items on the returned page, not the folder's total.
        count = result.Count
        Return result
    End Function

    ''' <summary>
    ''' Gives the same listing as GetAllChildContentInfov5_0, but keeps only the archive type codes.
    ''' The parameter order differs from that method: orderByDirection comes last.
    ''' </summary>
    Public Function GetAllChildArchiveContentInfov5_0(ByVal folderId As Long, ByVal orderBy As String, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByVal contentType As Integer, ByVal isContentType As Boolean, ByVal subType As Integer, ByVal orderByDirection As String) As EkContentCol
        Return ListFolder(folderId, orderBy, orderByDirection, contentType, isContentType, subType, True, currentPage, pageSize, totalPages)
    End Function

    ''' <summary>Every content item of the request's language (ContentID, ContentTitle, FolderID, ContentType, ContentStatus, ...).</summary>
    Public Function GetAllContentInfo(ByVal orderBy As String) As Collection
        ' orderBy "id" (any case) sorts by content id; anything else sorts by title. Each row
        ' becomes a ContentRow Collection, so the nine columns selected here are exactly the ones
        ' ContentRow reads.
        Return ReadLibraryRows(AddressOf ContentRow, "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_type, c.content_status, c.last_edit_date, c.date_created FROM content c WHERE c.content_language = @language ORDER BY " & If(String.Equals(orderBy, "id", StringComparison.OrdinalIgnoreCase), "c.content_id", "c.content_title"), "@language", m_objRI.ContentLanguage)
    End Function

    ''' <summary>
    ''' Shared row mapper for the Collection-returning content queries in this class, so any query
    ''' given to it must select all nine columns it reads. Each initializer pair calls
    ''' Collection.Add(item, key): the value comes first and the key second. Lookups such as
    ''' row("ContentID") go by key, and VB Collection keys ignore case.
    ''' </summary>
    Private Shared Function ContentRow(ByVal r As IDataRecord) As Collection
        Return New Collection From {{Num(r, "content_id"), "ContentID"}, {CInt(Num(r, "content_language")), "ContentLanguage"}, {Text(r, "content_title"), "ContentTitle"}, {Text(r, "content_teaser"), "ContentTeaser"}, {Num(r, "folder_id"), "FolderID"}, {CInt(Num(r, "content_type")), "ContentType"}, {Text(r, "content_status"), "ContentStatus"}, {DateOf(r, "last_edit_date"), "LastEditDate"}, {DateOf(r, "date_created"), "DateCreated"}}
    End Function

    ''' <summary>Runs a content query (it must select content rows) and gives the items it finds.</summary>
    Public Function ExecSqlReturnContentData(ByVal sql As String) As ContentData()
        ' sql runs as given, with no parameters. content_html is optional: when the query leaves
        ' it out, Html is "", so a query of the five other columns also works.
        Return ReadList(Function(r) New ContentData With {.Id = Num(r, "content_id"), .LanguageId = CInt(Num(r, "content_language")), .Title = Text(r, "content_title"), .FolderId = Num(r, "folder_id"), .Type = CInt(Num(r, "content_type")), .Html = If(HasColumn(r, "content_html"), Text(r, "content_html"), "")}, sql).ToArray()
    End Function
#End Region

#Region "Content items"
    Public Function GetContentList(ByVal criteria As Criteria(Of ContentProperty), ByVal folderRecursive As Boolean, ByVal filterNonReadableContent As Boolean) As List(Of ContentData)
        ' Hands off to the general overload, naming "content" as the table together with the
        ' content column map.
        Return GetContentList(criteria, folderRecursive, filterNonReadableContent, "content", GetContentColumnMap())
    End Function

    ''' <summary>The content item holding the asset, 0 when none.</summary>
    Public Function GetContentIDFromAssetID(ByVal assetId As String) As Long
        ' Nothing is sent as "", so the query still runs with a string parameter.
        Return ScalarLong("SELECT TOP 1 content_id FROM content WHERE asset_id = @asset", "@asset", If(assetId, ""))
    End Function

    Public Function GetContentIDForAssetID(ByVal assetId As String) As Long
        ' Returns the same result as GetContentIDFromAssetID.
        Return GetContentIDFromAssetID(assetId)
    End Function

    ''' <summary>The file name of the asset's current version, "" when none.</summary>
    Public Function GetAssetFileName(ByVal assetId As String) As String
        ' Ordering by asset_version descending makes TOP 1 the handle of the highest version.
        ' ReadDbString turns the scalar into a string.
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT TOP 1 handle FROM assetdatatable WHERE asset_id = @asset ORDER BY asset_version DESC", "@asset", If(assetId, "")))
    End Function

    ''' <summary>Whether another asset of the folder already has the handle (file name).</summary>
    Public Function DoesContentHandleExistinFolder(ByVal folderId As Long, ByVal handle As String, ByVal assetId As String) As Boolean
        ' The asset's own row is left out by c.asset_id <> @asset. Keeping an asset's current
        ' handle is therefore not reported as a clash; only other assets in the same folder count.
        Return ScalarLong("SELECT COUNT(*) FROM content c INNER JOIN assetdatatable a ON a.asset_id = c.asset_id WHERE c.folder_id = @folder AND a.handle = @handle AND c.asset_id <> @asset", "@folder", folderId, "@handle", If(handle, ""), "@asset", If(assetId, "")) > 0
    End Function

    ''' <summary>Stores a new file name for the asset; true when it changed a row.</summary>
    Public Function UpdateDocumentMetadata(ByVal assetId As String, ByVal fileName As String) As Boolean
        ' The WHERE clause names only the asset, so every version row of that asset in
        ' assetdatatable gets the new handle, and the count of changed rows can exceed 1.
        Return ExecLibrarySql("UPDATE assetdatatable SET handle = @file WHERE asset_id = @asset", "@asset", If(assetId, ""), "@file", If(fileName, "")) > 0
    End Function

    ''' <summary>The summary of the content in the request's language: ContentID, ContentTitle, ContentTeaser, FolderID, ContentStatus.</summary>
    Public Function GetSummaryToEdit(ByVal contentId As Long) As Collection
        ' Returns one ContentRow Collection for the id in the request's language. It carries all
        ' nine keys, more than the summary lists.
        Return ReadLibraryRow(AddressOf ContentRow, "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_type, c.content_status, c.last_edit_date, c.date_created FROM content c WHERE c.content_id = @id AND c.content_language = @language", "@id", contentId, "@language", m_objRI.ContentLanguage)
    End Function

    ''' <summary>Saves the summary (ContentTitle, ContentTeaser) of the checked-out content (ContentID).</summary>
    Public Function UpdateSummary(ByVal summary As Collection) As Boolean
        ' ContentID, ContentTitle and ContentTeaser must all be keys of summary, since a VB
        ' Collection throws on an unknown key. A Nothing title or teaser converts to "". The row
        ' changed is the one in the request's language, and last_edit_date is stamped with the
        ' database's UTC time.
        Return ExecLibrarySql("UPDATE content SET content_title = @title, content_teaser = @teaser, last_edit_date = GETUTCDATE() WHERE content_id = @id AND content_language = @language",
            "@id", CLng(summary("ContentID")), "@language", m_objRI.ContentLanguage, "@title", Convert.ToString(summary("ContentTitle")), "@teaser", Convert.ToString(summary("ContentTeaser"))) > 0
    End Function

    Public Sub UpdateContentText(ByVal html As String, ByVal contentId As Long, ByVal languageId As Integer)
        ' Stores a text-only copy: RemoveHTML runs on the markup (Nothing counts as "") before it
        ' reaches content_text. The row is picked by the language passed in, not the request's
        ' language.
        ExecLibrarySql("UPDATE content SET content_text = @text WHERE content_id = @id AND content_language = @language", "@id", contentId, "@language", languageId, "@text", EkFunctions.RemoveHTML(If(html, "")))
    End Sub

    ''' <summary>Makes the new content item (already added) a copy of the form's definition and settings.</summary>
    Public Sub CloneForm(ByVal contentId As Long, ByVal newContentId As Long)
        ' INSERT ... SELECT has no language filter, so it copies one form_tbl row per language the
        ' source form has, each under the new id. When the source has no form_tbl row, nothing is
        ' inserted.
        ExecLibrarySql("INSERT INTO form_tbl (form_id, form_title, form_description, form_mail_to, form_mail_from, form_mail_cc, form_mail_subject, form_mail_preamble, form_data_saved, form_mail_as_html, form_autofill, content_language) SELECT @new, form_title, form_description, form_mail_to, form_mail_from, form_mail_cc, form_mail_subject, form_mail_preamble, form_data_saved, form_mail_as_html, form_autofill, content_language FROM form_tbl WHERE form_id = @id", "@id", contentId, "@new", newContentId)
    End Sub

    ''' <summary>The smart form configuration's type (0 when there is none).</summary>
    Public Function GetXMLConfigType(ByVal xmlConfigId As Long) As EkEnumeration.XmlConfigType
        ' The scalar is cast straight to the enumeration, so a missing configuration gives the
        ' member with value 0.
        Return CType(ScalarLong("SELECT TOP 1 config_type FROM xml_collection_tbl WHERE xml_collection_id = @id", "@id", xmlConfigId), EkEnumeration.XmlConfigType)
    End Function

    ''' <summary>The page-builder pages that hold the content, keyed pageId_language, valued with the page's path.</summary>
    Public Function GetAssociatedPages(ByVal contentId As Long, ByVal languageId As Long) As Hashtable
        Dim pages As New Hashtable
        ' DISTINCT makes each page-language pair appear once. The inner join to library leaves out
        ' pages that have no library row.
        For Each row As Collection In ReadRowCollections("SELECT DISTINCT w.page_id, w.content_language, l.filename FROM widget_pages w INNER JOIN library l ON l.content_id = w.page_id AND l.content_language = w.content_language WHERE w.content_id = @id AND w.content_language = @language", "@id", contentId, "@language", languageId)
            ' Key example: page 57 in language 1033 gives "57_1033". Assigning through the indexer
            ' overwrites a repeated key instead of throwing.
            pages(row("page_id").ToString() & "_" & row("content_language").ToString()) = Convert.ToString(row("filename"))
        Next
        Return pages
    End Function

    ''' <summary>How many orders hold the catalog entry.</summary>
    Public Function IsOrdered(ByVal entryId As Long) As Long
        ' Counts order-item rows for the entry, so one order listing the entry on two lines adds
        ' 2.
        Return ScalarLong("SELECT COUNT(*) FROM ecom_order_item_tbl WHERE entry_id = @id", "@id", entryId)
    End Function

    ''' <summary>In how many languages the catalog entry exists.</summary>
    Public Function GetEntryLanguageCount(ByVal entryId As Long) As Integer
        ' Counts the distinct languages among content rows with this id. An entry with rows in two
        ' languages gives 2, and an unknown id gives 0.
        Return CInt(ScalarLong("SELECT COUNT(DISTINCT content_language) FROM content WHERE content_id = @id", "@id", entryId))
    End Function

    ''' <summary>Takes an expired catalog entry off sale.</summary>
    Public Sub SetProductAsArchive(ByVal entryId As Long)
        ' Only entry_is_archived is set; the content rows are left as they are.
        ExecLibrarySql("UPDATE catalog_entry_tbl SET entry_is_archived = 1 WHERE entry_id = @id", "@id", entryId)
    End Sub

    ''' <summary>Asks the scheduler to run the schedule of the named kind again now.</summary>
    Public Sub RefreshSchedule(ByVal scheduleType As String)
        ' Moves next_run of every schedule of that type to the database's current UTC time. An
        ' unknown type changes no row.
        ExecLibrarySql("UPDATE schedule_tbl SET next_run = GETUTCDATE() WHERE schedule_type = @type", "@type", If(scheduleType, ""))
    End Sub

    ''' <summary>The forms (of the folders listed) whose title (or column) holds the text, as content rows.</summary>
    Public Function QueryFormSearch(ByVal searchText As String, ByVal columnName As String, ByVal folderIds As String, ByVal ownerId As Long, ByVal staged As Boolean) As Collection
        ' staged reads content_edit instead of content, and only this Boolean picks the table
        ' name. folderIds is a comma-separated list split by dbo.splitid, and an ownerId of 0 or
        ' less allows any owner. Wrapping the text in % makes it match anywhere in the title, so
        ' an empty text matches every title. Type 2 limits the results to forms.
        Return ReadLibraryRows(AddressOf ContentRow, "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_type, c.content_status, c.last_edit_date, c.date_created FROM " & If(staged, "content_edit", "content") & " c WHERE c.content_type = 2 AND c.content_language = @language AND c.folder_id IN (SELECT id FROM dbo.splitid(@folders, ',')) AND (@owner <= 0 OR c.user_id = @owner) AND c.content_title LIKE @text ORDER BY c.content_title",
            "@language", m_objRI.ContentLanguage, "@folders", If(folderIds, ""), "@owner", ownerId, "@text", "%" & If(searchText, "") & "%")
    End Function
#End Region

#Region "Metadata types"
    ''' <summary>
    ''' Maps one metadata_type row for GetContentMetadataTypes.
    ''' </summary>
    Private Shared Function ReadMetaType(ByVal r As IDataRecord) As ContentMetaData
        Return New ContentMetaData With {.TypeId = Num(r, "meta_type_id"), .TypeName = Text(r, "meta_name"), .Language = CInt(Num(r, "meta_language")), .Required = Flag(r, "meta_required")}
    End Function

    Public Function GetContentMetadataTypes(ByVal orderBy As String, ByVal folderId As Long) As ContentMetaData()
        ' folderId 0 lists every type of the request's language. Any other folder lists only the
        ' types linked to it in custom_field_folder_tbl. orderBy "id" sorts by type id; anything
        ' else sorts by name.
        Return ReadList(AddressOf ReadMetaType, "SELECT meta_type_id, meta_name, meta_language, meta_required FROM metadata_type WHERE meta_language = @language AND (@folder = 0 OR meta_type_id IN (SELECT custom_field_id FROM custom_field_folder_tbl WHERE folder_id = @folder)) ORDER BY " & If(String.Equals(orderBy, "id", StringComparison.OrdinalIgnoreCase), "meta_type_id", "meta_name"), "@language", m_objRI.ContentLanguage, "@folder", folderId).ToArray()
    End Function

    ''' <summary>
    ''' Maps the Collection keys that AddMetadataType and UpdateMetadataTypeByID accept to
    ''' metadata_type columns. Only keys present in a Collection are written. Column names come from
    ''' this table alone, so adding a pair here is how both methods learn a new column.
    ''' </summary>
    Private Shared ReadOnly MetaColumns As New Dictionary(Of String, String) From {
        {"MetaTypeName", "meta_name"}, {"MetaTagType", "meta_tag_type"}, {"MetaNameTitle", "meta_name_title"}, {"MetaDisplay", "meta_display"}, {"MetaRequired", "meta_required"},
        {"MetaEditable", "meta_editable"}, {"MetaDefault", "meta_default"}, {"MetaSeparator", "meta_separator"}, {"MetaCaseSensitive", "meta_case_sensitive"}, {"MetaRemoveDuplicates", "meta_remove_dup"},
        {"MetaSelectableText", "meta_selectable_text"}, {"SelectableOnly", "selectable_only"}, {"AllowMulti", "allow_multi"}, {"MetaAllowSearch", "meta_allow_search"}, {"ObjectType", "object_type"}}

    ''' <summary>Adds the metadata type the Collection describes (MetaTypeName, MetaLanguage, MetaTagType, ...) and gives its id.</summary>
    Public Function AddMetadataType(ByVal data As Collection, ByVal transaction As System.Data.Common.DbTransaction) As Long
        ' The new id comes from GetTableMaxID and is returned to the caller after the insert.
        Dim id As Long = GetTableMaxID("metadata_type", 1)
        Dim columns As New List(Of String) From {"meta_type_id", "meta_language"}
        ' parameters is a flat list of name, value pairs. meta_language takes MetaLanguage when
        ' the Collection has it, and otherwise the request's language.
        Dim parameters As New List(Of Object) From {"@meta_type_id", id, "@meta_language", If(data.Contains("MetaLanguage"), data("MetaLanguage"), m_objRI.ContentLanguage)}
        For Each pair In MetaColumns.Where(Function(p) data.Contains(p.Key))
            columns.Add(pair.Value)
            ' A Nothing value is sent as DBNull.Value, so the column stores NULL.
            parameters.AddRange({"@" & pair.Value, If(data(pair.Key), DBNull.Value)})
        Next
        ' The column list and the parameter names come from the same list, so they stay aligned.
        ' For example, MetaTypeName and MetaRequired give "INSERT INTO metadata_type
        ' (meta_type_id, meta_language, meta_name, meta_required) VALUES (@meta_type_id,
        ' @meta_language, @meta_name, @meta_required)".
        ExecLibrarySql("INSERT INTO metadata_type (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", columns.Select(Function(c) "@" & c)) & ")", parameters.ToArray())
        Return id
    End Function

    ''' <summary>Saves the values the Collection carries over the metadata type MetaTypeID in MetaLanguage.</summary>
    Public Function UpdateMetadataTypeByID(ByVal data As Collection, ByVal transaction As System.Data.Common.DbTransaction) As Boolean
        Dim sets As New List(Of String)
        ' MetaTypeID must be present, because the lookup throws on a missing key. Together with
        ' the language, it picks the single row to change.
        Dim parameters As New List(Of Object) From {"@id", CLng(data("MetaTypeID")), "@language", If(data.Contains("MetaLanguage"), data("MetaLanguage"), m_objRI.ContentLanguage)}
        For Each pair In MetaColumns.Where(Function(p) data.Contains(p.Key))
            ' Each present key adds "column = @column". MetaTypeID and MetaLanguage are not in
            ' MetaColumns, so they only identify the row and are never changed.
            sets.Add(pair.Value & " = @" & pair.Value)
            parameters.AddRange({"@" & pair.Value, If(data(pair.Key), DBNull.Value)})
        Next
        ' With no recognised keys there is nothing to SET, so the method returns False without
        ' reaching the database.
        If sets.Count = 0 Then Return False
        ' Returns True only when a row exists for that id and language.
        Return ExecLibrarySql("UPDATE metadata_type SET " & String.Join(", ", sets) & " WHERE meta_type_id = @id AND meta_language = @language", parameters.ToArray()) > 0
    End Function
#End Region

#Region "Reply attachments"
    Public Sub UpdateFileAttachments(ByVal replyId As Long, ByVal files As FileAttachment())
        ' Replaces the reply's attachments as a whole: every old row is deleted first, then each
        ' file is inserted. Passing Nothing or an empty array therefore just removes them all.
        ExecLibrarySql("DELETE FROM attachment_tbl WHERE reply_id = @reply", "@reply", replyId)
        For Each file As FileAttachment In If(files, New FileAttachment() {})
            ' GetTableMaxID is asked once per file, after the previous insert has run. A Nothing
            ' name, path or MIME type is stored as "".
            ExecLibrarySql("INSERT INTO attachment_tbl (attachment_id, reply_id, file_name, file_path, file_size, mime_type) VALUES (@id, @reply, @name, @path, @size, @mime)", "@id", GetTableMaxID("attachment_tbl", 1), "@reply", replyId, "@name", If(file.Filename, ""), "@path", If(file.Filepath, ""), "@size", file.FileSize, "@mime", If(file.MimeType, ""))
        Next
    End Sub

    Public Function GetFileAttachments(ByVal replyId As Long) As FileAttachment()
        Return ReadList(Function(r)
                            ' ReplyID comes from the argument rather than the row, and DoesExist
                            ' is set True for every row read. The id goes through SetID, and rows
                            ' come in attachment_id order.
                            Dim file As New FileAttachment With {.ReplyID = replyId, .Filename = Text(r, "file_name"), .Filepath = Text(r, "file_path"), .FileSize = CInt(Num(r, "file_size")), .MimeType = Text(r, "mime_type"), .DoesExist = True}
                            file.SetID(Num(r, "attachment_id"))
                            Return file
                        End Function, "SELECT attachment_id, file_name, file_path, file_size, mime_type FROM attachment_tbl WHERE reply_id = @reply ORDER BY attachment_id", "@reply", replyId).ToArray()
    End Function
#End Region

#Region "Reports and the link checker"
    ''' <summary>The content of a state (checkedout, submitted, published, expiredcontent, ...) filtered by user or folder, one page of it.</summary>
    Public Function GetContentReportsInfo(ByVal orderBy As String, ByVal stateWanted As String, ByVal filterType As String, ByVal filterId As Long, ByVal paging As PagingInfo, ByVal contentType As EkEnumeration.CMSContentType, ByVal hasContentType As Boolean) As Collection
        Dim states As String
        ' states becomes a comma-separated list of status letters, which STRING_SPLIT turns into
        ' rows for the IN test.
        Select Case If(stateWanted, "").ToLowerInvariant()
            Case "checkedout" : states = "O"
            Case "checkedin" : states = "I"
            Case "submitted" : states = "S"
            Case "pending" : states = "P"
            Case "published" : states = "A"
            ' Unknown names, "expiredcontent" among them, take all six status letters.
            Case Else : states = "A,I,O,S,P,M"
        End Select
        ' hasContentType False skips the type test, and filterId 0 skips the user or folder test.
        ' Otherwise, filterType "user" (in any case, since it is lowered below) compares user_id,
        ' and every other value compares folder_id.
        Dim where As String = "WHERE c.content_language = @language AND c.content_status IN (SELECT value FROM STRING_SPLIT(@states, ',')) AND (@typed = 0 OR c.content_type = @type) AND (@filter = 0 OR (@by = 'user' AND c.user_id = @filter) OR (@by <> 'user' AND c.folder_id = @filter))"
        ' expiredcontent adds an "end_date before now" test on top of the all-status list.
        If String.Equals(stateWanted, "expiredcontent", StringComparison.OrdinalIgnoreCase) Then where &= " AND c.end_date < GETUTCDATE()"
        ' orderBy "date" lists the newest edit first; anything else sorts by title.
        Dim rows As Collection = ReadLibraryRows(AddressOf ContentRow, "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_type, c.content_status, c.last_edit_date, c.date_created FROM content c " & where & " ORDER BY " & If(String.Equals(orderBy, "date", StringComparison.OrdinalIgnoreCase), "c.last_edit_date DESC", "c.content_title"),
            "@language", m_objRI.ContentLanguage, "@states", states, "@typed", Convert.ToInt32(hasContentType), "@type", CInt(contentType), "@filter", filterId, "@by", If(filterType, "").ToLowerInvariant())
        ' Without paging, or with RecordsPerPage of 0 or less, every row is returned and
        ' TotalRecords is left untouched.
        If paging Is Nothing OrElse paging.RecordsPerPage <= 0 Then Return rows
        paging.TotalRecords = rows.Count
        Dim page As New Collection
        ' Collection indexes start at 1. Example: with 25 rows at 10 per page, CurrentPage 3 runs
        ' i from 21 to 25. CurrentPage 4 starts at 31, above the end of 25, so the loop never runs
        ' and the page is empty. A CurrentPage below 1 acts as 1.
        For i As Integer = (Math.Max(1, paging.CurrentPage) - 1) * paging.RecordsPerPage + 1 To Math.Min(rows.Count, Math.Max(1, paging.CurrentPage) * paging.RecordsPerPage)
            page.Add(rows(i))
        Next
        Return page
    End Function

    ''' <summary>The content edited between the dates (in the folder and, when asked, its subfolders), less the users listed.</summary>
    Public Function GetSiteActivityReport(ByVal startDate As String, ByVal endDate As String, ByVal folderId As String, ByVal subFolders As Boolean, ByVal contentType As String, ByVal excludedUserIds As String, ByVal rootFolder As Long) As Collection
        ' With subFolders, the folder id is parsed with Val (a non-number gives 0) and expanded
        ' into a list by GetAllSubFolderIds. Otherwise the string passed in is used as the list as
        ' it is.
        Dim folders As String = If(subFolders, GetAllSubFolderIds(CLng(Val(folderId)), ""), folderId)
        ' An empty start becomes Date.MinValue.AddYears(1800), the first of January 1801, and an
        ' empty end becomes Date.MaxValue. A given string goes through CDate, so it must parse as
        ' a date. Empty folder or type strings skip those filters, and users listed in
        ' excludedUserIds are left out.
        Return ReadLibraryRows(AddressOf ContentRow, "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_type, c.content_status, c.last_edit_date, c.date_created FROM content c WHERE c.last_edit_date >= @start AND c.last_edit_date <= @end AND (@folders = '' OR c.folder_id IN (SELECT id FROM dbo.splitid(@folders, ','))) AND (@type = '' OR c.content_type = @type) AND c.user_id NOT IN (SELECT id FROM dbo.splitid(@users, ',')) ORDER BY c.last_edit_date DESC",
            "@start", CDate(If(String.IsNullOrEmpty(startDate), Date.MinValue.AddYears(1800), CObj(startDate))), "@end", CDate(If(String.IsNullOrEmpty(endDate), Date.MaxValue, CObj(endDate))), "@folders", If(folders, ""), "@type", If(contentType, ""), "@users", If(excludedUserIds, ""))
    End Function

    ''' <summary>The phrases searched (between StartDate and EndDate when given), most searched first: Phrase, Count.</summary>
    Public Function GetSearchPhraseReport(ByRef options As Collection) As Collection
        ' Missing options or keys fall back to the same open range as the site activity report.
        ' options is ByRef but is never replaced.
        Dim startDate As Object = If(options IsNot Nothing AndAlso options.Contains("StartDate"), options("StartDate"), CObj(Date.MinValue.AddYears(1800)))
        Dim endDate As Object = If(options IsNot Nothing AndAlso options.Contains("EndDate"), options("EndDate"), CObj(Date.MaxValue))
        ' Each row counts the stored searches of one phrase within the range, so "Count" is how
        ' many times it was searched there.
        Return ReadLibraryRows(Function(r) New Collection From {{Text(r, "phrase"), "Phrase"}, {Num(r, "phrase_count"), "Count"}}, "SELECT phrase, COUNT(*) AS phrase_count FROM search_phrase_tbl WHERE date_searched >= @start AND date_searched <= @end GROUP BY phrase ORDER BY COUNT(*) DESC", "@start", startDate, "@end", endDate)
    End Function

    ''' <summary>A page of the published content (with its HTML) the link checker goes through, by id.</summary>
    Public Function GetLinkCheckContentSince(ByVal pageSize As Integer, ByVal pageIndex As Integer) As ContentData()
        ' Pages through published content (status 'A') in content id and language order.
        ' ROW_NUMBER numbers rows from 1, and the page takes @first to @last: pageSize 50 with
        ' pageIndex 3 gives rows 101 to 150, and a pageIndex below 1 acts as 1. The left join to
        ' library rows of libtype 4 supplies the quicklink when one exists.
        Return ReadList(Function(r) New ContentData With {.Id = Num(r, "content_id"), .LanguageId = CInt(Num(r, "content_language")), .Title = Text(r, "content_title"), .FolderId = Num(r, "folder_id"), .Type = CInt(Num(r, "content_type")), .SubType = CType(Num(r, "content_subtype"), EkEnumeration.CMSContentSubtype), .Html = Text(r, "content_html"), .Quicklink = Text(r, "quicklink")},
            "SELECT content_id, content_language, content_title, folder_id, content_type, content_subtype, content_html, quicklink FROM (SELECT c.*, l.filename AS quicklink, ROW_NUMBER() OVER (ORDER BY c.content_id, c.content_language) AS row_number FROM content c LEFT JOIN library l ON l.content_id = c.content_id AND l.content_language = c.content_language AND l.libtype_id = 4 WHERE c.content_status = 'A') p WHERE row_number BETWEEN @first AND @last",
            "@first", (Math.Max(1, pageIndex) - 1) * pageSize + 1, "@last", Math.Max(1, pageIndex) * pageSize).ToArray()
    End Function

    ''' <summary>The menu items that are links (MenuID, ItemID, ItemTitle, ItemLink, ContentLanguage).</summary>
    Public Function GetLinkCheckMenuItems() As Collection
        ' Lists only menu items of item_type 5 with a non-empty link, grouped by menu and in each
        ' menu's order_loc order.
        Return ReadLibraryRows(Function(r) New Collection From {{Num(r, "mnu_id"), "MenuID"}, {Num(r, "item_id"), "ItemID"}, {Text(r, "item_title"), "ItemTitle"}, {Text(r, "item_link"), "ItemLink"}, {CInt(Num(r, "content_language")), "ContentLanguage"}},
            "SELECT mnu_id, item_id, item_title, item_link, content_language FROM menu_to_item_tbl WHERE item_type = 5 AND item_link <> '' ORDER BY mnu_id, order_loc")
    End Function

    Public Function GetContentByMetaDateInfo(ByVal keyWordName As String, ByVal keyWordValue As String, ByVal exactPhrase As Boolean, ByVal folderId As Long, ByVal recursive As Boolean, ByVal orderBy As EkEnumeration.ContentOrderBy, ByVal sortOrder As EkEnumeration.OrderByDirection, ByVal contentType As EkEnumeration.CMSContentType, ByVal getHtml As Boolean, ByVal getAnalyticsData As Boolean, ByVal languageId As Integer, ByVal enablePaging As Boolean, ByVal paging As PageRequestData, ByVal separator As String, ByVal matchAllValues As Boolean, ByRef privateExists As Boolean) As Collection
        ' recursive expands folderId into its subfolder list. Either way, the list is applied only
        ' when folderId is above 0, through @folder_filter.
        Dim folders As String = If(recursive, GetAllSubFolderIds(folderId, ""), folderId.ToString())
        ' With a separator, the value is split into several, with empty pieces dropped; without
        ' one, the whole value is a single search. For example, "red;blue" with ";" runs two
        ' queries.
        Dim values As String() = If(String.IsNullOrEmpty(separator), {If(keyWordValue, "")}, If(keyWordValue, "").Split(New String() {separator}, StringSplitOptions.RemoveEmptyEntries))
        Dim rows As New Collection
        ' seen keeps the first row of each content id, so an item matching several values appears
        ' once, at the position of its first match. Rows come grouped by value, and by title
        ' within each value.
        Dim seen As New HashSet(Of Long)
        For Each value As String In values
            ' Matches published content in the given language whose metadata of that name equals
            ' the value. When exactPhrase is False, content whose metadata contains the value
            ' anywhere also matches. A contentType equal to AllTypes skips the type test.
            For Each row As Collection In ReadLibraryRows(AddressOf ContentRow, "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_type, c.content_status, c.last_edit_date, c.date_created FROM content c INNER JOIN content_meta_tbl v ON v.content_id = c.content_id AND v.content_language = c.content_language INNER JOIN metadata_type t ON t.meta_type_id = v.meta_type_id AND t.meta_language = v.content_language WHERE t.meta_name = @name AND c.content_language = @language AND c.content_status = 'A' AND (@folder_filter = 0 OR c.folder_id IN (SELECT id FROM dbo.splitid(@folders, ','))) AND (@type = @all OR c.content_type = @type) AND (v.meta_value = @value OR (@exact = 0 AND v.meta_value LIKE @like)) ORDER BY c.content_title",
                    "@name", If(keyWordName, ""), "@language", languageId, "@folder_filter", If(folderId > 0, 1, 0), "@folders", folders, "@type", CInt(contentType), "@all", CInt(EkEnumeration.CMSContentType.AllTypes), "@value", value, "@exact", Convert.ToInt32(exactPhrase), "@like", "%" & value & "%")
                If seen.Add(CLng(row("ContentID"))) Then rows.Add(row)
            Next
        Next
        ' privateExists is set False on every call.
        privateExists = False
        ' Paging works as in GetContentReportsInfo, but uses PageSize and RecordsAffected. Without
        ' paging, every row is returned.
        If enablePaging AndAlso paging IsNot Nothing AndAlso paging.PageSize > 0 Then
            paging.RecordsAffected = rows.Count
            Dim page As New Collection
            For i As Integer = (Math.Max(1, paging.CurrentPage) - 1) * paging.PageSize + 1 To Math.Min(rows.Count, Math.Max(1, paging.CurrentPage) * paging.PageSize)
                page.Add(rows(i))
            Next
            Return page
        End If
        Return rows
    End Function
#End Region

#Region "Ratings and reviews"
    ''' <summary>
    ''' The LEFT JOINs keep a review even when its user or content row is gone; the user and title
    ''' fields then have no row to come from. The SELECT ends in a space so a WHERE clause can
    ''' follow.
    ''' </summary>
    Private Const ReviewSelect As String = "SELECT r.rating_id, r.content_id, r.content_language, r.user_id, u.user_name, u.first_name, u.last_name, u.display_name, r.visitor_id, r.rating_date, r.user_comments, r.rating, r.state, c.content_title FROM content_rating_tbl r LEFT JOIN users u ON u.user_id = r.user_id LEFT JOIN content c ON c.content_id = r.content_id AND c.content_language = r.content_language "

    Private Shared Function ReadReview(ByVal r As IDataRecord) As ContentReviewData
        ' Maps one ReviewSelect row, casting state to ContentReviewState.
        Return New ContentReviewData With {.ID = Num(r, "rating_id"), .ContentID = Num(r, "content_id"), .ContentLanguage = CInt(Num(r, "content_language")), .UserID = Num(r, "user_id"), .Username = Text(r, "user_name"), .UserFirstName = Text(r, "first_name"), .UserLastName = Text(r, "last_name"), .UserDisplayName = Text(r, "display_name"), .VisitorID = Text(r, "visitor_id"), .RatingDate = DateOf(r, "rating_date"), .UserComments = Text(r, "user_comments"), .Rating = CInt(Num(r, "rating")), .State = CType(Num(r, "state"), EkEnumeration.ContentReviewState), .ContentTitle = Text(r, "content_title")}
    End Function

    ''' <summary>Adds a rating (1-10) and gives its id; the content's statistics are counted again.</summary>
    Public Function ContentRatingAddRating(ByVal contentId As Long, ByVal visitorId As String, ByVal rating As Integer, ByVal comments As String, ByVal approved As Boolean) As Long
        Dim id As Long = GetTableMaxID("content_rating_tbl", 1)
        ' The rating is stored under the request's language and user, with the database's UTC
        ' time. approved picks Approved; otherwise the state is Pending.
        ExecLibrarySql("INSERT INTO content_rating_tbl (rating_id, content_id, content_language, user_id, visitor_id, rating_date, user_comments, rating, state) VALUES (@id, @content, @language, @user, @visitor, GETUTCDATE(), @comments, @rating, @state)",
            "@id", id, "@content", contentId, "@language", m_objRI.ContentLanguage, "@user", m_objRI.UserId, "@visitor", If(visitorId, ""), "@comments", If(comments, ""), "@rating", rating, "@state", CInt(If(approved, EkEnumeration.ContentReviewState.Approved, EkEnumeration.ContentReviewState.Pending)))
        ' The statistics are recounted after the insert, so an approved rating shows in the
        ' average at once. A pending rating leaves the average as it was.
        UpdateRatingStatistics(contentId)
        Return id
    End Function

    Private Sub UpdateRatingStatistics(ByVal contentId As Long)
        ' Rebuilds the statistics row for the content in the request's language, as a DELETE and
        ' an INSERT in one batch. The aggregate always yields one row, so content with no approved
        ' ratings gets total 0 and count 0. Example: approved ratings of 8 and 6 plus a pending 2
        ' store total 14 and count 2.
        ExecLibrarySql("DELETE FROM content_statistics_tbl WHERE content_id = @id AND content_language = @language; INSERT INTO content_statistics_tbl (content_id, content_language, rating_total, rating_count) SELECT @id, @language, ISNULL(SUM(rating), 0), COUNT(*) FROM content_rating_tbl WHERE content_id = @id AND content_language = @language AND state = @approved",
            "@id", contentId, "@language", m_objRI.ContentLanguage, "@approved", CInt(EkEnumeration.ContentReviewState.Approved))
    End Sub

    Public Function UpdateContentReview(ByVal review As ContentReviewData, ByVal original As ContentReviewData) As ContentReviewData
        ' Only the comments, rating and state change, and the row is found by review.ID alone.
        ExecLibrarySql("UPDATE content_rating_tbl SET user_comments = @comments, rating = @rating, state = @state WHERE rating_id = @id", "@id", review.ID, "@comments", If(review.UserComments, ""), "@rating", review.Rating, "@state", CInt(review.State))
        ' A change of state or rating can move the approved totals, so the statistics are rebuilt.
        ' The same review object is then returned.
        UpdateRatingStatistics(review.ContentID)
        Return review
    End Function

    Public Sub DeleteContentReview(ByVal review As ContentReviewData, ByVal updateStatistics As Boolean)
        ExecLibrarySql("DELETE FROM content_rating_tbl WHERE rating_id = @id", "@id", review.ID)
        ' updateStatistics False skips the rebuild, leaving content_statistics_tbl unchanged until
        ' a later recount.
        If updateStatistics Then UpdateRatingStatistics(review.ContentID)
    End Sub

    ''' <summary>The reviews matching each given filter (0, -1 or "" leaves it out), in the order asked, at most maxNumber when above 0.</summary>
    Public Function GetContentReview(ByVal ratingId As Long, ByVal contentId As Long, ByVal userId As Long, ByVal state As Integer, ByVal visitorId As String, ByVal orderBy As String, ByVal maxNumber As Integer) As ContentReviewData()
        ' Each filter is skipped at its neutral value: ratingId, contentId or userId 0, state -1,
        ' or visitorId "" (Nothing counts as ""). orderBy "rating" lists the highest ratings
        ' first; anything else lists the newest first.
        Dim reviews As List(Of ContentReviewData) = ReadList(AddressOf ReadReview, ReviewSelect & "WHERE (@rating = 0 OR r.rating_id = @rating) AND (@content = 0 OR r.content_id = @content) AND (@user = 0 OR r.user_id = @user) AND (@state = -1 OR r.state = @state) AND (@visitor = '' OR r.visitor_id = @visitor) ORDER BY " & If(String.Equals(orderBy, "rating", StringComparison.OrdinalIgnoreCase), "r.rating DESC", "r.rating_date DESC"),
            "@rating", ratingId, "@content", contentId, "@user", userId, "@state", state, "@visitor", If(visitorId, ""))
        ' maxNumber is applied after every match has been read. A value of 0 or less returns them
        ' all.
        Return If(maxNumber > 0, reviews.Take(maxNumber), reviews).ToArray()
    End Function

    ''' <summary>The reviews whose text holds the terms (all, or any for OrWords), of the folders and smart forms listed.</summary>
    Public Function GetContentReviews(ByVal terms() As String, ByVal searchType As EkEnumeration.SearchTypes, ByVal folderIds() As Long, ByVal smartFormIds() As Long, ByVal results As Integer, ByVal sortBy As String) As ContentReviewData()
        ' The SQL only narrows by folder and smart form, and an empty list skips each of those
        ' filters. Term matching happens in memory below, over every review read, newest first.
        Dim reviews As List(Of ContentReviewData) = ReadList(AddressOf ReadReview, ReviewSelect & "WHERE (@folders = '' OR c.folder_id IN (SELECT id FROM dbo.splitid(@folders, ','))) AND (@forms = '' OR c.xml_config_id IN (SELECT id FROM dbo.splitid(@forms, ','))) ORDER BY r.rating_date DESC",
            "@folders", String.Join(",", If(folderIds, New Long() {})), "@forms", String.Join(",", If(smartFormIds, New Long() {})))
        ' Blank terms are dropped. With none left, every review read matches.
        Dim words As String() = If(terms, New String() {}).Where(Function(w) Not String.IsNullOrWhiteSpace(w)).ToArray()
        ' Matching is a case-insensitive substring test on the comments. OrWords needs any one
        ' term; every other search type needs all of them. Example: the terms "fast" and "cheap"
        ' match "Cheap and fast" either way, but match "fast service" only under OrWords.
        Dim matches = reviews.Where(Function(review) words.Length = 0 OrElse If(searchType = EkEnumeration.SearchTypes.OrWords, words.Any(Function(w) If(review.UserComments, "").IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0), words.All(Function(w) If(review.UserComments, "").IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0)))
        ' A results value above 0 caps the count.
        Return If(results > 0, matches.Take(results), matches).ToArray()
    End Function

    ''' <summary>The content's rating count and average, and the user's (or visitor's) own rating: Count, Average, UserRating.</summary>
    Public Function GetContentStatistics(ByVal contentId As Long, ByVal userId As Object, ByVal visitorId As String) As Collection
        ' Average is the total divided by the count as a Decimal, or 0 when the count is 0. A
        ' total of 14 over a count of 2 gives 7.
        Dim row As Collection = ReadLibraryRow(Function(r) New Collection From {{Num(r, "rating_count"), "Count"}, {If(Num(r, "rating_count") > 0, Convert.ToDecimal(r("rating_total")) / Num(r, "rating_count"), 0D), "Average"}}, "SELECT rating_total, rating_count FROM content_statistics_tbl WHERE content_id = @id AND content_language = @language", "@id", contentId, "@language", m_objRI.ContentLanguage)
        ' When there is no statistics row yet, Count and Average are both 0.
        If row.Count = 0 Then row = New Collection From {{0L, "Count"}, {0D, "Average"}}
        ' userId is read through Val of its string form, so Nothing or text gives 0, and the
        ' visitor id is used instead. The newest rating by that user or visitor wins, whatever its
        ' state or language.
        row.Add(ScalarLong("SELECT TOP 1 rating FROM content_rating_tbl WHERE content_id = @id AND ((@user > 0 AND user_id = @user) OR (@user <= 0 AND visitor_id = @visitor)) ORDER BY rating_date DESC", "@id", contentId, "@user", CLng(Val(Convert.ToString(userId))), "@visitor", If(visitorId, "")), "UserRating")
        Return row
    End Function

    ''' <summary>How many ratings of each value (1-10) the content got between the dates: Rating1 ... Rating10.</summary>
    Public Function GetContentRatingStatistics(ByVal contentId As Long, ByVal startDate As Date, ByVal endDate As Date) As Collection
        Dim counts As New Collection
        ' Runs one count query per value from 1 to 10, keyed Rating1 to Rating10. BETWEEN includes
        ' both dates, and ratings outside 1 to 10 are not counted.
        For value As Integer = 1 To 10
            counts.Add(ScalarLong("SELECT COUNT(*) FROM content_rating_tbl WHERE content_id = @id AND rating = @value AND rating_date BETWEEN @start AND @end", "@id", contentId, "@value", value, "@start", startDate, "@end", endDate), "Rating" & value)
        Next
        Return counts
    End Function

    ''' <summary>The content's ratings between the dates as a table.</summary>
    Public Function GetContentRatingResults(ByVal contentId As Long, ByVal startDate As Date, ByVal endDate As Date) As DataSet
        ' The DataSet gets one table of the content's ratings in date order, covering every state
        ' and language.
        Dim data As New DataSet()
        ' Opens its own SqlConnection from the request's connection string. Fill opens and closes
        ' it, and Using disposes the command and the connection even when Fill throws.
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("SELECT rating_id, user_id, visitor_id, rating_date, rating, user_comments, state FROM content_rating_tbl WHERE content_id = @id AND rating_date BETWEEN @start AND @end ORDER BY rating_date", conn)
            command.Parameters.AddWithValue("@id", contentId)
            command.Parameters.AddWithValue("@start", startDate)
            command.Parameters.AddWithValue("@end", endDate)
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(data)
            End Using
        End Using
        Return data
    End Function

    ''' <summary>The content's views per day between the dates: each a Collection of Date and Hits.</summary>
    Public Function GetContentHitStatistics(ByVal contentId As Long, ByVal startDate As Date, ByVal endDate As Date) As Collection
        ' Groups hits by calendar day, so days without hits are absent rather than 0. BETWEEN uses
        ' endDate as given, so an end at midnight stops at the start of that day.
        Return ReadLibraryRows(Function(r) New Collection From {{DateOf(r, "hit_day"), "Date"}, {Num(r, "hits"), "Hits"}}, "SELECT CAST(hit_date AS date) AS hit_day, COUNT(*) AS hits FROM content_hits_tbl WHERE content_id = @id AND hit_date BETWEEN @start AND @end GROUP BY CAST(hit_date AS date) ORDER BY hit_day", "@id", contentId, "@start", startDate, "@end", endDate)
    End Function

    ''' <summary>The users who rated most (in the period, all time when it is zero): UserID, UserName, Count.</summary>
    Public Function GetMostActiveRaters(ByVal maxNumber As Integer, ByVal period As TimeSpan) As Collection
        ' A zero period means the 1801 floor, so all ratings count. Otherwise ratings since UTC
        ' now minus the period are counted.
        Dim since As Date = If(period.Ticks = 0, Date.MinValue.AddYears(1800), Date.UtcNow.Subtract(period))
        ' The inner join to users leaves out ratings that have no matching user row.
        Dim rows As Collection = ReadLibraryRows(Function(r) New Collection From {{Num(r, "user_id"), "UserID"}, {Text(r, "user_name"), "UserName"}, {Num(r, "ratings"), "Count"}}, "SELECT r.user_id, u.user_name, COUNT(*) AS ratings FROM content_rating_tbl r INNER JOIN users u ON u.user_id = r.user_id WHERE r.rating_date >= @since GROUP BY r.user_id, u.user_name ORDER BY COUNT(*) DESC", "@since", since)
        ' Trims rows from the end (index Count is the last row) until maxNumber remain: 12 rows
        ' with maxNumber 5 lose the last 7. A maxNumber of 0 or less keeps them all.
        While maxNumber > 0 AndAlso rows.Count > maxNumber
            rows.Remove(rows.Count)
        End While
        Return rows
    End Function

    ''' <summary>Per content item (of the folders listed, by the user when above 0) its rating count and average; total gets how many items.</summary>
    Public Function GetReviewTotals(ByVal folderIds() As Long, ByVal userId As Long, ByVal maxNumber As Integer, ByRef total As Integer, ByVal paging As PagingInfo) As ContentReviewData()
        ' Produces one row per content and language: the COUNT of ratings in any state, and the
        ' AVG of ratings cast to decimal(9, 2). The cast keeps the fraction, so ratings of 7 and 8
        ' average 7.5 rather than an integer. When folders are given, the folder test on the
        ' joined content leaves out ratings whose content row is gone.
        Dim totals As List(Of ContentReviewData) = ReadList(Function(r) New ContentReviewData With {.ContentID = Num(r, "content_id"), .ContentLanguage = CInt(Num(r, "content_language")), .ContentTitle = Text(r, "content_title"), .NumberofRatings = CInt(Num(r, "ratings")), .AverageRating = Convert.ToDecimal(r("average"))},
            "SELECT r.content_id, r.content_language, MAX(c.content_title) AS content_title, COUNT(*) AS ratings, AVG(CAST(r.rating AS decimal(9, 2))) AS average FROM content_rating_tbl r LEFT JOIN content c ON c.content_id = r.content_id AND c.content_language = r.content_language WHERE (@user <= 0 OR r.user_id = @user) AND (@folders = '' OR c.folder_id IN (SELECT id FROM dbo.splitid(@folders, ','))) GROUP BY r.content_id, r.content_language ORDER BY COUNT(*) DESC",
            "@user", userId, "@folders", String.Join(",", If(folderIds, New Long() {})))
        ' total counts every grouped row, before paging or maxNumber are applied.
        total = totals.Count
        ' Paging takes precedence over maxNumber when RecordsPerPage is above 0. For example, page
        ' 2 at 10 per page skips 10 rows.
        If paging IsNot Nothing AndAlso paging.RecordsPerPage > 0 Then
            paging.TotalRecords = total
            Return totals.Skip((Math.Max(1, paging.CurrentPage) - 1) * paging.RecordsPerPage).Take(paging.RecordsPerPage).ToArray()
        End If
        Return If(maxNumber > 0, totals.Take(maxNumber), totals).ToArray()
    End Function

    ''' <summary>Per smart form (of those and the folders listed) how many ratings its content got, keyed by the smart form id.</summary>
    Public Function GetSmartFormReviewTotals(ByVal smartFormIds() As Long, ByVal folderIds() As Long) As Hashtable
        Dim totals As New Hashtable
        ' Ratings in every state are counted per xml_config_id. An empty id list skips the
        ' matching filter.
        For Each row As Collection In ReadRowCollections("SELECT c.xml_config_id, COUNT(*) AS ratings FROM content_rating_tbl r INNER JOIN content c ON c.content_id = r.content_id AND c.content_language = r.content_language WHERE (@forms = '' OR c.xml_config_id IN (SELECT id FROM dbo.splitid(@forms, ','))) AND (@folders = '' OR c.folder_id IN (SELECT id FROM dbo.splitid(@folders, ','))) GROUP BY c.xml_config_id",
                "@forms", String.Join(",", If(smartFormIds, New Long() {})), "@folders", String.Join(",", If(folderIds, New Long() {})))
            ' Keys are boxed Long values from ReadDbLong, so lookups must use a Long; a boxed
            ' Integer of the same number is a different Hashtable key.
            totals(EkFunctions.ReadDbLong(row("xml_config_id"))) = EkFunctions.ReadDbLong(row("ratings"))
        Next
        Return totals
    End Function
#End Region

#Region "Collections and groups"
    ''' <summary>The collection a CollectionRequest names, read live or, when it asks for staging, from the staged copy.</summary>
    Public Overloads Function GetCollectionWithItem(ByVal request As CollectionRequest) As Collection
        ' The request supplies the id, the staging choice and the paging, and is itself passed on
        ' as the paging argument. administrator is False.
        Return GetCollectionWithItem(request.CollectionId, request.RetrieveStaging, False, request.EnablePaging, request, "", "")
    End Function

    ''' <summary>The collection with its items (as GetCollectionWithItem keys them); empty when there is none.</summary>
    Public Function GetEcmCollectionByID(ByVal collectionId As Long, ByVal getHtml As Integer, ByVal itemInFolderStructure As Boolean, ByVal preview As Boolean, ByVal enablePaging As Boolean, ByVal paging As PageRequestData, ByVal administrator As Boolean) As Collection
        ' preview selects the staged copy, and administrator is passed through.
        Return GetCollectionWithItem(collectionId, preview, administrator, enablePaging, paging, "", "")
    End Function

    ''' <summary>The collection of the folder with that title (live, or staged when preview); empty when there is none.</summary>
    Public Function GetEcmChildCollectionByTitle(ByVal title As String, ByVal getHtml As Integer, ByVal itemInFolderStructure As Boolean, ByVal folderId As Long, ByVal preview As Boolean, ByVal enablePaging As Boolean, ByVal paging As PageRequestData) As Collection
        ' preview picks nav_stage_tbl over nav_tbl, and only this Boolean chooses the table name.
        Dim id As Long = ScalarLong("SELECT TOP 1 nav_id FROM " & If(preview, "nav_stage_tbl", "nav_tbl") & " WHERE nav_name = @title AND folder_id = @folder", "@title", If(title, ""), "@folder", folderId)
        ' A missing title gives id 0, which returns an empty Collection without calling
        ' GetCollectionWithItem.
        Return If(id > 0, GetCollectionWithItem(id, preview, False, enablePaging, paging, "", ""), New Collection)
    End Function

    ''' <summary>The user's standing in the community group.</summary>
    Public Function GetGroupMemberStatus(ByVal groupId As Long, ByVal userId As Long) As EkEnumeration.GroupMemberStatus
        ' The LEFT JOIN returns the group row even when the user has no membership row.
        Dim row As Collection = ReadLibraryRow(AddressOf RowToCollection, "SELECT TOP 1 g.group_admin, m.member_status FROM community_group_tbl g LEFT JOIN community_group_member_tbl m ON m.group_id = g.community_group_id AND m.user_id = @user WHERE g.community_group_id = @group", "@group", groupId, "@user", userId)
        ' No row at all means the group itself was not found.
        If row.Count = 0 Then Return EkEnumeration.GroupMemberStatus.NotInGroup
        ' The group's admin counts as Leader whatever membership row exists, so this test comes
        ' before the member status.
        If EkFunctions.ReadDbLong(row("group_admin")) = userId Then Return EkEnumeration.GroupMemberStatus.Leader
        ' A membership status is cast to the enumeration; a Nothing status is treated as
        ' NotInGroup.
        Return If(row("member_status") Is Nothing, EkEnumeration.GroupMemberStatus.NotInGroup, CType(EkFunctions.ReadDbLong(row("member_status")), EkEnumeration.GroupMemberStatus))
    End Function
#End Region

#Region "Assets"
    ''' <summary>Sets each asset's Type to the asset supertype whose asset types list its file extension.</summary>
    Public Overloads Sub DetermineAssetSupertype(ByVal assets As AssetData())
        ' A Nothing array is treated as empty.
        For Each asset As AssetData In If(assets, New AssetData() {})
            ' Wraps the file name under the AssetFilename key so the Collection overload can work
            ' on it.
            Dim extension As New Collection From {{asset.FileName, "AssetFilename"}}
            DetermineAssetSupertype(extension)
            ' Type changes only when the overload has added a ContentType; otherwise the asset
            ' keeps its current Type.
            If extension.Contains("ContentType") Then asset.Type = CInt(extension("ContentType"))
        Next
    End Sub
#End Region

End Class
