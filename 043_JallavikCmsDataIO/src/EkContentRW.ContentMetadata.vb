' Reads and writes per-content metadata values in content_meta_tbl, edit_meta_tbl, save_meta_tbl
' and history_meta_tbl. Each method opens its own connection from m_RequestInfo.ConnectionString
' and runs parameterized SQL or a stored procedure. Using blocks dispose everything, so no
' connection state is shared between calls. The readers join each stored row with the type
' definitions from GetMetadataTypes and return per-row Collections keyed by names such as
' "MetaTypeID" and "MetaText". The bulk updates turn those Collections into ContentMetaData
' objects and pass them, serialized as XML, to cms_UpdateContentMetadataBulk. ConvertMetadata
' rewrites stored values in three tables when a type is converted from SrcMetaNameTitle to
' TargMetaNameTitle.
Imports System.IO
Imports System.Xml.Serialization
Imports Jallavik.Cms
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"

#End Region
#Region "Data Retrieval (File and Content Attributes)"

    ''' <summary>
    ''' Saves a new metadata for content.
    ''' </summary>
    ''' <param name="cMeta">cMeta holds Meta Type ID, Content ID, Content Language, and Metadata Value</param>
    ''' <returns>Returns the status of content metadta insertion</returns>
    Public Function AddEditContentMetadata(cMeta As Collection) As Boolean
        ' cMeta must contain the keys MetaTypeID, ContentID, ContentLanguage and MetaText. A
        ' missing key makes the Collection lookup throw, and so does a non-numeric ID passed to
        ' CLng, both before the connection is opened.
        Dim sql As String = "INSERT INTO edit_meta_tbl (meta_type_id, content_id,content_language, meta_value) "
        sql += "VALUES (@meta_type_id,@content_id,@content_language,@meta_value) "
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using comm As New SqlClient.SqlCommand(sql, conn)
                comm.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = CLng(cMeta("MetaTypeID"))
                comm.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(cMeta("ContentID"))
                ' The language written is whatever GetValidLanguage returns for the supplied
                ' value, which may differ from the value the caller put in cMeta.
                comm.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(CInt(cMeta("ContentLanguage")))
                comm.Parameters.Add("@meta_value", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True)
                conn.Open()
                comm.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Saves a new metadata for existing history.
    ''' </summary>
    ''' <param name="cMeta">cMeta holds History ID, and Metadata Value</param>
    ''' <returns>Returns the status of metadta insertion for the history</returns>
    Public Function AddHistoryMetadata(cMeta As Collection) As Boolean
        ' History rows identify the metadata type by name rather than by ID, so the caller
        ' supplies MetaTypeName together with HistoryID and MetaText.
        Dim sql As String = "INSERT INTO history_meta_tbl (meta_type_name, history_id, meta_value) "
        sql += "VALUES (@meta_type_name, @history_id, @meta_value) "
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using comm As New SqlClient.SqlCommand(sql, conn)
                comm.Parameters.Add("@history_id", SqlDbType.BigInt).Value = CLng(cMeta("HistoryID"))
                comm.Parameters.Add("@meta_value", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True)
                ' This parameter is declared with a length of 255, while the length of meta_value
                ' is left for SqlClient to infer from the value.
                comm.Parameters.Add("@meta_type_name", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(CStr(cMeta("MetaTypeName")), -1, True)
                conn.Open()
                comm.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Saves a new metadata for content.
    ''' </summary>
    ''' <param name="cMeta">cMeta holds Meta Type ID, Save ID, and Metadata Value</param>
    ''' <returns>Returns the status of content metadta insertion</returns>
    Public Function AddSaveContentMetadata(cMeta As Collection) As Boolean
        ' The insert supplies no content ID or language; the row is linked to its content only
        ' through save_id.
        Dim sql As String = "INSERT INTO save_meta_tbl (meta_type_id, save_id, meta_value) "
        sql += "VALUES (@meta_type_id, @save_id, @meta_value) "
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using comm As New SqlClient.SqlCommand(sql, conn)
                comm.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = CLng(cMeta("MetaTypeID"))
                comm.Parameters.Add("@save_id", SqlDbType.BigInt).Value = CLng(cMeta("SaveID"))
                comm.Parameters.Add("@meta_value", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True)
                conn.Open()
                comm.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Deletes existing metadata.
    ''' </summary>
    ''' <param name="Id">Id holds Metadata Type</param>
    ''' <returns>Returns the status of Content Metadata deletion</returns>
    Public Function DeleteContentMetadata(Id As Long) As Boolean
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            ' Removes every row of the given type for all content items and languages, not only
            ' the values of one item.
            Using comm As New SqlClient.SqlCommand("DELETE FROM content_meta_tbl WHERE meta_type_id = @meta_type_id", conn)
                comm.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = Id
                conn.Open()
                comm.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Deletes existing metadata while saving.
    ''' </summary>
    ''' <param name="Id">Id holds Metadata Type</param>
    ''' <returns>Returns the status of save Content Metadata deletion</returns>
    Public Function DeleteSaveContentMetadata(Id As Long) As Boolean
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            ' Same scope as DeleteContentMetadata but on save_meta_tbl: every save loses its value
            ' for this type.
            Using comm As New SqlClient.SqlCommand("DELETE FROM save_meta_tbl WHERE meta_type_id = @meta_type_id", conn)
                comm.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = Id
                conn.Open()
                comm.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Deletes existing metadata.
    ''' </summary>
    ''' <param name="Id">Id holds Metadata Type</param>
    ''' <returns>Returns the status of Edit Content Metadata deletion</returns>
    ''' <remarks>In Edit mode existing metadata is only deleted before saving the current edit</remarks>
    Public Function DeleteEditContentMetadata(Id As Long) As Boolean
        ' Same scope again, on edit_meta_tbl: the type's edit values are removed for all content
        ' and languages at once.
        Dim sql As String = "DELETE FROM edit_meta_tbl WHERE meta_type_id = @meta_type_id "
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using comm As New SqlClient.SqlCommand(sql, conn)
                comm.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = Id
                conn.Open()
                comm.ExecuteNonQuery()
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Retrieves metadata attached to SaveID, i.e. metadata of the content saved while in edit mode.
    ''' </summary>
    ''' <param name="SaveID">SaveID holds save id of the Edited Content</param>
    ''' <returns>Returns the Metadata of Edited Content</returns>
    Public Function GetSaveContentMetadata(SaveID As Long) As Collection

        Dim cMeta As New Collection
        Dim cMetaList As New Collection
        Dim cMetaTypes As New Collection
        Dim sql = "SELECT meta_type_id, save_id, meta_value FROM save_meta_tbl WHERE save_id = @save_id "
        Dim cMetaType As New Collection
        ' Type definitions are loaded once per call and indexed by type ID as a string, so each
        ' result row can be enriched without another query.
        cMetaTypes = GetMetadataTypes("name", 0)
        Dim dictMeta As New Dictionary(Of String, Collection)
        For Each cMetaType In cMetaTypes
            ' If GetMetadataTypes returns the same ID more than once, the first definition wins
            ' and later ones are ignored.
            If (Not dictMeta.ContainsKey(CStr(cMetaType("MetaTypeID")))) Then
                dictMeta.Add(CStr(cMetaType("MetaTypeID")), cMetaType)
            End If
        Next
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using comm As New SqlClient.SqlCommand(sql, conn)
                comm.Parameters.Add("@save_id", SqlDbType.BigInt).Value = SaveID
                conn.Open()
                Using dr = comm.ExecuteReader
                    ' The If and Do...Loop While pair handles the row already read, then each
                    ' further row. With no rows, the empty list is returned.
                    If dr.Read Then
                        Do
                            ' A new Collection per row is needed; reusing one object would make
                            ' every list entry the same row.
                            cMeta = New Collection
                            cMeta.Add(Convert.ToInt64(dr("meta_type_id")), "MetaTypeID")
                            cMeta.Add(Convert.ToInt64(dr("save_id")), "SaveID")
                            cMeta.Add(EkFunctions.ReadDbString(dr("meta_value")), "MetaText")
                            ' Rows whose type ID is missing from the loaded definitions keep only
                            ' their three stored fields. Callers must not assume that keys such as
                            ' MetaTypeName are present.
                            If (dictMeta.ContainsKey(CStr(cMeta("MetaTypeID")))) Then
                                Dim _cMetaType As Collection = dictMeta(CStr(cMeta("MetaTypeID")))
                                cMeta.Add(_cMetaType("MetaTypeName"), "MetaTypeName")
                                cMeta.Add(_cMetaType("MetaNameTitle"), "MetaNameTitle")
                                cMeta.Add(_cMetaType("MetaDefault"), "MetaDefault")
                                cMeta.Add(_cMetaType("MetaRequired"), "MetaRequired")
                                cMeta.Add(_cMetaType("MetaTagType"), "MetaTagType")
                                cMeta.Add(_cMetaType("MetaEditable"), "MetaEditable")
                                cMeta.Add(_cMetaType("MetaSeparator"), "MetaSeparator")
                                cMeta.Add(_cMetaType("MetaCaseSensitive"), "MetaCaseSensitive")
                                cMeta.Add(_cMetaType("MetaRemoveDuplicates"), "MetaRemoveDuplicates")
                                cMeta.Add(_cMetaType("MetaAllowSearch"), "MetaAllowSearch")
                                cMeta.Add(_cMetaType("MetaDisplay"), "MetaDisplay")
                                cMeta.Add(_cMetaType("SelectableOnly"), "SelectableOnly")
                                cMeta.Add(_cMetaType("AllowMulti"), "AllowMulti")
                                cMeta.Add(_cMetaType("MetaSelectableText"), "MetaSelectableText")
                                cMeta.Add(_cMetaType("MetaLanguage"), "MetaLanguage")
                                cMeta.Add(_cMetaType("ObjectType"), "ObjectType")
                                cMeta.Add(_cMetaType("MetaDisplayEE"), "MetaDisplayEE")
                            End If
                            ' Results are keyed by type ID. A second row with the same type for
                            ' this save_id would make Collection.Add throw, so each save holds one
                            ' value per type.
                            cMetaList.Add(cMeta, CStr(cMeta("MetaTypeID")))
                        Loop While dr.Read
                    End If
                End Using
            End Using
        End Using
        Return cMetaList
    End Function

    ''' <summary>
    ''' Retrieves a collection of edit metadata attached to ContentID, Metadata will be visible only in edit mode
    ''' </summary>
    ''' <param name="ContentID">ContentID holds Content ID of the Content</param>
    ''' <returns>Returns the Edit Metadata of the Content</returns>
    Public Function GetEditMetadata(ContentID As Long) As Collection
        Dim sql As String
        Dim cMeta As New Collection
        Dim cMetaTypes As New Collection
        Dim cMetaType As New Collection
        Dim cResult As New Collection
        cMetaTypes = GetMetadataTypes("name", 0)
        Dim dictMeta As New Dictionary(Of String, Collection)
        For Each cMetaType In cMetaTypes
            If (Not dictMeta.ContainsKey(CStr(cMetaType("MetaTypeID")))) Then
                dictMeta.Add(CStr(cMetaType("MetaTypeID")), cMetaType)
            End If
        Next
        ' If EnsureValidLanguage fails, the empty collection is returned and no query runs,
        ' although the type lookup above has already been done.
        If Not EnsureValidLanguage() Then
            Return cResult
        End If
        sql = "SELECT meta_type_id, content_id,content_language, meta_value FROM edit_meta_tbl with(nolock) WHERE content_id = @content_id "
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            ' The command is created without text because the SQL gains a language clause only
            ' when ContentLanguage is set. Connection and CommandText are assigned once the string
            ' is final.
            Using comm As New SqlClient.SqlCommand
                comm.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                ' A ContentLanguage of -1 means no language filter, so rows in every language for
                ' the content are read.
                If m_RequestInfo.ContentLanguage <> -1 Then
                    sql += " AND content_language = @content_language"
                    comm.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If

                comm.Connection = conn
                comm.CommandText = sql
                conn.Open()
                Using dr = comm.ExecuteReader
                    If dr.Read Then
                        Do
                            cMeta = New Collection
                            cMeta.Add(Convert.ToInt64(dr("meta_type_id")), "MetaTypeID")
                            cMeta.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                            cMeta.Add(CInt(dr("content_language")), "ContentLanguage")
                            cMeta.Add(EkFunctions.ReadDbString(dr("meta_value")), "MetaText")
                            If (dictMeta.ContainsKey(CStr(cMeta("MetaTypeID")))) Then
                                Dim _cMetaType As Collection = dictMeta(CStr(cMeta("MetaTypeID")))
                                cMeta.Add(_cMetaType("MetaTypeName"), "MetaTypeName")
                                cMeta.Add(_cMetaType("MetaNameTitle"), "MetaNameTitle")
                                cMeta.Add(_cMetaType("MetaDefault"), "MetaDefault")
                                cMeta.Add(_cMetaType("MetaRequired"), "MetaRequired")
                                cMeta.Add(_cMetaType("MetaTagType"), "MetaTagType")
                                cMeta.Add(_cMetaType("MetaEditable"), "MetaEditable")
                                cMeta.Add(_cMetaType("MetaSeparator"), "MetaSeparator")
                                cMeta.Add(_cMetaType("MetaCaseSensitive"), "MetaCaseSensitive")
                                cMeta.Add(_cMetaType("MetaRemoveDuplicates"), "MetaRemoveDuplicates")
                                cMeta.Add(_cMetaType("MetaAllowSearch"), "MetaAllowSearch")
                                cMeta.Add(_cMetaType("MetaDisplay"), "MetaDisplay")
                                cMeta.Add(_cMetaType("SelectableOnly"), "SelectableOnly")
                                cMeta.Add(_cMetaType("AllowMulti"), "AllowMulti")
                                cMeta.Add(_cMetaType("MetaSelectableText"), "MetaSelectableText")
                                cMeta.Add(_cMetaType("MetaLanguage"), "MetaLanguage")
                                cMeta.Add(_cMetaType("ObjectType"), "ObjectType")
                                cMeta.Add(_cMetaType("MetaDisplayEE"), "MetaDisplayEE")
                            End If
                            ' Keyed by type ID. When the request language is -1, rows for
                            ' several languages share a type ID; only the first is kept.
                            If Not cResult.Contains(CStr(cMeta("MetaTypeID"))) Then
                                cResult.Add(cMeta, CStr(cMeta("MetaTypeID")))
                            End If
                        Loop While dr.Read
                    End If
                End Using
            End Using
        End Using
        Return cResult
    End Function

    ''' <summary>
    ''' Updates Existing Metadata.
    ''' </summary>
    ''' <param name="cMetaObj">cMetaObj holds the attached metadata information for the Content</param>
    ''' <returns>Returns the status of updated content metadata</returns>
    Public Function UpdateEditMetadata(cMetaObj As Collection) As Boolean

        If cMetaObj IsNot Nothing AndAlso cMetaObj.Count > 0 Then
            Dim cData As New List(Of ContentMetaData)
            Dim cMeta As New Collection
            Dim ContentId As Long
            Dim language As Integer

            ' The language is checked before any item is converted; on failure nothing is written
            ' and False is returned.
            If Not EnsureValidLanguage() Then
                Return False
            End If
            ' Each item must be a Collection with MetaTypeID, MetaText and ContentID. ContentId
            ' ends up holding the last item's value, so all items should belong to one content.
            For Each cMeta In cMetaObj
                Dim d As New ContentMetaData
                d.Id = CLng(cMeta("MetaTypeID"))
                d.DefaultValue = EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True)
                cData.Add(d)
                ContentId = CLng(cMeta("ContentID"))
            Next
            ' When ContentLanguage is -1, language keeps its Integer default of 0. For example, a
            ' request language of -1 sends languageId 0 to the bulk procedure.
            If m_RequestInfo.ContentLanguage <> -1 Then
                language = m_RequestInfo.ContentLanguage
            End If
            ' Writes through the same bulk procedure as UpdateContentMetadata, but with the
            ' EditTable destination.
            Return Me.UpdateContentMetadataBulk(ContentId, language, cData.ToArray(), EkEnumeration.MetaDestination.EditTable)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Updates metadata type for existing metadata.
    ''' </summary>
    ''' <param name="MetaTypeID">MetaTypeID holds metadata type id</param>
    ''' <param name="SrcMetaNameTitle">SrcMetaNameTitle holds the metadata tag type</param>
    ''' <param name="TargMetaNameTitle">TargMetaNameTitle holds the metadata tag type when updated</param>
    ''' <param name="UpdateMethod">UpdateMethod holds the Metadata usage information</param>
    ''' <param name="MetaLanguage">MetaLanguage holds language id</param>
    ''' <returns>Returns the status of Metadata type change for content</returns>
    Public Function ConvertMetadata(ByVal MetaTypeID As Long, ByVal SrcMetaNameTitle As String, ByVal TargMetaNameTitle As String, ByVal UpdateMethod As String, ByVal MetaLanguage As Integer) As Boolean
        Dim SrcMetaDefault As String = ""
        Dim SrcMetaTagType As Integer = 0
        Dim bUseExistingData As Boolean = False

        ' Only the exact string metadata_use_existing_data_default turns on the value check
        ' applied to the updates further down.
        If ("metadata_use_existing_data_default" = UpdateMethod) Then
            bUseExistingData = True
        End If
        ' Equal source and target titles, or the metadata_use_existing_data method, leave all
        ' stored values untouched and skip the database entirely.
        If (SrcMetaNameTitle = TargMetaNameTitle) Or ("metadata_use_existing_data" = UpdateMethod) Then
            ' no need to change any user data; leave as is
            Return False
        ElseIf ("metadata_use_default" = UpdateMethod) Then
            ' do nothing; use current data
        End If

        ' Reads the type definition for the given language to get its tag type and the default
        ' value that will replace stored values.
        Dim sql As String = "SELECT meta_type_id, meta_name_title, meta_default, meta_tag_type, meta_language FROM metadata_type WHERE meta_type_id = @meta_type_id AND meta_language = @meta_language"
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using comm As New SqlClient.SqlCommand(sql, conn)
                comm.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = MetaTypeID
                comm.Parameters.Add("@meta_language", SqlDbType.Int).Value = MetaLanguage
                conn.Open()
                Using dr As SqlClient.SqlDataReader = comm.ExecuteReader
                    ' Only the first matching row is used. If there is no row, SrcMetaTagType
                    ' stays 0 and no update runs.
                    While (dr.Read())
                        SrcMetaTagType = CInt(dr("meta_tag_type"))
                        SrcMetaDefault = EkFunctions.ReadDbString(dr("meta_default"))
                        Exit While
                    End While
                End Using
                ' Stored values are rewritten only for tag type 100; any other tag type leaves all
                ' three tables unchanged.
                If (SrcMetaTagType = 100) Then	' searchable
                    Dim sql_search As String
                    Dim strTypeCondition As String = ""

                    ' The reader's Using block has already closed it. SqlConnection will not run
                    ' another command while a reader is open on it, so this order matters.
                    sql = "UPDATE content_meta_tbl SET meta_value = @meta_value "
                    sql += " WHERE meta_type_id = @meta_type_id AND content_language = @content_language"
                    ' Parameters are rebuilt because the updates filter on content_language
                    ' instead of meta_language. The same three values then serve all three UPDATE
                    ' statements.
                    comm.Parameters.Clear()
                    comm.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = MetaTypeID
                    comm.Parameters.Add("@content_language", SqlDbType.Int).Value = MetaLanguage

                    comm.Parameters.Add("@meta_value", SqlDbType.NVarChar).Value = SrcMetaDefault
                    ' In existing-data mode, only values that do not fit the target kind are
                    ' replaced by the default. For example, when converting to number, a row
                    ' holding abc has isnumeric 0 and becomes the default, while 42 is kept.
                    ' Targets other than date or number add no condition, so every row of the type
                    ' is overwritten, which also happens whenever this mode is off.
                    If bUseExistingData Then
                        If ("date" = TargMetaNameTitle) Then
                            strTypeCondition = " AND isdate(meta_value) = 0"
                        ElseIf ("number" = TargMetaNameTitle) Then
                            strTypeCondition = " AND isnumeric(meta_value) = 0"
                        End If
                    End If

                    sql += strTypeCondition
                    comm.CommandText = sql
                    comm.ExecuteNonQuery()

                    ' The same default and the same condition are applied to edit_meta_tbl.
                    sql_search = "UPDATE edit_meta_tbl SET meta_value = @meta_value  "
                    sql_search += " WHERE meta_type_id = @meta_type_id AND content_language = @content_language"
                    sql_search = sql_search + strTypeCondition
                    comm.CommandText = sql_search
                    comm.ExecuteNonQuery()

                    sql_search = "UPDATE save_meta_tbl SET meta_value = @meta_value  "
                    ' The inner join limits the update to save rows that have a matching save_tbl
                    ' row. strTypeCondition is appended after the WHERE clause, so it narrows this
                    ' update in the same way as the other two.
                    sql_search += " FROM save_meta_tbl INNER JOIN save_tbl ON save_meta_tbl.save_id = save_tbl.save_id  "
                    sql_search += " WHERE meta_type_id = @meta_type_id AND  content_language = @content_language"
                    sql_search = sql_search + strTypeCondition
                    comm.CommandText = sql_search
                    comm.ExecuteNonQuery()


                End If
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Updates the content metadata objects in bulk.
    ''' </summary>
    ''' <param name="contentId">ContentID holds Content ID of the Content</param>
    ''' <param name="languageId">ContentLanguage holds Content Language of the Content</param>
    ''' <param name="metaData">MetaData holds attached metadata types to the Content</param>
    ''' <param name="destTable">destTable holds destination table content_meta_tbl or edit_meta_tbl</param>
    ''' <returns>Returns False</returns>
    Public Function UpdateContentMetadataBulk(contentId As Long, languageId As Integer, metaData() As ContentMetaData, Optional destTable As Global.Jallavik.Cms.Common.EkEnumeration.MetaDestination = Global.Jallavik.Cms.Common.EkEnumeration.MetaDestination.CmsDataTable) As Boolean
        ' A Nothing or empty array makes no database call.
        If (metaData IsNot Nothing AndAlso metaData.Count > 0) Then
            ' convert to xml collection
            Dim writer As New StringWriter(System.Globalization.CultureInfo.InvariantCulture)
            ' The whole array is serialized into one XML string, so the stored procedure receives
            ' every value in a single call. The element shape is whatever XmlSerializer produces
            ' for ContentMetaData().
            Dim ser As New XmlSerializer(GetType(ContentMetaData()))
            ser.Serialize(writer, metaData)

            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using comm As New SqlClient.SqlCommand("cms_UpdateContentMetadataBulk", conn)
                    comm.CommandType = CommandType.StoredProcedure
                    ' destTable is sent as its integer enum value. CmsDataTable applies when
                    ' callers omit it, while UpdateEditMetadata passes EditTable.
                    comm.Parameters.Add("@destination_table", SqlDbType.Int).Value = destTable
                    comm.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentId
                    comm.Parameters.Add("@language_id", SqlDbType.Int).Value = languageId
                    comm.Parameters.Add("@contentMetadataXML", SqlDbType.Xml).Value = writer.ToString
                    ' The element count is sent as its own parameter, next to the XML.
                    comm.Parameters.Add("@count", SqlDbType.Int).Value = metaData.Length.ToString
                    conn.Open()
                    comm.ExecuteNonQuery()
                End Using
            End Using
        End If

        Return False
    End Function

    ''' <summary>
    ''' Updates Existing Metadata.
    ''' </summary>
    ''' <param name="cMetaObj">cMetaObj holds the attached metadata information for the Content</param>
    ''' <returns>Returns the result of the bulk metadata update</returns>
    Public Function UpdateContentMetadata(cMetaObj As Collection) As Boolean
        Dim cMeta As New Collection
        Dim metaData As New List(Of ContentMetaData)
        Dim ContentId As Long
        Dim language As Integer

        If cMetaObj IsNot Nothing AndAlso cMetaObj.Count > 0 Then
            ' Content ID and language are taken from the first item (Collection indexes start at
            ' 1) and used for every item in the batch.
            Dim metaDataObj As Collection = CType(cMetaObj.Item(1), Collection)
            ContentId = CLng(metaDataObj("ContentID"))
            language = CInt(metaDataObj("ContentLanguage"))
            For Each metaDataObj In cMetaObj
                cMeta = metaDataObj
                Dim d As New ContentMetaData
                ' Values starting with uploadedFiles/ or uploadedImages/ get a leading slash; for
                ' example, uploadedImages/a.png is stored as /uploadedImages/a.png. Any other text
                ' is stored as GetDbString returns it.
                If (EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True).StartsWith("uploadedFiles/") Or EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True).StartsWith("uploadedImages/")) Then
                    d.DefaultValue = CStr("/" & cMeta("MetaText"))

                Else
                    d.DefaultValue = EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True)
                End If

                d.Id = CLng(cMeta("MetaTypeID"))
                metaData.Add(d)
            Next
            ' Writes to the CmsDataTable destination, which is also the bulk method's default
            ' target.
            Return UpdateContentMetadataBulk(ContentId, language, metaData.ToArray(), EkEnumeration.MetaDestination.CmsDataTable)
        Else
            Return False
        End If

    End Function

#End Region

End Class
