' Reads and writes folder-level metadata assignments, content metadata rows, metadata types and
' integrated search folders through parameterized SQL against the request's connection.
' ActivateMetadataToFolder, DeactivateMetadataToFolder and UpdateMetadataToFolder toggle the
' active flag of content_meta_tbl rows for content whose folder inherits metadata from a given
' folder. After the database work they report the changed type ids or names to
' AssetManagementService, but only when EkFunctions.IsContextValid is true.
' UpdateMetadataFolderToContent brings one content item in line with its folder's custom field
' sets, using AddContentMetadata to insert missing rows. A language of -1 on the request means
' every language and drops the language filter; the methods that need a single language fall back
' to DefaultContentLanguage instead.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports Jallavik.Cms.ObjectFactory.Extensions
Imports Jallavik.Cms.Providers
Imports Jallavik.Cms.SqlDbParameter

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Serializer shared by every instance and built once by the list overload of
    ''' AddContentMetadata. It stays Nothing until that first call.
    ''' </summary>
    Private Shared s_contentMetaListSerializer As XmlSerializer

    ''' <summary>
    ''' Inserts one integrated search folder row; each string goes through GetDbString, and each
    ''' parameter's declared size caps the column value it sends.
    ''' </summary>
    Public Function AddIntegratedFolder(integratedFolder As IntegratedFolderData) As Long
        Dim sSql As String = "INSERT INTO integrated_search(directory,extsToExclude,dirsToExclude,extsToInclude,recursive,username,password,absolutePath) VALUES(@directory,@extsToExclude,@dirsToExclude,@extsToInclude,@recursive,@username,@password,@absolutePath) "
        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(sSql, cn)
                cmd.Parameters.Add("@directory", SqlDbType.NVarChar, 256).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(integratedFolder.DirectoryName, -1, True)
                cmd.Parameters.Add("@extsToExclude", SqlDbType.NVarChar, 512).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(integratedFolder.ExcludeFiles, -1, True)
                cmd.Parameters.Add("@dirsToExclude", SqlDbType.NVarChar, 512).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(integratedFolder.ExcludeDirs, -1, True)
                cmd.Parameters.Add("@extsToInclude", SqlDbType.VarChar, 512).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(integratedFolder.IncludeFiles, -1, True)
                cmd.Parameters.Add("@absolutePath", SqlDbType.NVarChar, 512).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(integratedFolder.AbsolutePath, -1, True)
                cmd.Parameters.Add("@username", SqlDbType.VarChar, 512).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(integratedFolder.UserName, -1, True)
                cmd.Parameters.Add("@password", SqlDbType.VarChar, 64).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(integratedFolder.Password, -1, True)
                cmd.Parameters.Add("@recursive", SqlDbType.Bit).Value = integratedFolder.Recursive
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Sets active = 1 on existing content metadata rows of each given type for content in folders
    ''' inheriting from folderId, then reports which types had rows and which did not. Returns False
    ''' on every path.
    ''' </summary>
    Public Function ActivateMetadataToFolder(folderId As Long, metadataTypeID() As Long) As Boolean
        Dim existsUnderLanguage As Boolean
        Dim query As New System.Text.StringBuilder
        Dim metaIds As New System.Text.StringBuilder
        Dim metaIdsToAdd As New System.Collections.Generic.List(Of Long)()
        Dim metaIdsToRemove As New System.Collections.Generic.List(Of Long)()
        Dim metaIdsToUpdate As New System.Collections.Generic.List(Of Long)()
        Dim amService As AssetManagement.AssetManagementService = Nothing
        Dim folderMeta As Global.FolderMetaData
        ' The service object exists only in a valid context, so the notification at the end is
        ' skipped outside one.
        If Common.EkFunctions.IsContextValid Then
            amService = New AssetManagement.AssetManagementService
        End If

        existsUnderLanguage = True

        query = New System.Text.StringBuilder
        query.AppendLine("update m ")
        query.AppendLine("set active = 1 ")
        query.AppendLine("from content_meta_tbl m ")
        query.AppendLine("join content c ")
        query.AppendLine("  on c.content_id = m.content_id ")
        query.AppendLine("  and c.content_language = m.content_language ")
        query.AppendLine("join content_folder_tbl f ")
        query.AppendLine("  on f.folder_id = c.folder_id ")
        query.AppendLine("where meta_type_id = @metadataTypeId ")
        query.AppendLine("and inherit_metadata_from = @folderId ")


        ' With the request language at -1 the filter is left out and rows in every language are
        ' activated; the matching parameter is added under the same condition below.
        If m_RequestInfo.ContentLanguage <> -1 Then
            query.AppendLine("and m.content_language = @languageId ")
        End If


        Using conn As DbConnection = GetDBConnection()
            Using cmd As DbCommand = GetDBCommand(conn, query.ToString())
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("folderId", folderId, DbType.Int64, 4))
                ' The value 0 is only a starting value, because the loop overwrites it for each
                ' type id before running the command.
                cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("metadataTypeId", 0, DbType.Int64, 4))
                If m_RequestInfo.ContentLanguage <> -1 Then
                    cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("languageId", m_RequestInfo.ContentLanguage, DbType.Int64, 4))
                End If

                conn.Open()
                ' One prepared statement and one open connection are reused for every type id,
                ' with only the metadataTypeId value changing between runs.
                cmd.Prepare()

                For Each id In metadataTypeID
                    cmd.Parameters("metadataTypeId").Value = id

                    ' A type whose update touched no row has no content_meta_tbl rows under this
                    ' folder yet, so it goes to the added list; any other count marks it as
                    ' updated. For example, ids {4, 9} where only 9 has rows give added {4} and
                    ' updated {9}.
                    If cmd.ExecuteNonQuery() = 0 Then
                        metaIdsToAdd.Add(id)
                    Else
                        metaIdsToUpdate.Add(id)
                    End If
                Next

            End Using
        End Using


        ' Called after the connection is closed, so the crawl date update runs outside the loop
        ' above.
        UpdateLastCrawlDateForMetadata(folderId)

        'set metadata into workarea
        folderMeta = New Global.FolderMetaData
        ' The removed list is passed along as an array even though this method adds nothing to it.
        folderMeta.AddedMetaIds = metaIdsToAdd.ToArray
        folderMeta.UpdatedMetaIds = metaIdsToUpdate.ToArray
        folderMeta.RemovedMetaIds = metaIdsToRemove.ToArray
        folderMeta.LanguageId = m_RequestInfo.ContentLanguage
        folderMeta.FolderId = folderId
        folderMeta.ActualFolderId = folderId
        ' The service receives the folder id as both FolderId and ActualFolderId, together with
        ' the request language, which may be -1.
        If amService IsNot Nothing Then
            amService.UpdateMetaDataForFolder(folderMeta)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sets active = 0 on content metadata rows of the given types for content in folders
    ''' inheriting from folderId. Returns False both for an empty id array and after the updates
    ''' run. With callRemoveFrom set to False, the asset management notification is suppressed.
    ''' </summary>
    Public Function DeactivateMetadataToFolder(folderId As Long, metadataTypeID() As Long, Optional callRemoveFrom As Boolean = True) As Boolean
        Dim type_names As New System.Collections.Generic.List(Of String)()
        Dim query As New System.Text.StringBuilder
        Dim deleteQuery As New System.Text.StringBuilder
        Dim result = True

        ' An empty array returns at once, so no names are read, the crawl date is not touched and
        ' no service call is made.
        If metadataTypeID.Length = 0 Then
            Return False
        End If

        ' The type names are read before any row is deactivated because the notification at the
        ' end matches types by name, not by id.
        query.Append("SELECT meta_name from metadata_type ")
        query.Append(" WHERE meta_type_id in (select id from dbo.splitid(@meta_type_ids, ',')) ")

        ' build a concatenated list of the metadata type ids so that we can get the names
        ' of the metadata types being deactivated.
        Dim metaTypeIdList = New System.Text.StringBuilder
        ' Joins the ids with commas for dbo.splitid, so {5, 9, 12} becomes "5,9,12" and a single
        ' id gives just "5".
        If metadataTypeID.Length > 0 Then
            metaTypeIdList.Append(metadataTypeID(0))
        End If
        For count As Integer = 1 To metadataTypeID.Length - 1
            metaTypeIdList.Append(",")
            metaTypeIdList.Append(metadataTypeID(count))
        Next

        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand
                cmd.Parameters.Add("@meta_type_ids", SqlDbType.NVarChar).Value = metaTypeIdList.ToString()
                ' The language clause is appended before CommandText is assigned below; appending
                ' it after that assignment would leave it out of the executed query.
                If m_RequestInfo.ContentLanguage <> -1 Then
                    query.Append(" AND meta_language= @meta_language")
                    cmd.Parameters.Add("@meta_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If

                cmd.Connection = conn
                cmd.CommandText = query.ToString()
                conn.Open()
                ' The reader must be disposed before the same command runs the update statements
                ' in the loop.
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        type_names.Add(CStr(dr(0)))
                    End While
                End Using
                ' Parameters are cleared and rebuilt for each id because the command switches from
                ' the select, with its @meta_type_ids list, to a per-type update.
                For Each lngId As Long In metadataTypeID
                    deleteQuery = New System.Text.StringBuilder
                    cmd.Parameters.Clear()
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        ' Same update as the else branch, narrowed to one content_language; with
                        ' the request language at -1 every language's rows are deactivated.
                        deleteQuery.Append("update content_meta_tbl set active = 0 where meta_type_id = @meta_type_id and content_language = @content_language and content_id in (select content_id from content where folder_id in (select folder_id from content_folder_tbl where inherit_metadata_from = @inherit_metadata_from))")
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    Else
                        deleteQuery.Append("update content_meta_tbl set active = 0 where meta_type_id = @meta_type_id and content_id in (select content_id from content where folder_id in (select folder_id from content_folder_tbl where inherit_metadata_from = @inherit_metadata_from))")
                    End If

                    cmd.Parameters.Add("@inherit_metadata_from", SqlDbType.BigInt).Value = folderId
                    cmd.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = lngId
                    cmd.CommandText = deleteQuery.ToString

                    cmd.ExecuteNonQuery()
                Next

                ' Set once the loop completes, so the value returned for a non-empty id array is
                ' False.
                result = False
            End Using
        End Using


        UpdateLastCrawlDateForMetadata(folderId)

        ' UpdateMetadataToFolder passes False here, so its own UpdateMetaDataForFolder call is the
        ' only service notification in that path.
        If callRemoveFrom AndAlso Common.EkFunctions.IsContextValid() Then
            Dim amService As New AssetManagement.AssetManagementService

            Dim removeData = New Global.RemoveMetaDataServerData
            removeData.DataType = Global.VarEnum.MetadataTypeData
            removeData.Language = m_RequestInfo.ContentLanguage

            ' MetaID is -1 and FolderId is the folder, so the service gets the folder and the
            ' names of the types read above rather than a single metadata id.
            removeData.MetaID = -1
            removeData.FolderId = folderId
            removeData.MetaNames = type_names.ToArray()

            amService.RemoveMetadataType(CType(removeData, Global.RemoveMetaDataServerData))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Compares the custom field sets that apply to the folder now with the sets of the source that
    ''' its parent folder inherits from. It then deactivates rows for the sets found only on the
    ''' current side and reports the set differences to the asset management service.
    ''' </summary>
    Public Function UpdateMetadataToFolder(folderId As Long) As Boolean


        Dim folderMeta = New Global.FolderMetaData
        Dim amService As AssetManagement.AssetManagementService = Nothing
        Dim oldFolderId As Long
        Dim query As String
        ' The service is created first but only called after the comparison and deactivation are
        ' finished.
        If Common.EkFunctions.IsContextValid Then
            amService = New AssetManagement.AssetManagementService
        End If
        Dim oldMetadataTypeIdList As New System.Collections.Generic.List(Of Long)()
        Dim metaIdsToRemove As New System.Collections.Generic.List(Of Long)()
        Dim customFieldSetIdToAdd As New System.Collections.Generic.List(Of Long)()
        Dim customFieldSetIdToUpdate As New System.Collections.Generic.List(Of Long)()
        Dim customFieldSetIdNext As New System.Collections.Generic.List(Of Long)()
        Dim parentFolderID As Long = -1


        ' The current sets are the folder's own rows in custom_field_folder_tbl, filtered to the
        ' request language unless it is -1.
        query = "select custom_field_set_id, lang_id from custom_field_folder_tbl where folder_id = @folder_id"
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderId
                If m_RequestInfo.ContentLanguage <> -1 Then
                    query += " and lang_id = @lang_id"
                    cmd.Parameters.Add("@lang_id", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                query = query
                cmd.Connection = conn
                cmd.CommandText = query
                conn.Open()
                Using dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While dataReader.Read
                        customFieldSetIdNext.Add(CType(dataReader("custom_field_set_id"), Long))

                    End While

                End Using
                ' When the folder has no sets of its own, the sets come from its
                ' inherit_metadata_from folder. If that row is missing, parentFolderID stays at
                ' folderId and the same empty lookup is repeated.
                If customFieldSetIdNext.Count <= 0 Then

                    parentFolderID = folderId

                    ' The lookup is by folder id alone, so the loop keeps the last value read and
                    ' no language filter applies to it.
                    query = " Select inherit_metadata_from  from content_folder_tbl  where folder_id = @folder_id "
                    cmd.Parameters.Clear()
                    cmd.CommandText = query
                    cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderId
                    Using dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        If dataReader.HasRows = True Then
                            While dataReader.Read

                                parentFolderID = dataReader.GetInt64(0)
                            End While
                        End If
                    End Using
                    ' The parameters were cleared above, so both @folder_id, now pointing at the
                    ' inherit source, and the optional @lang_id are added again.
                    query = "select custom_field_set_id, lang_id from custom_field_folder_tbl where folder_id = @folder_id "
                    cmd.Parameters.Clear()

                    cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = parentFolderID
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        query += " and lang_id = @lang_id "
                        cmd.Parameters.Add("@lang_id", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    cmd.CommandText = query
                    Using parentdataReader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While parentdataReader.Read
                            customFieldSetIdNext.Add(CType(parentdataReader("custom_field_set_id"), Long))
                        End While
                    End Using
                End If
                cmd.Parameters.Clear()

                ' The old sets belong to the folder that this folder's parent inherits from. The
                ' nested selects go from folder_id to parent_id to that parent's
                ' inherit_metadata_from, and then to its custom_field_folder_tbl rows.
                query = "select custom_field_set_id, lang_id,folder_id from custom_field_folder_tbl where folder_id = (select content_folder_tbl.inherit_metadata_from from content_folder_tbl where content_folder_tbl.folder_id = (select content_folder_tbl.parent_id from content_folder_tbl where folder_id = @folder_id ))"
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderId
                If m_RequestInfo.ContentLanguage <> -1 Then
                    query += " and lang_id = @lang_id"
                    cmd.Parameters.Add("@lang_id", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                cmd.CommandText = query
                Using dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While dataReader.Read
                        folderMeta = New Global.FolderMetaData
                        ' The query compares folder_id with a single value, so every row
                        ' carries the same folder_id. If no rows are returned, oldFolderId
                        ' is read from the inherit source below.
                        oldFolderId = CType(dataReader("folder_id"), Long)
                        oldMetadataTypeIdList.Add(CType(dataReader("custom_field_set_id"), Long))
                    End While
                End Using
                ' With no old sets, oldFolderId is still taken from the parent's inherit source.
                ' If that is null or missing, oldFolderId keeps its default of 0.
                If oldMetadataTypeIdList.Count = 0 Then
                    cmd.CommandText = "select content_folder_tbl.inherit_metadata_from from content_folder_tbl where content_folder_tbl.folder_id = (select content_folder_tbl.parent_id from content_folder_tbl where folder_id = @folder_id )"
                    Dim inheritSource As Object = cmd.ExecuteScalar()
                    If inheritSource IsNot Nothing AndAlso Not IsDBNull(inheritSource) Then
                        oldFolderId = CLng(inheritSource)
                    End If
                End If
            End Using
        End Using

        ' Sets present now but absent from the old list are marked for removal. For current {3,4}
        ' and old {4,7}, 3 is removed and 7 is added, while 4 appears in neither list.
        For Each metaId As Long In customFieldSetIdNext
            If oldMetadataTypeIdList.Contains(metaId) = False Then
                metaIdsToRemove.Add(metaId)
            End If
        Next
        ' Sets present only in the old list are reported as added; no database rows are written
        ' for them here.
        For Each metaId As Long In oldMetadataTypeIdList
            If customFieldSetIdNext.Contains(metaId) = False Then
                customFieldSetIdToAdd.Add(metaId)
            End If
        Next
        ' Deactivation is scoped to content under folders inheriting from oldFolderId, and False
        ' keeps DeactivateMetadataToFolder from notifying the service. An empty removal list makes
        ' that call return before doing any work.
        DeactivateMetadataToFolder(oldFolderId, metaIdsToRemove.ToArray(), False)

        ' The updated list is never filled in this method, so the service gets an empty array for
        ' it.
        folderMeta.AddedMetaIds = customFieldSetIdToAdd.ToArray
        folderMeta.UpdatedMetaIds = customFieldSetIdToUpdate.ToArray
        folderMeta.RemovedMetaIds = metaIdsToRemove.ToArray
        folderMeta.LanguageId = m_RequestInfo.ContentLanguage
        folderMeta.FolderId = folderId
        folderMeta.ActualFolderId = folderId

        If amService IsNot Nothing Then
            amService.UpdateMetaDataForFolder(folderMeta)
        End If

    End Function

    ''' <summary>
    ''' Aligns one content item's metadata rows, in one language, with the custom field sets of its
    ''' folder. It inserts any missing rows and then switches rows on or off to match the sets of
    ''' the folder's inherit source. It throws DataException if rows are still missing at the end,
    ''' and otherwise returns False.
    ''' </summary>
    Public Function UpdateMetadataFolderToContent(ByVal Id As Long, ByVal FolderId As Long, ByVal ContentLanguage As Integer) As Boolean
        If Not EnsureValidLanguage() Then
            Return False
        End If

        Dim sSql As String
        Dim missingMetaSql As String
        Dim cMeta As Microsoft.VisualBasic.Collection
        Dim folderBasedMetadata As New List(Of Integer)
        Dim parentFolderID As Long = -1

        ' A single concrete language is needed because every query below filters on it; -1 becomes
        ' the default content language.
        If ContentLanguage = -1 Then
            ContentLanguage = m_RequestInfo.DefaultContentLanguage
        End If

        ' Finds the folder's sets in this language for which the content has no content_meta_tbl
        ' row. Set id -1 is excluded, so a set with that id is never inserted or reported as
        ' missing. The same text is reused for the final check.
        missingMetaSql = " Select custom_field_set_id  from custom_field_folder_tbl  where Not exists (select meta_type_id  from content_meta_tbl  where content_id = @content_id and content_language = @content_language  and meta_type_id = custom_field_set_id) and folder_id = @folder_id and lang_id = @lang_id and custom_field_set_id != -1 "

        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(missingMetaSql, cn)
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                cmd.Parameters.Add("@lang_id", SqlDbType.Int).Value = ContentLanguage
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                cn.Open()
                Using dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If dataReader.HasRows = True Then
                        While dataReader.Read
                            folderBasedMetadata.Add(CInt(dataReader.GetInt64(0)))
                        End While
                    End If
                    dataReader.Close()
                End Using
                ' Each missing set is inserted through the Collection overload of
                ' AddContentMetadata, which opens its own connection. Because that overload reads
                ' no "Active" key here, each row gets whatever the type's collection holds, and
                ' otherwise active 0.
                If folderBasedMetadata.Count > 0 Then
                    For Each metadataId As Integer In folderBasedMetadata
                        cMeta = GetMetadataTypeByID(metadataId)
                        ' The type's default value becomes the row's text, so a new row starts
                        ' with MetaDefault.
                        cMeta.Add(Id, "ContentID")
                        cMeta.Add(cMeta("MetaDefault"), "MetaText")
                        AddContentMetadata(cMeta)
                    Next
                End If
                ' The folder stands as its own source unless content_folder_tbl gives an
                ' inherit_metadata_from value, in which case the last value read is used.
                parentFolderID = FolderId
                sSql = " Select inherit_metadata_from  from content_folder_tbl  where folder_id = @folder_id"
                cmd.Parameters.Clear()
                cmd.CommandText = sSql
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                Using dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If dataReader.HasRows = True Then
                        While dataReader.Read
                            parentFolderID = dataReader.GetInt64(0)
                        End While
                    End If
                End Using
                ' Activation is driven by the inherit source's sets, while the insertions above
                ' and the check below use the folder's own sets.
                sSql = "update content_meta_tbl set active = 1 where content_id = @content_id and content_language = @content_language  and  meta_type_id in (select custom_field_set_id from custom_field_folder_tbl where folder_id =  @folder_id)"
                cmd.Parameters.Clear()
                cmd.CommandText = sSql
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = parentFolderID
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                cmd.ExecuteNonQuery()
                ' The parameters set for the previous statement are reused unchanged here, so this
                ' must stay directly after it without a Clear. Every row whose type is outside the
                ' source's sets is switched off.
                sSql = "update content_meta_tbl set active = 0 where content_id = @content_id and content_language = @content_language and  meta_type_id not in (select custom_field_set_id from custom_field_folder_tbl where folder_id = @folder_id)"
                cmd.CommandText = sSql
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
                ' Reruns the missing-row query with the original folder and language; any row
                ' still returned means the insertions did not cover every set.
                cmd.CommandText = missingMetaSql
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                cmd.Parameters.Add("@lang_id", SqlDbType.Int).Value = ContentLanguage
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                Using dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If dataReader.HasRows = True Then
                        ' Thrown after the insertions and the two updates have already run, so
                        ' those changes are not rolled back here.
                        Throw New DataException("Error moving metadata.")
                    End If
                    dataReader.Close()
                End Using
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Copies the folder's private_content flag onto one content row in the given language, stamps
    ''' last_crawl_date with the UTC time, then calls UpdatePrivate for the content id. Returns
    ''' False.
    ''' </summary>
    Public Function UpdatePrivateContent(ByVal Id As Long, ByVal FolderId As Long, ByVal ContentLanguage As Integer) As Boolean
        If Not EnsureValidLanguage() Then
            Return False
        End If

        ' If the folder has no row, the subquery yields null and that null is written to
        ' private_content.
        Dim sSql As String = "update content set private_content = (select private_content from content_folder_tbl where folder_id = @folder_id),last_crawl_date = GETUTCDATE() where content_id = @content_id and content_language = @content_language"

        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(sSql, cn)
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Runs after the connection above is closed and receives only the content id, not the
        ' language.
        UpdatePrivate(Id)

        Return False
    End Function

    ''' <summary>
    ''' Deletes a metadata type for the request language, or in every language when that is -1. The
    ''' dependent content metadata stores and field assignments are removed first, then the service
    ''' and the type cache are updated. Returns False.
    ''' </summary>
    Public Function DeleteMetadataType(ByVal Id As Long) As Boolean
        Dim sSql As String
        Dim name As String
        Dim queryAdd As String
        sSql = "SELECT meta_name from metadata_type "


        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand
                queryAdd = " WHERE meta_type_id = @meta_type_id "
                cmd.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = Id

                If m_RequestInfo.ContentLanguage <> -1 Then
                    queryAdd += " AND meta_language=@meta_language "
                    cmd.Parameters.Add("@meta_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If

                sSql += queryAdd
                cmd.Connection = cn
                cmd.CommandText = sSql
                cn.Open()
                ' The name is read before anything is deleted because the service notification
                ' needs it afterward. If no row matches, ExecuteScalar returns Nothing, ToString
                ' throws, and none of the deletions run.
                name = cmd.ExecuteScalar().ToString()
            End Using
        End Using
        ' These removals run before the metadata_type row is deleted, each through its own helper,
        ' and none is scoped by language here.
        DeleteSaveContentMetadata(Id)
        DeleteEditContentMetadata(Id)
        DeleteContentMetadata(Id)
        DelMetaFldAssignByField(Id)

        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand
                ' Uses the same language condition as the name lookup, so the row deleted is the
                ' one whose name was read.
                sSql = "DELETE FROM metadata_type WHERE meta_type_id = @meta_type_id"

                cmd.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = Id
                If m_RequestInfo.ContentLanguage <> -1 Then
                    sSql += " AND meta_language=@meta_language"
                    cmd.Parameters.Add("@meta_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                cmd.Connection = cn
                cmd.CommandText = sSql
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' The notification and the cache invalidation both run only in a valid context; outside
        ' one, cached type collections keep their old contents.
        If Common.EkFunctions.IsContextValid Then
            Dim amService As AssetManagement.AssetManagementService = New AssetManagement.AssetManagementService

            Dim removeData = New Global.RemoveMetaDataServerData
            removeData.DataType = Global.VarEnum.MetadataTypeData
            removeData.Language = m_RequestInfo.ContentLanguage
            removeData.MetadataText = name
            removeData.MetaName = name
            removeData.OldMetaName = name

            ' MetaID and FolderId of -1 and no name list make the service act on the single name
            ' set above rather than on a folder.
            removeData.MetaID = -1
            removeData.FolderId = -1
            removeData.MetaNames = Nothing

            amService.RemoveMetadataType(CType(removeData, Global.RemoveMetaDataServerData))

            ' clear metadatatype cache after deleted metadatatype
            Common.Cache.RequestCache(Of Microsoft.VisualBasic.Collection).Invalidate("urn:Jallavik.EkContentRW.GetMetadataTypes")
        End If

        ' Called on every successful path, whether or not the context was valid.
        OnAfterDeleteMetaDataType(Id)
        Return False
    End Function

    ''' <summary>
    ''' Deletes one integrated search folder row by id; a missing id is a no-op, and the method
    ''' returns False.
    ''' </summary>
    Public Function DeleteIntegratedFolder(ByVal Id As Long) As Boolean

        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand("DELETE FROM integrated_search WHERE integrated_id = @integrated_id", cn)
                cmd.Parameters.Add("@integrated_id", SqlDbType.BigInt).Value = Id
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Serializes the metadata list to XML and passes it, with its length and the target table, to
    ''' the cms_AddContentMetadata stored procedure. A null or empty list returns False without
    ''' touching the database, and so does a completed call.
    ''' </summary>
    Public Function AddContentMetadata(contentId As Long, languageId As Long, ByRef metaList() As ContentMetaData, Optional destination As Common.EkEnumeration.MetaDestination = CType(0, Common.EkEnumeration.MetaDestination)) As Boolean
        If metaList Is Nothing OrElse metaList.Count = 0 Then
            Return False
        End If
        ' Ids below 1 fall back to the request language, and a request language of -1 falls back
        ' again to the default. For example, 0 with a request language of -1 ends up as
        ' DefaultContentLanguage.
        If languageId < 1 Then
            languageId = m_RequestInfo.ContentLanguage
        End If
        If languageId = -1 Then
            languageId = m_RequestInfo.DefaultContentLanguage
        End If

        ' Copied to a local first so that a serializer stored by another call is used as is, and a
        ' new one is built only while the shared field is still Nothing.
        Dim serializerMeta As XmlSerializer = s_contentMetaListSerializer
        If serializerMeta Is Nothing Then
            ' An XmlSerializer built with attribute overrides generates a new serialization
            ' assembly each time it is constructed, so it is built once and kept in the shared
            ' field.
            Dim xOver As XmlAttributeOverrides = New XmlAttributeOverrides()
            Dim ignoreAttributes As XmlAttributes = New XmlAttributes()
            ignoreAttributes.XmlIgnore = True

            ' Every property of ContentMetaData except Id, DefaultValue and Name gets an XmlIgnore
            ' override, so the XML sent to the procedure carries only those three values per
            ' entry.
            For Each pInfo As PropertyInfo In GetType(ContentMetaData).GetProperties
                If Not pInfo.Name.Equals("Id", StringComparison.OrdinalIgnoreCase) _
                    AndAlso Not pInfo.Name.Equals("DefaultValue", StringComparison.OrdinalIgnoreCase) _
                    AndAlso Not pInfo.Name.Equals("Name", StringComparison.OrdinalIgnoreCase) Then

                    ignoreAttributes.XmlElements.Add(New XmlElementAttribute(pInfo.Name))
                    xOver.Add(GetType(ContentMetaData), pInfo.Name, ignoreAttributes)

                End If
            Next

            ' The root type is the array ContentMetaData(), matching the metaList parameter that
            ' is serialized below.
            serializerMeta = New XmlSerializer(GetType(ContentMetaData()), xOver)
            s_contentMetaListSerializer = serializerMeta
        End If
        ' Invariant culture keeps numbers in the XML independent of the server's regional
        ' settings.
        Dim writerMeta As StringWriter = New StringWriter(System.Globalization.CultureInfo.InvariantCulture)
        serializerMeta.Serialize(writerMeta, metaList)

        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand("cms_AddContentMetadata", cn)
                cmd.CommandType = CommandType.StoredProcedure

                ' parameters
                cmd.Parameters.Add("@destination_table", SqlDbType.Int).Value = destination
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentId
                cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = languageId
                cmd.Parameters.Add("@contentMetadataXML", SqlDbType.Xml).Value = writerMeta.ToString
                ' The count is sent as a string and converted to Int by SqlClient; it equals the
                ' number of entries serialized into the XML.
                cmd.Parameters.Add("@count", SqlDbType.Int).Value = metaList.Length.ToString

                ' execute 
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Inserts one content_meta_tbl row from a Collection. It needs the keys MetaTypeID, ContentID
    ''' and MetaText, and it reads ContentLanguage and Active only when they are present. Returns
    ''' False.
    ''' </summary>
    Public Function AddContentMetadata(ByVal cMeta As Microsoft.VisualBasic.Collection) As Boolean
        If Not EnsureValidLanguage() Then
            Return False
        End If

        Dim sSql As String
        Dim lLanguage As Integer
        Dim active As Integer = 0

        ' The language comes from the collection when given, else from the request; -1 from either
        ' source becomes the default language.
        If Common.EkFunctions.DoesKeyExist(cMeta, "ContentLanguage") Then
            lLanguage = CInt(cMeta("ContentLanguage"))
        Else
            lLanguage = m_RequestInfo.ContentLanguage
        End If

        If lLanguage = -1 Then
            lLanguage = m_RequestInfo.DefaultContentLanguage
        End If

        ' Without an "Active" key the row is inserted inactive (0); any value given is converted
        ' to an integer.
        If Common.EkFunctions.DoesKeyExist(cMeta, "Active") Then
            active = Convert.ToInt32(cMeta("Active"))
        End If

        ' A plain insert with no existence check, so calling it twice for the same type, content
        ' and language tries to add a second row.
        sSql = "INSERT INTO content_meta_tbl (meta_type_id, content_id, content_language,meta_value,active) "
        sSql += "VALUES (@meta_type_id, @content_id, @content_language,@meta_value,@active) "

        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(sSql, cn)
                cmd.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = CLng(cMeta("MetaTypeID"))
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(cMeta("ContentID"))
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = lLanguage
                cmd.Parameters.Add("@meta_value", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(CStr(cMeta("MetaText")), -1, True)
                cmd.Parameters.Add("@active", SqlDbType.Int).Value = active
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Return False
    End Function

End Class
