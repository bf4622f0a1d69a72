#Region "Imports"

Imports System.Data.Common
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

#End Region

''' <summary>
''' The members of EkLibraryRW that hand out the typed data classes (library items, taxonomy,
''' forums, asset types, users, form rules).
''' </summary>
Partial Public Class EkLibraryRW

#Region "Library items as data"

    ''' <summary>
    ''' Copies one keyed row Collection into a LibraryData. Each key must be present, because the
    ''' Collection indexer throws on a missing key. A value the CLng, CInt or CBool conversion
    ''' cannot read throws as well. The callers in this class pass rows built by ReadLibraryItem.
    ''' </summary>
    Protected Function ToLibraryData(ByVal item As Collection) As LibraryData
        Dim data As New LibraryData()
        data.Id = CLng(item("LibraryID"))
        data.ParentId = CLng(item("ParentID"))
        data.TypeId = CInt(item("LibraryTypeID"))
        data.Type = CStr(item("LibraryType"))
        data.Title = CStr(item("LibraryTitle"))
        data.FileName = CStr(item("LibraryFilename"))
        data.LanguageId = CInt(item("ContentLanguage"))
        ' An empty ContentID string becomes 0 instead of failing in CLng. Any other text must
        ' convert to Long.
        data.ContentId = If(CStr(item("ContentID")) = "", 0, CLng(item("ContentID")))
        data.ContentType = CInt(item("ContentType"))
        data.UserId = CLng(item("UserID"))
        ' Relative is stored as the integer 1 or 0 rather than as a Boolean.
        data.Relative = If(CBool(item("Relative")), 1, 0)
        data.EditorFirstName = CStr(item("EditorFname"))
        data.EditorLastName = CStr(item("EditorLname"))
        ' LastEditDate is kept as the text it was read as. DateCreated below is parsed into a
        ' Date.
        data.LastEditDate = CStr(item("LastEditDate"))
        Dim created As Date
        ' DateCreated is assigned only when the text parses under the current culture. Otherwise
        ' it keeps whatever value the new LibraryData already had.
        If Date.TryParse(CStr(item("DateCreated")), created) Then data.DateCreated = created
        data.IsPrivate = CBool(item("PrivateContent"))
        Return data
    End Function

    ''' <summary>The quicklinks (type 4) of the content in the language, as LibraryData.</summary>
    Public Function GetQuicklinksForContent(ByVal ContentId As Long, ByVal LanguageId As Integer) As List(Of LibraryData)
        Dim result As New List(Of LibraryData)
        ' The quicklink type 4 is a literal in the query, and only the ids and the language are
        ' parameters. Rows come in lib_id order. When nothing matches, an empty list is returned.
        For Each item As Collection In ReadLibraryRows(AddressOf ReadLibraryItem, LibraryItemSelect & "WHERE l.content_id = @content_id AND l.content_language = @content_language AND l.libtype_id = 4 ORDER BY l.lib_id", "@content_id", ContentId, "@content_language", LanguageId)
            result.Add(ToLibraryData(item))
        Next
        Return result
    End Function

    ''' <summary>The item whose file name is PathFileName (in LanguageId, 0: any), or Nothing.</summary>
    Protected Function GetLibraryInfoByPathFileName(ByVal PathFileName As String, ByVal LanguageId As Integer) As LibraryData
        ' A LanguageId of 0 makes the @content_language = 0 test true, so the file name is matched
        ' in every language. Rows are ordered by lib_id, so the pick among several matches follows
        ' that order.
        Dim item As Collection = ReadLibraryRow(AddressOf ReadLibraryItem, LibraryItemSelect & "WHERE l.filename = @filename AND (@content_language = 0 OR l.content_language = @content_language) ORDER BY l.lib_id", "@filename", PathFileName, "@content_language", LanguageId)
        ' An empty row Collection from ReadLibraryRow is taken to mean no item matched.
        If item.Count = 0 Then Return Nothing
        Return ToLibraryData(item)
    End Function

    ''' <summary>
    ''' One page (1-based) of the items of library Type in ParentId, sorted by OrderBy ("title",
    ''' "date", "id") and OrderByDirection ("desc" or ascending). TotalPages gets the page count.
    ''' With LanguageFallback an item missing in the request's language is taken in the default one.
    ''' </summary>
    Public Function GetAllChildLibItemsByTypev5_0(ByVal Type As String, ByVal ParentId As Long, ByVal OrderBy As String, ByVal CurrentPageNum As Integer, ByVal PageSize As Integer, ByVal LanguageFallback As Boolean, ByRef TotalPages As Integer, Optional ByVal OrderByDirection As String = "") As ArrayList
        ' The caller's OrderBy text is only compared here. Just one of three fixed column names is
        ' ever put into the SQL text. A Nothing, empty or unknown value sorts by title.
        Dim orderColumn As String
        Select Case LCase(Trim(If(OrderBy, "")))
            Case "date", "lasteditdate", "last_edit_date"
                orderColumn = "l.last_edit_date"
            Case "id", "libraryid", "lib_id"
                orderColumn = "l.lib_id"
            Case Else
                orderColumn = "l.lib_title"
        End Select
        ' Only "desc", in any case and with surrounding spaces, sorts descending. Every other
        ' direction leaves the default ascending order.
        If LCase(Trim(If(OrderByDirection, ""))) = "desc" Then orderColumn &= " DESC"
        ' The language comes from the request info, not from a parameter. A value of -1 lets the
        ' query below accept every language.
        Dim language As Integer = m_objRI.ContentLanguage
        ' An empty Type matches every library type. Rows whose content_language is NULL always
        ' pass the filter. With fallback on, a row in the default language also passes when the
        ' same lib_id has no row in the requested language. All matching rows are read, and paging
        ' happens afterwards in memory.
        Dim rows As Collection = ReadLibraryRows(AddressOf ReadLibraryItem, LibraryItemSelect &
            "WHERE l.parent_id = @parent_id AND (@lib_type = '' OR t.lib_type = @lib_type) AND (@content_language = -1 OR l.content_language = @content_language OR l.content_language IS NULL " &
            "OR (@fallback = 1 AND l.content_language = @default_language AND NOT EXISTS (SELECT 1 FROM library x WHERE x.lib_id = l.lib_id AND x.content_language = @content_language))) ORDER BY " & orderColumn,
            "@parent_id", ParentId, "@lib_type", LCase(If(Type, "")), "@content_language", language, "@fallback", If(LanguageFallback, 1, 0), "@default_language", m_objRI.DefaultContentLanguage)
        Dim result As New ArrayList
        ' A PageSize of zero or less turns the whole result into one page. Math.Max keeps the size
        ' at least 1, so the division below never divides by zero. With no rows at all, TotalPages
        ' comes out as 0.
        If PageSize <= 0 Then PageSize = Math.Max(rows.Count, 1)
        ' For example, 25 rows at PageSize 10 gives Ceiling(2.5), so TotalPages is 3.
        TotalPages = CInt(Math.Ceiling(rows.Count / PageSize))
        ' A page number below 1 is treated as the first page. A page past the end gives an empty
        ' list, because the loop's start then exceeds its end.
        If CurrentPageNum < 1 Then CurrentPageNum = 1
        ' The rows Collection is 1-based. Page 3 at size 10 starts at row 21, and the loop runs to
        ' Min(25, 30), which is 25, so it returns 5 items.
        Dim first As Integer = (CurrentPageNum - 1) * PageSize + 1
        For i As Integer = first To Math.Min(rows.Count, first + PageSize - 1)
            result.Add(ToLibraryData(CType(rows(i), Collection)))
        Next
        Return result
    End Function

