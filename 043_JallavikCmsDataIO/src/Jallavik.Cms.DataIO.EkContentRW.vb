' Reads and deletes content metadata, history metadata and collection data in SQL Server for the
' EkContentRW partial class, using request state (m_RequestInfo) inherited from EkModuleRW. Each
' query method opens its own connection from m_RequestInfo.ConnectionString and closes it before
' returning. m_RequestInfo.ContentLanguage sets the language scope: -1 drops the language filters,
' and any other value narrows queries to that language. Methods that call EnsureValidLanguage
' first return an empty, False or 0 result when it fails. Results come back either as VB
' Collections keyed by field-name strings or as CollectionListData arrays.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Data.Common
Imports Jallavik.Cms.Common
#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Builds one row Collection per metadata value of the content item, joined to its metadata
    ''' type definition and to the folder's custom-field row. The rows are returned keyed by meta
    ''' type ID. An empty Collection comes back when EnsureValidLanguage fails.
    ''' </summary>
    Public Function GetContentMetadata(ByVal ContentID As Long) As Collection
        Dim tmpRow As New Collection
        Dim MainIndex As Collection = New Collection
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        If Not (EnsureValidLanguage()) Then
            Return MainIndex
        End If
        sb.Append("SELECT cff.spare_int1,content_meta_tbl.meta_type_id, content_meta_tbl.content_id,content_meta_tbl.content_language, content_meta_tbl.meta_value ")
        sb.Append(", metadata_type.meta_name, metadata_type.meta_name_title, metadata_type.meta_default, metadata_type.meta_required,metadata_type.meta_tag_type, ")
        sb.Append("metadata_type.meta_editable, metadata_type.meta_separator, metadata_type.meta_case_sensitive,metadata_type.meta_remove_dups, meta_allow_search,")
        sb.Append(" meta_display, selectable_only, allow_multi,meta_selectabletext,meta_language, object_type, meta_display_ee ")
        sb.Append("FROM content_meta_tbl ")
        ' Only values that are active, or whose type has object_type above 0, take part in the
        ' join.
        sb.Append("INNER JOIN metadata_type ON content_meta_tbl.meta_type_id = metadata_type.meta_type_id and (content_meta_tbl.active = 1 OR metadata_type.object_type > 0) ")
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand()
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                If m_RequestInfo.ContentLanguage <> -1 Then
                    ' This text is appended directly after the first INNER JOIN, so it extends
                    ' that join's ON clause and pairs each value with the type defined in the same
                    ' language. Moving it after the content join would attach it to that join
                    ' instead.
                    sb.Append(" and metadata_type.meta_language = content_meta_tbl.content_language ")
                End If
                sb.Append("INNER JOIN content c  ON c.content_id =  content_meta_tbl.content_id ")
                If m_RequestInfo.ContentLanguage <> -1 Then
                    sb.Append(" and c.content_language = content_meta_tbl.content_language ")
                Else
                    ' With no fixed language (-1), the content row is matched to the language
                    ' chosen by cms_GetApplicableContentLanguage, which gets the default content
                    ' language for both of its language arguments.
                    sb.Append(" and c.content_language = dbo.[cms_GetApplicableContentLanguage](c.content_id," & Me.m_RequestInfo.DefaultContentLanguage & "," & Me.m_RequestInfo.DefaultContentLanguage & ") ")
                End If
                sb.Append("INNER JOIN content_folder_tbl on content_folder_tbl.folder_id = c.folder_id ")
                ' A LEFT join keeps values even when the folder that metadata is inherited from
                ' has no custom-field row for this type and language; spare_int1 is then NULL.
                sb.Append("LEFT OUTER JOIN custom_field_folder_tbl cff on cff.folder_id = content_folder_tbl.inherit_metadata_from  and cff.custom_field_set_id = metadata_type.meta_type_id and c.content_language = cff.lang_id ")
                sb.Append("WHERE content_meta_tbl.content_id = @content_id")
                If m_RequestInfo.ContentLanguage <> -1 Then
                    ' A fixed language narrows the values themselves, on top of the join
                    ' conditions added above.
                    sb.Append(" and content_meta_tbl.content_language=" & m_RequestInfo.ContentLanguage)
                End If
                ' Groups rows by meta type ID. Within a type, a row in the content row's language
                ' sorts first, then a row whose type definition shares the value's language. The
                ' de-duplication below depends on this order.
                sb.Append(" ORDER BY content_meta_tbl.meta_type_id, CASE WHEN content_meta_tbl.content_language = c.content_language THEN 0 ELSE 1 END, CASE WHEN metadata_type.meta_language = content_meta_tbl.content_language THEN 0 ELSE 1 END ")
                command.Connection = connection
                command.CommandText = sb.ToString
                connection.Open()
                Using reader As SqlDataReader = command.ExecuteReader
                    ' Reading once and then looping while Read succeeds visits every row, the same
                    ' as a While loop.
                    If reader.Read() Then
                        Do
                            ' Every key within a row is distinct, so these Adds never hit a
                            ' duplicate key.
                            tmpRow.Add(Convert.ToInt64(reader.Item("meta_type_id")), "MetaTypeID")
                            tmpRow.Add(Convert.ToInt64(reader.Item("content_id")), "ContentID")
                            tmpRow.Add(CType(reader.Item("content_language"), Integer), "ContentLanguage")
                            tmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_value")), "MetaText")
                            tmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_name")), "MetaTypeName")
                            tmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_name_title")), "MetaNameTitle")
                            tmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_default")), "MetaDefault")
                            ' MetaRequired is taken from the folder custom field's spare_int1, not
                            ' from metadata_type.meta_required, which the query selects but this
                            ' row never reads.
                            tmpRow.Add(EkFunctions.ReadDbWholeNumber(reader.Item("spare_int1")), "MetaRequired")
                            tmpRow.Add(CType(reader.Item("meta_tag_type"), Integer), "MetaTagType")
                            tmpRow.Add(CType(reader.Item("meta_editable"), Integer), "MetaEditable")
                            tmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_separator")), "MetaSeparator")
                            tmpRow.Add(CType(reader.Item("meta_case_sensitive"), Integer), "MetaCaseSensitive")
                            tmpRow.Add(CType(reader.Item("meta_remove_dups"), Integer), "MetaRemoveDuplicates")
                            tmpRow.Add(CType(reader.Item("meta_allow_search"), Integer), "MetaAllowSearch")
                            tmpRow.Add(CType(reader.Item("meta_display"), Integer), "MetaDisplay")
                            tmpRow.Add(EkFunctions.ReadDbWholeNumber(reader.Item("selectable_only")), "SelectableOnly")
                            tmpRow.Add(EkFunctions.ReadDbWholeNumber(reader.Item("allow_multi")), "AllowMulti")
                            tmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_selectabletext")), "MetaSelectableText")
                            tmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_language")), "MetaLanguage")
                            tmpRow.Add(EkFunctions.ReadDbWholeNumber(reader.Item("meta_display_ee")), "MetaDisplayEE")
                            tmpRow.Add(CType(reader.Item("object_type"), Integer), "ObjectType")
                            ' The key is the meta type ID. When no language filter applies there
                            ' can be one row per language for a meta_type_id; only the first is
                            ' kept, which the ORDER BY puts in the content item's language if any, with
                            ' the type's row in that same language.
                            If Not MainIndex.Contains(CStr(tmpRow("MetaTypeID"))) Then
                                MainIndex.Add(tmpRow, tmpRow("MetaTypeID"))
                            End If
                            ' A fresh Collection is needed for each row because MainIndex now
                            ' holds a reference to the previous one.
                            tmpRow = New Collection
                        Loop While reader.Read()
                    End If
                End Using
                Return MainIndex
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns history metadata as an unkeyed Collection of rows in reader order, indexed 1 to
    ''' Count. The result is empty when the history ID has no rows. No language check or filter
    ''' applies.
    ''' </summary>
    Public Function GetHistoryMetadata(ByVal HistoryID As Long) As Collection
        Dim TmpRow As New Collection
        Dim MainIndex As New Collection
        Dim sql As String

        sql = "SELECT meta_type_name, history_id, meta_value FROM history_meta_tbl WHERE history_id = @history_id"
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(sql, connection)
                command.Parameters.Add("@history_id", SqlDbType.BigInt).Value = HistoryID
                connection.Open()
                Using reader As SqlDataReader = command.ExecuteReader
                    While reader.Read()
                        TmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_type_name")), "MetaTypeName")
                        TmpRow.Add(Convert.ToInt64(reader.Item("history_id")), "HistoryID")
                        TmpRow.Add(EkFunctions.ReadDbString(reader.Item("meta_value")), "MetaText")
                        ' Added without a key, so several rows with the same meta_type_name can
                        ' all be kept.
                        MainIndex.Add(TmpRow)
                        TmpRow = New Collection
                    End While
                End Using
                Return MainIndex
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Removes a content item's live metadata rows: only those in the current language when
    ''' ContentLanguage isn't -1, otherwise rows in all languages.
    ''' </summary>
    Public Function DeleteContentMetaDataByID(ByVal ContentID As Long) As Boolean
        If (False = EnsureValidLanguage()) Then
            Return False
        End If

        Dim strSql As String = "DELETE FROM content_meta_tbl WHERE content_id = @content_id "
        If m_RequestInfo.ContentLanguage <> -1 Then
            strSql += " AND content_language=@content_language"
        End If

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(strSql, connection)
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                If m_RequestInfo.ContentLanguage <> -1 Then
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
        ' Returns False on every path, including after a successful delete, so the result carries
        ' no outcome.
        Return False
    End Function
    ''' <summary>
    ''' Deletes save_meta_tbl rows for a save ID. Unlike the other deletes, it runs without calling
    ''' EnsureValidLanguage first.
    ''' </summary>
    Public Function DeleteSaveContentMetaDataByID(ByVal SaveID As Long) As Boolean
        Dim strSql As String = "DELETE FROM save_meta_tbl WHERE save_id = @save_id "
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(strSql, connection)
                command.Parameters.Add("@save_id", SqlDbType.BigInt).Value = SaveID
                If m_RequestInfo.ContentLanguage <> -1 Then
                    strSql += " AND content_language=@content_language"
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Deletes edit_meta_tbl rows for a content item, limited to the current language unless
    ''' ContentLanguage is -1.
    ''' </summary>
    Public Function DeleteEditContentMetaDataByID(ByVal ContentID As Long) As Boolean
        If (False = EnsureValidLanguage()) Then
            Return False
        End If
        Dim strSql As String = "DELETE FROM edit_meta_tbl WHERE content_id = @content_id "
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(strSql, connection)
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                If m_RequestInfo.ContentLanguage <> -1 Then
                    strSql &= " AND content_language=@content_language"
                    ' The command was built from the earlier string, so appending to strSql alone
                    ' would leave the command's text unchanged; assigning CommandText here makes
                    ' the language clause take effect.
                    command.CommandText = strSql
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Reads the maximum from the staging link table.
    ''' </summary>
    Public Function GetMaxOrderForStageCollectionID(ByVal nId As Long) As Long
        Return pGetMaxOrderForCollectionID(nId, True)
    End Function
    ''' <summary>
    ''' Reads the maximum from the published link table.
    ''' </summary>
    Public Function GetMaxOrderForCollectionID(ByVal nId As Long) As Long
        Return pGetMaxOrderForCollectionID(nId, False)
    End Function
    ''' <summary>
    ''' Returns the highest order_loc for collection nId, from nav_to_content_stage_tbl when
    ''' bGetStage is True and from nav_to_content_tbl otherwise. It is narrowed to the current
    ''' language unless that is -1. For example, order_loc values 1, 2 and 5 give 5, and no rows
    ''' give 0. A failed language check also gives 0, which callers can't tell apart from an empty
    ''' collection.
    ''' </summary>
    Public Function pGetMaxOrderForCollectionID(ByVal nId As Long, ByVal bGetStage As Boolean) As Long
        Dim ReturnValue As Long
        Dim strSql As String
        Dim iOrder As Integer

        If (False = EnsureValidLanguage()) Then
            Return 0
        End If

        If (bGetStage = True) Then
            strSql = "SELECT MAX(order_loc) AS maxOrderNumber FROM nav_to_content_stage_tbl WHERE nav_id = @nav_id "
        Else
            strSql = "SELECT MAX(order_loc) AS maxOrderNumber FROM nav_to_content_tbl WHERE nav_id = @nav_id "
        End If
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand()
                command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = nId
                If m_RequestInfo.ContentLanguage <> -1 Then
                    strSql &= " AND content_language = @content_language"
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                ' CommandText is set only after the optional language clause, so the command runs
                ' the final string.
                command.CommandText = strSql
                command.Connection = connection
                connection.Open()
                Using reader As SqlDataReader = command.ExecuteReader
                    iOrder = 0
                    While reader.Read()
                        ' MAX over no matching rows still returns one row holding NULL, which
                        ' leaves iOrder at 0.
                        If Not (IsDBNull(reader("maxOrderNumber"))) Then
                            iOrder = reader("maxOrderNumber")
                        End If
                    End While
                    ReturnValue = iOrder
                End Using
            End Using
        End Using
        Return ReturnValue
    End Function


    ''' <summary>
    ''' Lists every collection in nav_tbl by folder_id, taking the folder path from the
    ''' FindFolderPath SQL function named with m_strFunctionPrefix. Returns Nothing, not an empty
    ''' array, when nav_tbl has no rows.
    ''' </summary>
    Public Function GetCollectionList() As CollectionListData()
        Dim sQuery As String = ""
        Dim pageData As CollectionListData() = Nothing
        Dim counter As Integer = 0
        Dim sStatus As String = ""

        sQuery = "SELECT nav_id, nav_name, nav_template, nav_description, folder_id," & m_strFunctionPrefix & "FindFolderPath(folder_id) As folder_path, status, published, approval_method FROM nav_tbl Order by folder_id"
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(sQuery, connection)
                connection.Open()
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        'Populate the info'
                        ReDim Preserve pageData(counter)
                        pageData(counter) = New CollectionListData()
                        pageData(counter).Id = CLng(reader.Item("nav_id"))
                        pageData(counter).Title = EkFunctions.ReadDbString(reader.Item("nav_name"))
                        pageData(counter).Description = EkFunctions.ReadDbString(reader.Item("nav_description"))
                        pageData(counter).Template = EkFunctions.ReadDbString(reader.Item("nav_template"))
                        pageData(counter).FolderId = CLng(reader.Item("folder_id"))
                        pageData(counter).FolderPath = EkFunctions.ReadDbString(reader.Item("folder_path"))

                        sStatus = EkFunctions.ReadDbString(reader.Item("status"))
                        ' An empty status string is reported as "A".
                        If sStatus = "" Then
                            sStatus = "A"
                        End If
                        pageData(counter).Status = sStatus

                        ' Any nonzero approval_method means approval is required.
                        pageData(counter).ApprovalRequired = IIf(EkFunctions.ReadDbWholeNumber(reader.Item("approval_method")) = 0, False, True)
                        counter = counter + 1
                    End While
                End Using
            End Using
        End Using

        Return pageData
    End Function
    ''' <summary>
    ''' Pages and filters collections through cms_getallcollection for the current user, taking page
    ''' size and page index from request. The procedure's output count is written back into
    ''' request.RecordsAffected. Returns an empty array when no rows come back. SearchText must not
    ''' be Nothing, because its Length sizes the parameter.
    ''' </summary>
    Public Function GetCollectionList(ByVal SearchText As String, ByRef request As PageRequestData) As CollectionListData()
        Dim sStatus As String = ""
        Dim lst As New List(Of CollectionListData)
        Using connection As DbConnection = Provider.CreateConnection()
            connection.ConnectionString = m_RequestInfo.ConnectionString
            ' Command is a class member, not a local, so this call replaces whatever command it
            ' held before.
            Command = Provider.CreateCommand()
            Command.Connection = connection
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "cms_getallcollection"
            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("pagesize", request.PageSize, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("pageindex", request.CurrentPage, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("searchtext", SearchText, DbType.String, SearchText.Length, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("recordsaffected", 0, DbType.Int32, 4, ParameterDirection.Output))
            connection.Open()
            ' CloseConnection closes the connection as soon as the reader closes.
            Using reader As DbDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)
                While reader.Read()
                    Dim itm As New CollectionListData()
                    itm.Id = CLng(reader.Item("nav_id"))
                    itm.Title = EkFunctions.ReadDbString(reader.Item("nav_name"))
                    itm.Description = EkFunctions.ReadDbString(reader.Item("nav_description"))
                    itm.Template = EkFunctions.ReadDbString(reader.Item("nav_template"))
                    itm.FolderId = CLng(reader.Item("folder_id"))
                    itm.FolderPath = EkFunctions.ReadDbString(reader.Item("folder_path"))

                    sStatus = EkFunctions.ReadDbString(reader.Item("status"))
                    If sStatus = "" Then
                        sStatus = "A"
                    End If
                    itm.Status = sStatus

                    itm.ApprovalRequired = IIf(EkFunctions.ReadDbWholeNumber(reader.Item("approval_method")) = 0, False, True)
                    lst.Add(itm)
                End While
                reader.Close()
            End Using
            ' The output parameter is read only after the reader is closed, because SQL Server
            ' output values reach the client only once the result rows have been consumed.
            request.RecordsAffected = Command.Parameters("recordsaffected").Value
        End Using
        Return lst.ToArray()
    End Function
    ''' <summary>
    ''' Returns each nav_tbl collection as a keyed row Collection that carries a ContentInfo
    ''' sub-collection of its content items in order_loc order. When selByFolder is True, only
    ''' FolderID's collections are returned, sorted by OrderBy. Otherwise all collections are
    ''' returned by folder_id, and FolderID and OrderBy are ignored.
    ''' </summary>
    Public Function GetAllNavigationInfo(ByVal FolderID As Long, ByVal selByFolder As Boolean, ByVal OrderBy As String) As Collection
        Dim tmpRow As Collection
        Dim LangRow As New Collection
        Dim MainIndex As New Collection
        Dim ContentLangIndex As New Collection
        Dim sql As String
        Dim i As Integer
        Dim sStatus As String = "A"

        sql = "SELECT nav_id, nav_name, nav_template, nav_description, folder_id, recursive, user_id, date_created, last_edit_date, last_edit_lname, last_edit_fname ,status, published, approval_method,dynamic_replication_method FROM nav_tbl "
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand()
                If selByFolder Then
                    sql &= "WHERE (folder_id = @folder_id) "
                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                    sql &= " Order By "
                    ' Each CASE yields NULL unless @order matches it, so at most one key drives
                    ' the sort. For example, "Date" is lowered to "date" and sorts by
                    ' last_edit_date newest first, with nav_name DESC breaking ties. An unknown
                    ' value sorts by nav_name DESC alone, and "id_asc" is the only ascending
                    ' choice.
                    sql &= "  CASE WHEN @order = 'title' THEN nav_name END DESC, "
                    sql &= "  CASE WHEN @order = 'date' THEN last_edit_date END DESC, "
                    sql &= "  CASE WHEN @order = 'collectionid' THEN nav_id END DESC , "
                    sql &= "  CASE WHEN @order = 'name' THEN (last_edit_lname + last_edit_fname) END DESC, "
                    sql &= "  CASE WHEN @order = 'collectiontemplate' THEN nav_template END DESC, "
                    sql &= "  CASE WHEN @order = 'id_asc' THEN nav_id END ASC, "
                    sql &= "  nav_name DESC "
                    ' OrderBy is lowercased so the match against the CASE labels ignores case.
                    command.Parameters.Add("@order", SqlDbType.NVarChar, 25).Value = LCase(OrderBy)
                Else
                    sql &= " ORDER By folder_id"
                End If
                command.CommandText = sql
                command.Connection = connection
                connection.Open()
                Using reader As SqlDataReader = command.ExecuteReader
                    While reader.Read()
                        tmpRow = New Collection
                        tmpRow.Add(Convert.ToInt64(reader.Item("nav_id")), "CollectionID")
                        tmpRow.Add(EkFunctions.ReadDbString(reader.Item("nav_name")), "CollectionTitle")
                        tmpRow.Add(EkFunctions.ReadDbString(reader.Item("nav_template")), "CollectionTemplate")
                        tmpRow.Add(EkFunctions.ReadDbString(reader.Item("nav_description")), "CollectionDescription")
                        tmpRow.Add(Convert.ToInt64(reader.Item("folder_id")), "FolderID")
                        tmpRow.Add(CType(reader.Item("recursive"), Integer), "Recursive")
                        tmpRow.Add(EkFunctions.ReadDbDate(reader.Item("date_created")), "DateCreated")
                        ' The display date is formatted from the date just stored, using the valid
                        ' content language and the user's time zone.
                        tmpRow.Add(EkFunctions.FormatDisplayDate(tmpRow("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                        tmpRow.Add(EkFunctions.ReadDbDate(reader.Item("last_edit_date")), "LastEditDate")
                        tmpRow.Add(EkFunctions.FormatDisplayDate(tmpRow("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                        tmpRow.Add(Convert.ToInt64(reader.Item("user_id")), "UserID")
                        tmpRow.Add(EkFunctions.ReadDbString(reader.Item("last_edit_fname")), "EditorFName")
                        tmpRow.Add(EkFunctions.ReadDbString(reader.Item("last_edit_lname")), "EditorLName")
                        sStatus = EkFunctions.ReadDbString(reader.Item("status"))
                        If sStatus = "" Then
                            sStatus = "A"
                        End If
                        tmpRow.Add(sStatus, "Status")
                        tmpRow.Add(EkFunctions.ReadDbWholeNumber(reader.Item("published")), "Published")
                        ' Any nonzero approval_method means approval is required.
                        tmpRow.Add(IIf(EkFunctions.ReadDbWholeNumber(reader.Item("approval_method")) = 0, False, True), "ApprovalRequired")
                        tmpRow.Add(EkFunctions.ReadDbWholeNumber(reader.Item("dynamic_replication_method")), "EnableReplication")
                        MainIndex.Add(tmpRow)
                    End While
                End Using
                ' The second query reuses the open connection and command only after the first
                ' reader is disposed, since a SqlConnection without MARS can't run a command while
                ' another reader is open.
                If MainIndex.Count Then
                    sql = "SELECT content_id, content_language,order_loc FROM nav_to_content_tbl WHERE nav_id = @nav_id ORDER BY order_loc "
                    command.CommandText = sql
                    For i = 1 To MainIndex.Count
                        ' Clearing removes @folder_id and @order from the first query and the
                        ' previous iteration's @nav_id.
                        command.Parameters.Clear()
                        ' MainIndex is 1-based, and Item("CollectionID") is resolved late-bound on
                        ' the row Collection.
                        command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = MainIndex(i).Item("CollectionID")
                        Using reader2 As SqlDataReader = command.ExecuteReader
                            While reader2.Read()
                                LangRow.Add(Convert.ToInt64(reader2.Item("content_id")), "ContentID")
                                LangRow.Add(CType(reader2.Item("content_language"), Long), "ContentLanguage")
                                LangRow.Add(CType(reader2.Item("order_loc"), Integer), "Order")
                                ContentLangIndex.Add(LangRow)
                                LangRow = New Collection
                            End While
                        End Using
                        ' A collection with no content items still gets an empty ContentInfo
                        ' Collection.
                        MainIndex(i).Add(ContentLangIndex, "ContentInfo")
                        ContentLangIndex = New Collection
                    Next
                End If
                ' The connection is closed on return by the enclosing Using blocks.
                Return MainIndex
            End Using
        End Using
    End Function
End Class