#End Region

#Region "Asset types"

    ''' <summary>Every asset supertype (100-1099), as the site settings reader lists them.</summary>
    Public Function GetAssetSuperTypes() As AssetInfoData()
        ' A new EkSiteRW is built on the same request info, and GetAssetMgtInfo is asked with
        ' False.
        Return (New EkSiteRW(m_objRI)).GetAssetMgtInfo(False)
    End Function

    ''' <summary>The supertype of ContentType with its asset types.</summary>
    Protected Function GetAssetSupertypeInfo(ByVal ContentType As Long) As AssetInfoData()
        ' Same reader as GetAssetSuperTypes, but it passes True together with the content type, so
        ' the result is limited to that supertype and its asset types.
        Return (New EkSiteRW(m_objRI)).GetAssetMgtInfo(True, ContentType)
    End Function

    ''' <summary>
    ''' Sets ContentType to the asset supertype whose asset types list the extension of
    ''' AssetFilename; it stays as it is when no type lists it.
    ''' </summary>
    Public Sub DetermineAssetSupertype(ByVal ContObj As Collection)
        ' Only the final extension is used, without its dot and in lower case. For example,
        ' "Report.Final.PDF" gives "pdf".
        Dim extension As String = IO.Path.GetExtension(CStr(ContObj("AssetFilename"))).TrimStart("."c).ToLowerInvariant()
        ' A file name with no extension leaves ContObj unchanged.
        If extension.Length = 0 Then Return
        ' Supertypes and their asset types are searched in the order GetAssetMgtInfo returns them.
        ' The first listed match wins, and the method returns at once.
        For Each supertype As AssetInfoData In (New EkSiteRW(m_objRI)).GetAssetMgtInfo(True)
            If supertype.AssetTypeData Is Nothing Then Continue For
            For Each assetType As AssetTypeData In supertype.AssetTypeData
                ' FileExtension may separate its entries with commas, semicolons or spaces.
                ' Doubled separators produce empty entries, which can never equal the non-empty
                ' extension.
                For Each listed As String In If(assetType.FileExtension, "").Split(","c, ";"c, " "c)
                    ' Listed entries are trimmed, stripped of a leading dot and lower-cased. So
                    ' ".PDF", "pdf" and " .pdf" all match "pdf".
                    If listed.Trim().TrimStart("."c).ToLowerInvariant() = extension Then
                        ' Collection.Add throws on a key that already exists, so any old
                        ' ContentType is removed first.
                        If ContObj.Contains("ContentType") Then ContObj.Remove("ContentType")
                        ' The supertype id is stored as a Long under the same "ContentType" key.
                        ContObj.Add(CLng(supertype.TypeId), "ContentType")
                        Return
                    End If
                Next
            Next
        Next
    End Sub

#End Region

#Region "Taxonomy"

    ''' <summary>
    ''' Builds a TaxonomyBaseData from the reader's current record, using the shared column mapping
    ''' in FillTaxonomy.
    ''' </summary>
    Protected Shared Function GetTaxonomyBaseDataUseReader(ByVal dr As IDataRecord) As TaxonomyBaseData
        Dim data As New TaxonomyBaseData()
        FillTaxonomy(dr, data)
        Return data
    End Function

    ''' <summary>
    ''' A TaxonomyData is accepted where FillTaxonomy expects a TaxonomyBaseData, so it gets the
    ''' same base fields. Nothing beyond those fields is read here.
    ''' </summary>
    Protected Shared Function GetTaxonomyDataFromReader(ByVal dr As IDataRecord) As TaxonomyData
        Dim data As New TaxonomyData()
        FillTaxonomy(dr, data)
        Return data
    End Function

    ''' <summary>
    ''' Each field is set only when the record has its column. That lets queries that return
    ''' different column sets share one mapping, and missing columns leave the field at its default.
    ''' Integer fields are read as Long and then narrowed with CInt, which throws on a value outside
    ''' the Integer range.
    ''' </summary>
    Private Shared Sub FillTaxonomy(ByVal dr As IDataRecord, ByVal data As TaxonomyBaseData)
        If HasColumn(dr, "taxonomy_id") Then data.TaxonomyId = EkFunctions.ReadDbLong(dr("taxonomy_id"))
        If HasColumn(dr, "taxonomy_language_id") Then data.TaxonomyLanguage = CInt(EkFunctions.ReadDbLong(dr("taxonomy_language_id")))
        If HasColumn(dr, "taxonomy_name") Then data.TaxonomyName = EkFunctions.ReadDbString(dr("taxonomy_name"))
        If HasColumn(dr, "taxonomy_description") Then data.TaxonomyDescription = EkFunctions.ReadDbString(dr("taxonomy_description"))
        If HasColumn(dr, "taxonomy_parent_id") Then data.TaxonomyParentId = EkFunctions.ReadDbLong(dr("taxonomy_parent_id"))
        If HasColumn(dr, "taxonomy_path") Then data.TaxonomyPath = EkFunctions.ReadDbString(dr("taxonomy_path"))
        If HasColumn(dr, "taxonomy_id_path") Then data.TaxonomyIdPath = EkFunctions.ReadDbString(dr("taxonomy_id_path"))
        If HasColumn(dr, "taxonomy_image") Then data.TaxonomyImage = EkFunctions.ReadDbString(dr("taxonomy_image"))
        If HasColumn(dr, "taxonomy_level") Then data.TaxonomyLevel = CInt(EkFunctions.ReadDbLong(dr("taxonomy_level")))
        If HasColumn(dr, "taxonomy_item_count") Then data.TaxonomyItemCount = CInt(EkFunctions.ReadDbLong(dr("taxonomy_item_count")))
        If HasColumn(dr, "taxonomy_has_children") Then data.TaxonomyHasChildren = EkFunctions.ReadDbBool(dr("taxonomy_has_children"))
        If HasColumn(dr, "language_name") Then data.TaxonomyLanguageName = EkFunctions.ReadDbString(dr("language_name"))
    End Sub

    ''' <summary>True when the taxonomy keeps its items the same in all its languages.</summary>
    Public Function IsSynchronizedTaxonomy(ByVal TaxonomyId As Long, ByVal LanguageId As Integer) As Boolean
        ' A LanguageId of -1 checks the sync table across all languages. Any count above zero
        ' makes the result True.
        Return EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT COUNT(*) FROM taxonomy_sync_tbl WHERE taxonomy_id = @taxonomy_id AND (@taxonomy_language_id = -1 OR taxonomy_language_id = @taxonomy_language_id)",
                                                        "@taxonomy_id", TaxonomyId, "@taxonomy_language_id", LanguageId)) > 0
    End Function

    ''' <summary>The languages the taxonomy exists in.</summary>
    Protected Function GetAllTranslatedTaxonomyLanguages(ByVal TaxonomyId As Long) As List(Of Integer)
        Dim languages As New List(Of Integer)
        ' The lambda wraps each value in a one-key Collection because ReadLibraryRows hands back
        ' Collections. DISTINCT in the query keeps each language to one entry.
        For Each row As Collection In ReadLibraryRows(Function(dr)
                                                          Dim r As New Collection
                                                          r.Add(CInt(dr("taxonomy_language_id")), "Language")
                                                          Return r
                                                      End Function, "SELECT DISTINCT taxonomy_language_id FROM taxonomy_tbl WHERE taxonomy_id = @taxonomy_id", "@taxonomy_id", TaxonomyId)
            languages.Add(CInt(row("Language")))
        Next
        Return languages
    End Function

    ''' <summary>Files each item of the comma-separated ItemList under each taxonomy of the comma-separated list, in the request's language.</summary>
    Public Sub AddDirectoryItem(ByVal TaxonomyIds As String, ByVal ItemList As String, ByVal ItemType As EkEnumeration.TaxonomyItemType)
        ' The id list goes through GetValididatedLongIntList before it is split. Empty pieces,
        ' such as those from empty input or a trailing comma, are skipped. Nothing input is
        ' treated as an empty list.
        For Each id As String In GetValididatedLongIntList(If(TaxonomyIds, "")).Split(","c)
            If id.Length = 0 Then Continue For
            ' The item list is validated and split again for every taxonomy. Each taxonomy and
            ' item pair is then written separately, so 3 taxonomies and 4 items make 12
            ' statements.
            For Each itemId As String In GetValididatedLongIntList(If(ItemList, "")).Split(","c)
                If itemId.Length = 0 Then Continue For
                ' The IF NOT EXISTS guard means that filing a pair that is already present adds no
                ' second row. The same validated request language is written both as the item
                ' language and as the taxonomy language.
                ExecLibrarySql("IF NOT EXISTS (SELECT 1 FROM taxonomy_item_tbl WHERE taxonomy_id = @taxonomy_id AND taxonomy_item_id = @item_id AND taxonomy_item_type = @item_type AND taxonomy_item_language = @language) " &
                               "INSERT INTO taxonomy_item_tbl (taxonomy_id, taxonomy_item_id, taxonomy_item_type, taxonomy_item_language, taxonomy_language_id) VALUES (@taxonomy_id, @item_id, @item_type, @language, @language)",
                               "@taxonomy_id", CLng(id), "@item_id", CLng(itemId), "@item_type", CInt(ItemType), "@language", GetValidLanguage(m_objRI.ContentLanguage))
            Next
        Next
    End Sub

#End Region

#Region "Forums"

    ''' <summary>Recounts the forum's topics and posts.</summary>
    Public Sub UpdateForumStats(ByVal ForumId As Long)
        ' The stored procedure does the recount. The connection opens only after the command is
        ' set up, and Using closes both even when the call throws.
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("cms_UpdateForumStats", conn)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.AddWithValue("@forum_id", ForumId)
            conn.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Reads the forum's properties from a stored procedure. When it returns no row, a new
    ''' DiscussionForum is still returned (never Nothing) with Id left unset. Only the first row is
    ''' read.
    ''' </summary>
    Public Function GetForumProperties(ByVal ForumId As Long) As DiscussionForum
        Dim forum As New DiscussionForum()
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("cms_GetForumProperties", conn)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.AddWithValue("@forum_id", ForumId)
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                If dr.Read() Then
                    forum.Id = ForumId
                    If HasColumn(dr, "folder_name") Then forum.Name = EkFunctions.ReadDbString(dr("folder_name"))
                    If HasColumn(dr, "folder_description") Then forum.Description = EkFunctions.ReadDbString(dr("folder_description"))
                    If HasColumn(dr, "parent_id") Then forum.ParentId = EkFunctions.ReadDbLong(dr("parent_id"))
                    If HasColumn(dr, "moderate_comments") Then forum.ModerateComments = EkFunctions.ReadDbBool(dr("moderate_comments"))
                    If HasColumn(dr, "lock_forum") Then forum.LockForum = EkFunctions.ReadDbBool(dr("lock_forum"))
                    If HasColumn(dr, "category_id") Then forum.CategoryID = EkFunctions.ReadDbLong(dr("category_id"))
                    ' The sort order is passed through SetSortOrder rather than assigned directly.
                    If HasColumn(dr, "sort_order") Then forum.SetSortOrder(CInt(EkFunctions.ReadDbLong(dr("sort_order"))))
                    ' A NULL last_posted leaves LastPosted at its default, because CDate cannot
                    ' convert DBNull.
                    If HasColumn(dr, "last_posted") AndAlso Not IsDBNull(dr("last_posted")) Then forum.LastPosted = CDate(dr("last_posted"))
                    If HasColumn(dr, "last_topic_id") Then forum.LastTopicID = EkFunctions.ReadDbLong(dr("last_topic_id"))
                    If HasColumn(dr, "last_message_id") Then forum.LastMessageID = EkFunctions.ReadDbLong(dr("last_message_id"))
                    If HasColumn(dr, "last_user_id") Then forum.LastUserID = EkFunctions.ReadDbLong(dr("last_user_id"))
                    If HasColumn(dr, "last_username") Then forum.LastUsername = EkFunctions.ReadDbString(dr("last_username"))
                    If HasColumn(dr, "number_of_posts") Then forum.NumberofPosts = CInt(EkFunctions.ReadDbLong(dr("number_of_posts")))
                    If HasColumn(dr, "number_of_topics") Then forum.NumberofTopics = CInt(EkFunctions.ReadDbLong(dr("number_of_topics")))
                    If HasColumn(dr, "board_id") Then forum.BoardID = EkFunctions.ReadDbLong(dr("board_id"))
                End If
            End Using
        End Using
        Return forum
    End Function

    ''' <summary>The forum's topics with the latest post first, at most MaxNumber of them.</summary>
    Public Function GetActiveTopicsForForum(ByVal ForumId As Long, ByVal MaxNumber As Integer) As DiscussionTopic()
        ' MaxNumber is sent to the procedure and also enforced while reading. A value of 0 or less
        ' gives an empty array. Rows keep the order the procedure returns.
        Dim topics As New List(Of DiscussionTopic)
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("cms_GetActiveTopicsForForum", conn)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.AddWithValue("@forum_id", ForumId)
            command.Parameters.AddWithValue("@max_number", MaxNumber)
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                ' Read is called before the count test, so once the limit is reached one extra row
                ' may be read and then dropped.
                While dr.Read() AndAlso topics.Count < MaxNumber
                    Dim topic As New DiscussionTopic()
                    ' content_id is read without a HasColumn check, so a result set without it
                    ' throws. The other columns are optional.
                    topic.Id = EkFunctions.ReadDbLong(dr("content_id"))
                    If HasColumn(dr, "content_title") Then topic.Title = EkFunctions.ReadDbString(dr("content_title"))
                    If HasColumn(dr, "last_message_id") Then topic.LastMessageID = EkFunctions.ReadDbLong(dr("last_message_id"))
                    If HasColumn(dr, "last_posted") AndAlso Not IsDBNull(dr("last_posted")) Then topic.LastPostedDate = CDate(dr("last_posted"))
                    If HasColumn(dr, "user_id") Then topic.UserId = EkFunctions.ReadDbLong(dr("user_id"))
                    If HasColumn(dr, "user_name") Then topic.UserName = EkFunctions.ReadDbString(dr("user_name"))
                    If HasColumn(dr, "replies") Then topic.Replies = CInt(EkFunctions.ReadDbLong(dr("replies")))
                    topics.Add(topic)
                End While
            End Using
        End Using
        Return topics.ToArray()
    End Function

    ''' <summary>Writes the forum's last-post fields (and, unless OnlyLastPost, its settings).</summary>
    Public Function UpdateForum(ByVal Forum As DiscussionForum, ByVal OnlyLastPost As Boolean) As DiscussionForum
        ' Every parameter is always sent. Whether only the last-post fields are written depends on
        ' how the procedure handles @only_last_post. AddWithValue infers each SQL type from its
        ' .NET value.
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("cms_UpdateForum", conn)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.AddWithValue("@forum_id", Forum.Id)
            command.Parameters.AddWithValue("@last_topic_id", Forum.LastTopicID)
            command.Parameters.AddWithValue("@last_message_id", Forum.LastMessageID)
            ' A LastPosted equal to DateTime.MinValue is sent as NULL. Treating that value as
            ' "never posted" keeps it from being sent as a real date.
            command.Parameters.AddWithValue("@last_posted", If(Forum.LastPosted = DateTime.MinValue, CObj(DBNull.Value), Forum.LastPosted))
            command.Parameters.AddWithValue("@last_user_id", Forum.LastUserID)
            ' A Nothing LastUsername is sent as an empty string, not as NULL.
            command.Parameters.AddWithValue("@last_username", If(Forum.LastUsername, ""))
            command.Parameters.AddWithValue("@only_last_post", OnlyLastPost)
            command.Parameters.AddWithValue("@moderate_comments", Forum.ModerateComments)
            command.Parameters.AddWithValue("@lock_forum", Forum.LockForum)
            command.Parameters.AddWithValue("@sort_order", Forum.SortOrder)
            conn.Open()
            command.ExecuteNonQuery()
        End Using
        ' The same object is returned unchanged. Nothing is read back from the procedure.
        Return Forum
    End Function

#End Region

#Region "Form rules"

    ''' <summary>
    ''' The validation rules of the form (content) FormId, all of them for RuleId 0: the rules
    ''' being edited (form_validation_edit) when Editable, else the published ones. One Collection
    ''' a rule, keyed by column (validation_id, content_id, validation_type, min_val, max_val,
    ''' validation_message, date_modified, date_created).
    ''' </summary>
    Public Function GetAllRules(ByVal UserId As Long, ByVal FormId As Long, ByVal RuleId As Long, ByVal Editable As Boolean) As Collection
        ' Only one of two fixed table names reaches the SQL text, and which one depends only on
        ' Editable.
        Dim table As String = If(Editable, "form_validation_edit", "form_validation")
        ' The columns min_value and max_value are stored under the keys min_val and max_val. The
        ' two dates are stored as raw reader values, so they may be DBNull. The language used is
        ' the request's language after GetValidLanguage, and a RuleId of 0 matches every rule.
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(CLng(dr("validation_id")), "validation_id")
                                   row.Add(CLng(dr("content_id")), "content_id")
                                   row.Add(CInt(EkFunctions.ReadDbLong(dr("validation_type"))), "validation_type")
                                   row.Add(EkFunctions.ReadDbString(dr("min_value")), "min_val")
                                   row.Add(EkFunctions.ReadDbString(dr("max_value")), "max_val")
                                   row.Add(EkFunctions.ReadDbString(dr("validation_message")), "validation_message")
                                   row.Add(dr("date_modified"), "date_modified")
                                   row.Add(dr("date_created"), "date_created")
                                   Return row
                               End Function, "SELECT validation_id, content_id, validation_type, min_value, max_value, validation_message, date_modified, date_created FROM " & table &
                               " WHERE content_id = @content_id AND content_language = @content_language AND (@validation_id = 0 OR validation_id = @validation_id) ORDER BY validation_id",
                               "@content_id", FormId, "@content_language", GetValidLanguage(m_objRI.ContentLanguage), "@validation_id", RuleId)
    End Function

#End Region

#Region "Templates and flags"

    ''' <summary>
    ''' The default template of each folder of the comma-separated list, one TemplateData a
    ''' folder that has one; its Id is the folder's id (the readers look templates up by folder).
    ''' </summary>
    Protected Function LoadTemplateByFolderList(ByVal FolderIds As String) As TemplateData()
        ' Folders that have no default template add nothing, so the array may be shorter than the
        ' list. The query has no ORDER BY, so entries follow the server's row order. template_id
        ' is selected but not copied.
        Dim templates As New List(Of TemplateData)
        ' The SplitId function splits the id list on the server, so the list travels as one
        ' NVarChar parameter rather than being concatenated into the SQL.
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand("SELECT f.folder_id, t.template_id, t.template_filename FROM folder_to_template_tbl f INNER JOIN templates_tbl t ON t.template_id = f.template_id WHERE f.isDefault = 1 AND f.folder_id IN (SELECT id FROM SplitId(@folder_ids, ','))", conn)
            command.Parameters.Add("@folder_ids", SqlDbType.NVarChar).Value = GetValididatedLongIntList(If(FolderIds, ""))
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                While dr.Read()
                    Dim template As New TemplateData()
                    template.Id = CLng(dr("folder_id"))
                    template.FileName = EkFunctions.ReadDbString(dr("template_filename"))
                    templates.Add(template)
                End While
            End Using
        End Using
        Return templates.ToArray()
    End Function

    ''' <summary>The flag definition the folder gives its content by default, or Nothing.</summary>
    Public Function GetDefaultFolderFlagDef(ByVal FolderId As Long) As FolderFlagDefData
        ' TOP 1 has no ORDER BY, so if several defaults exist the one returned is whichever the
        ' server gives first. A flag id of 0 is taken to mean no default.
        Dim flagId As Long = EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT TOP 1 flag_def_id FROM folder_flag_tbl WHERE folder_id = @folder_id AND is_default = 1", "@folder_id", FolderId))
        If flagId = 0 Then Return Nothing
        ' Only the Id is filled in. No other field of the flag definition is loaded here.
        Dim flag As New FolderFlagDefData()
        flag.Id = flagId
        Return flag
    End Function

#End Region

#Region "Site"

    ''' <summary>The sites (domain folders) with their staging and production host names, as the site reader lists them.</summary>
    Protected Function GetMultiSiteList(Optional ByVal RevertLinks As Boolean = False) As List(Of FolderDomainData)
        ' Delegates to a new EkSiteRW built on the same request info, passing RevertLinks through.
        Return (New EkSiteRW(m_objRI)).GetMultiSiteList(RevertLinks)
    End Function

#End Region

#Region "Users, subscriptions, collections"

    ''' <summary>
    ''' Shared reader behind both public subscription lists. ActiveOnly adds the enable = 1 filter,
    ''' rows are limited to the validated content language, and they are ordered by name.
    ''' </summary>
    Private Function ReadSubscriptions(ByVal ActiveOnly As Boolean) As Collection
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(CLng(dr("id")), "ID")
                                   row.Add(EkFunctions.ReadDbString(dr("name")), "Name")
                                   row.Add(EkFunctions.ReadDbBool(dr("enable")), "Enabled")
                                   row.Add(CInt(EkFunctions.ReadDbLong(dr("content_language"))), "ContentLanguage")
                                   Return row
                               End Function, "SELECT id, name, enable, content_language FROM subscriptions_tbl WHERE content_language = @content_language AND (@active_only = 0 OR enable = 1) ORDER BY name",
                               "@content_language", GetValidContentLanguage(), "@active_only", If(ActiveOnly, 1, 0))
    End Function

    ''' <summary>The subscriptions of the request's language: ID, Name, Enabled, ContentLanguage.</summary>
    Public Function GetAllSubscriptions() As Collection
        Return ReadSubscriptions(False)
    End Function

    ''' <summary>
    ''' The same as GetAllSubscriptions, but only subscriptions whose enable flag is 1.
    ''' </summary>
    Public Function GetAllActiveSubscriptions() As Collection
        Return ReadSubscriptions(True)
    End Function

    ''' <summary>
    ''' The collection (nav_tbl, or its staged copy nav_stage_tbl in Preview) with its keys
    ''' (CollectionID, CollectionTitle, CollectionTemplate, CollectionDescription, FolderID,
    ''' Recursive, UserID, EditorFName, EditorLName, EnableReplication, ApprovalRequired, Status)
    ''' and under "Contents" its items in their order (ContentID, ContentLanguage, Order), one
    ''' page of them when EnablePaging. An empty Collection when there is no such collection.
    ''' </summary>
    Public Function GetCollectionWithItem(ByVal CollectionId As Long, ByVal Preview As Boolean, ByVal Administrator As Boolean, ByVal EnablePaging As Boolean, ByVal Paging As PageRequestData, ByVal OrderDirection As String, ByVal OrderBy As String) As Collection
        ' Preview reads the staged copy of the collection. Only one of two fixed table names
        ' reaches the SQL text.
        Dim table As String = If(Preview, "nav_stage_tbl", "nav_tbl")
        Dim info As Collection = ReadLibraryRow(Function(dr)
                                                    Dim row As New Collection
                                                    row.Add(CLng(dr("nav_id")), "CollectionID")
                                                    row.Add(EkFunctions.ReadDbString(dr("nav_name")), "CollectionTitle")
                                                    row.Add(EkFunctions.ReadDbString(dr("nav_template")), "CollectionTemplate")
                                                    row.Add(EkFunctions.ReadDbString(dr("nav_description")), "CollectionDescription")
                                                    row.Add(EkFunctions.ReadDbLong(dr("folder_id")), "FolderID")
                                                    row.Add(EkFunctions.ReadDbLong(dr("recursive")), "Recursive")
                                                    row.Add(EkFunctions.ReadDbLong(dr("user_id")), "UserID")
                                                    row.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFName")
                                                    row.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLName")
                                                    row.Add(CInt(EkFunctions.ReadDbLong(dr("dynamic_replication_method"))), "EnableReplication")
                                                    ' ApprovalRequired is True for any nonzero
                                                    ' approval_method.
                                                    row.Add(EkFunctions.ReadDbLong(dr("approval_method")) <> 0, "ApprovalRequired")
                                                    row.Add(EkFunctions.ReadDbString(dr("status")), "Status")
                                                    Return row
                                                End Function, "SELECT nav_id, nav_name, nav_template, nav_description, folder_id, recursive, user_id, last_edit_fname, last_edit_lname, dynamic_replication_method, approval_method, status FROM " & table & " WHERE nav_id = @nav_id",
                                                "@nav_id", CollectionId)
        ' When no collection is found, the empty Collection is returned without a "Contents" key.
        ' Callers must check Count before reading "Contents".
        If info.Count = 0 Then Return info
        ' Items are sorted by their stored position unless OrderBy names title, a modified date or
        ' the created date. An unknown OrderBy keeps the stored position.
        Dim orderColumn As String = "n.order_loc"
        Select Case LCase(Trim(If(OrderBy, "")))
            Case "title"
                orderColumn = "c.content_title"
            Case "datemodified", "lasteditdate"
                orderColumn = "c.last_edit_date"
            Case "datecreated"
                orderColumn = "c.date_created"
        End Select
        ' Both "desc" and "descending" reverse the order. Every other direction sorts ascending.
        If LCase(Trim(If(OrderDirection, ""))) = "desc" OrElse LCase(Trim(If(OrderDirection, ""))) = "descending" Then orderColumn &= " DESC"
        ' The LEFT JOIN keeps links whose content row is missing. Non-administrators see only
        ' items whose status is 'A', and since NULL never equals 'A', unmatched links drop out for
        ' them. A request language of -1 returns items in all languages.
        Dim items As Collection = ReadLibraryRows(Function(dr)
                                                      Dim row As New Collection
                                                      row.Add(CLng(dr("content_id")), "ContentID")
                                                      row.Add(CInt(dr("content_language")), "ContentLanguage")
                                                      row.Add(CInt(EkFunctions.ReadDbLong(dr("order_loc"))), "Order")
                                                      Return row
                                                  End Function, "SELECT n.content_id, n.content_language, n.order_loc FROM nav_to_content_tbl n LEFT JOIN content c ON c.content_id = n.content_id AND c.content_language = n.content_language " &
                                                  "WHERE n.nav_id = @nav_id AND (@content_language = -1 OR n.content_language = @content_language) AND (@administrator = 1 OR c.content_status = 'A') ORDER BY " & orderColumn,
                                                  "@nav_id", CollectionId, "@content_language", m_objRI.ContentLanguage, "@administrator", If(Administrator, 1, 0))
        Dim contents As New Collection
        Dim first As Integer = 1
        Dim last As Integer = items.Count
        ' Paging applies only when it is enabled, Paging is given and PageSize is positive.
        ' Otherwise every item is returned. RecordsAffected gets the full count before the slice.
        If EnablePaging AndAlso Paging IsNot Nothing AndAlso Paging.PageSize > 0 Then
            Paging.RecordsAffected = items.Count
            ' With 23 items, page 3 and size 10, the slice runs from 21 to Min(23, 30), which is
            ' 23. A page below 1 counts as page 1, and a page past the end leaves Contents empty.
            first = (Math.Max(Paging.CurrentPage, 1) - 1) * Paging.PageSize + 1
            last = Math.Min(items.Count, first + Paging.PageSize - 1)
        End If
        For i As Integer = first To last
            ' The item Collections are added without keys, so Contents is read by position. Each
            ' item keeps its own keys.
            contents.Add(items(i))
        Next
        info.Add(contents, "Contents")
        Return info
    End Function

#End Region

End Class
