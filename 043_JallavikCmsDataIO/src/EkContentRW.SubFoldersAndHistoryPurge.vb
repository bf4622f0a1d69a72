' Reads and maintains folder, content-history, library and navigation-collection rows for content
' items, as part of the EkContentRW class. Most statements open a fresh SqlConnection from
' m_RequestInfo.ConnectionString, run one command and close it, so separate steps inside one
' method do not share a transaction. Methods that filter by language first call
' EnsureValidLanguage, then add a content_language condition only when
' m_RequestInfo.ContentLanguage is not -1; with -1 they act on every language. Lists of ids travel
' between SQL and code as comma-separated strings, which the SQL side expands with dbo.splitid
' inside an IN clause.
#Region " Imports "
Imports System
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.XmlConfig
Imports Jallavik.Cms.Interfaces.ContentType
Imports Jallavik.Cms.Instrumentation

#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"
#End Region

    ''' <summary>
    ''' Wraps GetAllSubFolderIds and turns its comma-separated result into a Collection of Long
    ''' values with no keys, kept in the order they appear in the string.
    ''' </summary>
    Public Function GetAllSubFolderIdsCol(ByVal FolderId As Long, Optional ByVal FolderDescription As String = "") As Microsoft.VisualBasic.Collection
        GetAllSubFolderIdsCol = Nothing
        Dim col As Microsoft.VisualBasic.Collection = Nothing
        Dim ResultItem As Object
        Dim arrFolders() As String
        Dim strFolderIDs As String
        Dim tmpStr As String
        Try
            col = New Microsoft.VisualBasic.Collection
            ' The optional FolderDescription is passed straight through, so the filtered list from
            ' the second query in GetAllSubFolderIds is what ends up in the collection.
            strFolderIDs = GetAllSubFolderIds(FolderId, FolderDescription)
            ' Splitting an empty result gives one empty element, which the blank check below
            ' drops, so a folder with no matches yields an empty collection rather than Nothing.
            arrFolders = strFolderIDs.Split(",")
            For Each ResultItem In arrFolders
                tmpStr = ResultItem
                If Not ResultItem Is Nothing Then
                    If Not Trim(tmpStr).Length = 0 Then
                        ' Anything non-numeric after trimming is skipped instead of failing the
                        ' CType conversion; for example "5, 7,x" yields 5 and 7.
                        If EkFunctions.IsNumeric(ResultItem) Then
                            col.Add(CType(tmpStr, Long), vbNullString, Nothing, Nothing)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Because the assignment sits in Finally, the function's return value is set to
            ' whatever was collected before any exception, even though the catch block hands the
            ' exception to EkException.ThrowException first.
            GetAllSubFolderIdsCol = col
        End Try
    End Function

    ''' <summary>
    ''' Loads the whole folder table into memory as FolderID/ParentID pairs, lets
    ''' GetAllSubFolderIdsRecussion build a comma-separated id string from lStartingFolder, and
    ''' optionally narrows that string to folders whose description contains FolderDescription.
    ''' </summary>
    Public Function GetAllSubFolderIds(ByVal lStartingFolder As Long, Optional ByVal FolderDescription As String = "") As String
        Dim rsList As New Collection
        Dim rsFolder As New Collection
        Dim strFolders As String = ""
        Dim sSql As String

        Try
            ' No WHERE clause: every folder row is read once so the recursion can walk parent
            ' links in memory instead of querying per level.
            sSql = "SELECT folder_id, parent_id FROM content_folder_tbl "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            ' Each row becomes its own small Collection keyed "FolderID" and
                            ' "ParentID"; a new instance is created after each Add to rsList, so
                            ' entries never share the same object.
                            rsFolder.Add(Convert.ToInt64(dr.Item("folder_id")), "FolderID", Nothing, Nothing)
                            rsFolder.Add(Convert.ToInt64(dr.Item("parent_id")), "ParentID", Nothing, Nothing)
                            ' The outer key is the folder id converted to a string key; a second
                            ' row with the same folder_id would make Add throw an
                            ' ArgumentException, which reaches the catch block.
                            rsList.Add(rsFolder, rsFolder.Item("FolderID"), Nothing, Nothing)
                            rsFolder = New Collection
                        Loop
                    End Using
                End Using
            End Using

            ' strFolders is passed ByRef-style as the accumulator; whatever the recursion appends
            ' is trimmed below.
            Call GetAllSubFolderIdsRecussion(rsList, lStartingFolder, strFolders)
            If strFolders.Length > 0 Then
                ' Drops the final character of the accumulated string, so a list ending in a
                ' separator such as "5,7," becomes "5,7".
                strFolders = Left(strFolders, strFolders.Length - 1)
            End If

            'filter folders
            If (FolderDescription.Length > 0) Then
                ' Re-queries only the ids already found, so the filter can remove folders but
                ' never add ones outside the starting folder's subtree.
                sSql = "SELECT folder_id FROM content_folder_tbl "
                sSql += " WHERE (folder_id IN (select id from dbo.splitid(@folder_id, ','))) "
                sSql += " AND ( folder_description LIKE @folder_description)"
                Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlCommand(sSql, conn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.Add("@folder_id", SqlDbType.NVarChar).Value = strFolders
                        ' The description is wrapped in % on both sides, making this a contains
                        ' match; for example "news" matches a folder described as "Latest news
                        ' page".
                        cmd.Parameters.Add("@folder_description", SqlDbType.NVarChar).Value = "%" & FolderDescription & "%"
                        conn.Open()

                        Using dr As SqlDataReader = cmd.ExecuteReader()
                            ' The unfiltered list is discarded here; if no row matches, strFolders
                            ' ends up empty and the trimming step below is skipped.
                            strFolders = ""
                            Do While dr.Read()
                                strFolders += dr.Item("folder_id") & ","
                            Loop
                        End Using
                    End Using
                End Using
                If strFolders.Length > 0 Then
                    strFolders = Left(strFolders, strFolders.Length - 1)
                End If
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            rsFolder = Nothing
            rsList = Nothing
        End Try
        Return strFolders
    End Function

    ''' <summary>
    ''' Looks up folders by name and returns a collection of FolderID/ParentID pairs keyed by
    ''' folder id. Only non-blank names become parameters, and their conditions are joined with
    ''' OR.
    ''' </summary>
    Public Function GetAllFoldersWithNames(ByRef strFolderNames As String()) As Microsoft.VisualBasic.Collection
        ' rsItem holds one folder's FolderID/ParentID pair and is replaced after each row, while
        ' strFolders is the keyed collection returned to the caller.
        Dim rsItem As New Microsoft.VisualBasic.Collection
        Dim strFolders As New Microsoft.VisualBasic.Collection
        Dim sSql As String
        Dim sCriteria As String
        Dim i As Integer
        Dim drItem As DbDataReader = Nothing
        Dim parameters As New List(Of SqlParameter)
        Dim paramIdx As Integer = 0
        Try
            sSql = "SELECT folder_id, parent_id, folder_name FROM content_folder_tbl WHERE ("
            sCriteria = ""
            ' With an empty array UBound is -1 and the loop does not run; for example {"Home", "
            ' ", "Docs"} produces only @folderName_1 and @folderName_2, because the blank entry
            ' adds no parameter and leaves no gap in the numbering.
            For i = LBound(strFolderNames) To UBound(strFolderNames)
                If Len(Trim(strFolderNames(i))) > 0 Then
                    paramIdx = paramIdx + 1
                    ' The parameter size is set to the length of the value passed, so each
                    ' parameter is sized to its own name.
                    parameters.Add(SqlDbParameter.SqlInParameter("@folderName_" & paramIdx, EkFunctions.GetDbString(Trim(strFolderNames(i)), -1, True), System.Data.DbType.String, EkFunctions.GetDbString(Trim(strFolderNames(i)), -1, True).Length))
                    sCriteria += "(folder_name = @folderName_" & paramIdx & ") OR "
                End If
            Next i
            ' This strips the final " OR " left by the loop.
            If Len(sCriteria) > 0 Then
                sCriteria = Left(sCriteria, Len(sCriteria) - Len(" OR "))
            Else
                ' When no usable names were given, the always-false condition keeps the SQL valid
                ' and returns no rows instead of matching the whole table.
                sCriteria = "1 = 0"
            End If
            sSql = sSql & sCriteria & ")"

            ' The reader comes from the shared ExecSQLReturnDR helper rather than a local
            ' SqlConnection, so it must be released through CloseReader in the Finally block.
            drItem = ExecSQLReturnDR(sSql, parameters)
            Do While (drItem.Read())
                rsItem.Add(Convert.ToInt64(drItem.Item("folder_id")), "FolderID", Nothing, Nothing)
                rsItem.Add(Convert.ToInt64(drItem.Item("parent_id")), "ParentID", Nothing, Nothing)
                ' Results are keyed by folder id, so two folders sharing a name both appear, each
                ' under its own id.
                strFolders.Add(rsItem, rsItem.Item("FolderID"), Nothing, Nothing)
                rsItem = New Microsoft.VisualBasic.Collection
            Loop
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Runs on both success and failure, so the reader is closed even when the read loop
            ' throws.
            CloseReader(drItem)
            rsItem = Nothing
        End Try
        Return strFolders
    End Function

    ''' <summary>
    ''' Deletes content_history rows older than PurgeDate, for either a set of folders or a single
    ''' content item, together with matching asset versions, product history, history metadata and
    ''' form-validation history. It returns False whether or not anything was purged; failures are
    ''' logged and rethrown.
    ''' </summary>
    Public Function PurgeContentHitory(ByVal infoObj As Microsoft.VisualBasic.Collection) As Boolean
        Try
            ' Must run before the language-dependent criteria are built, because they read
            ' m_RequestInfo.ContentLanguage.
            If Not (EnsureValidLanguage()) Then
                Return False
            End If
            Dim deletedHistoryIds As String = ""

            ' Collection.Item throws for a missing key, so infoObj must contain Recursive,
            ' IncludePublished, strFolderIds, RequestType, ContentID and PurgeDate, plus FolderID,
            ' which the product-history call reads later.
            Dim Recursive As Boolean = CBool(infoObj.Item("Recursive"))
            Dim IncludePublished As Boolean = CBool(infoObj.Item("IncludePublished"))
            Dim strFolderIds As String = infoObj.Item("strFolderIds")
            Dim RequestType As String = infoObj.Item("RequestType")
            Dim contentID As Long = infoObj.Item("ContentID")
            Dim PurgeDate As String = infoObj.Item("PurgeDate")

            ' Content whose type is Form skips the whole purge and still returns False. The
            ' content type is looked up by ContentID even for folder requests.
            If Me.GetContentType(contentID, m_RequestInfo.ContentLanguage) <> ContentType.Form Then
                Dim sSql As String
                Dim sCriteria As String

                sSql = "SELECT history_id,asset_id,asset_version FROM content_history"
                ' sCriteria is built once and reused for the final DELETE, so the rows deleted are
                ' the same rows whose history ids and assets were collected in the SELECT.
                If LCase(RequestType) = "folder" Then
                    sCriteria = " WHERE content_history.folder_id IN (select id from dbo.splitid(@folder_id, ',')) "
                Else
                    sCriteria = " WHERE content_history.content_id = @content_id "
                    ' With ContentLanguage -1, history for every language of the item is selected.
                    If Not (m_RequestInfo.ContentLanguage = -1) Then
                        'content_language
                        sCriteria = sCriteria & " AND content_history.content_language= @content_language"
                    End If
                End If
                ' Unless published rows are included, rows with status 'A' are kept, whatever
                ' their age.
                If (Not (IncludePublished)) Then
                    sCriteria = sCriteria & " AND content_history.content_status <> 'A' "
                End If
                ' The comparison is strict, so a row inserted exactly at PurgeDate is kept.
                sCriteria = sCriteria & " AND content_history.date_inserted < @date_inserted "
                deletedHistoryIds = ""
                ' Despite its name, this flag turns true on the first matching history row,
                ' whether or not that row had an asset; it controls whether any delete runs at
                ' all.
                Dim assetsFound As Boolean = False
                Dim assetId As String = ""
                Dim assetVersion As String = ""
                ' Created lazily on the first row that has an asset version, then reused for the
                ' rest of the loop.
                Dim assetSvc As AssetManagement.AssetManagementService = Nothing

                Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using selectCmd As New SqlCommand(sSql & sCriteria, conn)
                        selectCmd.CommandType = CommandType.Text
                        If LCase(RequestType) = "folder" Then
                            ' The folder list is passed through GetValididatedLongIntList before
                            ' it reaches dbo.splitid; the final DELETE binds it the same way so
                            ' both statements see the same folder set.
                            selectCmd.Parameters.Add("@folder_id", SqlDbType.NVarChar).Value = GetValididatedLongIntList(strFolderIds)
                        Else
                            selectCmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentID
                            If Not (m_RequestInfo.ContentLanguage = -1) Then
                                selectCmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                            End If
                        End If
                        selectCmd.Parameters.Add("@date_inserted", SqlDbType.DateTime).Value = Convert.ToDateTime(PurgeDate)
                        conn.Open()
                        Using dr As SqlDataReader = selectCmd.ExecuteReader()
                            Do While dr.Read()
                                Dim _result As Boolean = False
                                ' ReadAssetFields fills assetId and assetVersion from the current
                                ' row and reports through _result whether it succeeded.
                                ReadAssetFields(dr, assetId, assetVersion, _result)
                                ' Asset versions are purged only when a web context is valid;
                                ' otherwise the history rows are still collected and deleted from
                                ' the database.
                                If _result AndAlso assetVersion.Length > 0 AndAlso Common.EkFunctions.IsContextValid() Then
                                    If IsNothing(assetSvc) Then
                                        assetSvc = New AssetManagement.AssetManagementService()
                                    End If
                                    ' An error from the asset service is ignored, so one bad asset
                                    ' neither stops the loop nor prevents the database rows from
                                    ' being deleted.
                                    Try
                                        assetSvc.PurgeHistory(assetId, ASM.AssetConfig.PurgeHistoryType.Document, assetVersion)
                                    Catch
                                    End Try
                                End If
                                ' Builds the id list without a leading comma: rows with ids 10, 12
                                ' and 15 give "10", then "10,12", then "10,12,15".
                                If assetsFound = True Then
                                    deletedHistoryIds = deletedHistoryIds & "," & dr("history_id")
                                Else
                                    deletedHistoryIds = dr("history_id")
                                    assetsFound = True
                                End If
                            Loop
                        End Using 'dr
                    End Using 'Select Command
                End Using 'Conn
                'only call the sp when there are conditions
                If (assetsFound) Then
                    ' Runs only when at least one history row matched. The stored procedure gets
                    ' the raw infoObj values, not the converted locals, including FolderID even
                    ' for single-content requests.
                    Using productConn As DbConnection = GetDBConnection()
                        Using productCmd As DbCommand = GetDBCommand(productConn, "cms_PurgeProductHistory")
                            productCmd.Parameters.Add(SqlDbParameter.SqlInParameter("folderId", infoObj.Item("FolderID"), System.Data.DbType.Int64, 4))
                            productCmd.Parameters.Add(SqlDbParameter.SqlInParameter("recursive", infoObj.Item("Recursive"), System.Data.DbType.Boolean, 1))
                            productCmd.Parameters.Add(SqlDbParameter.SqlInParameter("maxDate", infoObj.Item("PurgeDate"), System.Data.DbType.DateTime, 4))
                            productCmd.Parameters.Add(SqlDbParameter.SqlInParameter("isPublished", infoObj.Item("IncludePublished"), System.Data.DbType.Boolean, 1))
                            productConn.Open()
                            productCmd.CommandTimeout = EkConstants.SqlCommandTimeout
                            productCmd.ExecuteNonQuery()
                        End Using 'Command
                    End Using 'Conn

                    ' History metadata and form-validation rows are removed by the collected id
                    ' list before the content_history rows themselves are deleted.
                    sSql = "DELETE FROM history_meta_tbl WHERE history_id IN (select id from dbo.splitid(@history_id, ','))"
                    Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As New SqlCommand(sSql, conn)
                            cmd.CommandType = CommandType.Text
                            conn.Open()
                            cmd.Parameters.Add("@history_id", SqlDbType.NVarChar).Value = deletedHistoryIds
                            cmd.CommandTimeout = EkConstants.SqlCommandTimeout
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                    ' clean up validation records for Dms forms
                    sSql = "DELETE FROM form_validation_history where history_id IN (select id from dbo.splitid(@history_id, ','))"
                    Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As New SqlCommand(sSql, conn)
                            cmd.CommandType = CommandType.Text
                            conn.Open()
                            cmd.Parameters.Add("@history_id", SqlDbType.NVarChar).Value = deletedHistoryIds
                            cmd.CommandTimeout = EkConstants.SqlCommandTimeout
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using

                    ' Reuses the SELECT criteria, so the parameters must be bound again exactly as
                    ' for the SELECT, because this statement uses a new command.
                    sSql = "DELETE FROM content_history" & sCriteria
                    Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As New SqlCommand(sSql, conn)
                            cmd.CommandType = CommandType.Text
                            If LCase(RequestType) = "folder" Then
                                cmd.Parameters.Add("@folder_id", SqlDbType.NVarChar).Value = GetValididatedLongIntList(strFolderIds)
                            Else
                                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentID
                                If Not (m_RequestInfo.ContentLanguage = -1) Then
                                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                                End If
                            End If
                            cmd.Parameters.Add("@date_inserted", SqlDbType.DateTime).Value = Convert.ToDateTime(PurgeDate)
                            conn.Open()
                            cmd.CommandTimeout = EkConstants.SqlCommandTimeout
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                End If
            End If
            ' Reached both after a purge and when the content is a Form, so callers cannot tell
            ' from the return value whether anything was deleted.
            Return False
        Catch ex As Exception
            ' Logs the exception, then rethrows it with its original stack trace.
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Moves library item folder.  Use this instead of UpdateLibraryItem() when you need to handle moves.
    ''' </summary>
    ''' <param name="ContentID"></param>
    ''' <param name="FolderID"></param>
    ''' <param name="quickLink">If target is a form, quickLink is it's aspx filename</param>
    ''' <param name="contentTitle">If target is a form, contentTitle is it's display name</param>
    ''' <returns></returns>
    ''' <remarks>added 3.0/4.0 to handle a "content move" operation.</remarks>
    Public Function UpdateLibraryItemFolderByContentID(ByVal ContentID As Long, ByVal FolderID As Long, Optional ByVal quickLink As String = "", Optional ByVal contentTitle As String = "") As Boolean
        ' Moves a library item to another folder, and optionally sets its filename and title. Each
        ' UPDATE commits on its own, so if a later step fails the earlier ones stay applied. The
        ' method returns False on success.
        Try
            If Not (Me.EnsureValidLanguage()) Then
                Return False
            End If

            Dim _sSql As String
            ' Without a language, parent_id changes for the item's library rows in every language.
            _sSql = "UPDATE LIBRARY SET parent_id = @parent_id  WHERE content_id = @content_id "
            If Not (m_RequestInfo.ContentLanguage = -1) Then
                _sSql = _sSql & " AND content_language= @content_language"
            End If

            Using _conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using _cmd As New SqlCommand(_sSql, _conn)
                    _cmd.CommandType = CommandType.Text
                    _conn.Open()
                    _cmd.Parameters.Add("@parent_id", SqlDbType.BigInt).Value = FolderID
                    _cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID

                    If Not (m_RequestInfo.ContentLanguage = -1) Then
                        _cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If

                    _cmd.ExecuteNonQuery()
                End Using 'command
            End Using 'conn

            'content is a form. Have to update quicklink.
            If ("" <> quickLink) Then
                ' The filename update is limited to rows with libtype_id = 1, while the title
                ' update below has no libtype filter.
                _sSql = "UPDATE LIBRARY SET filename = @filename  WHERE libtype_id = 1 and content_id = @content_id "
                If Not (m_RequestInfo.ContentLanguage = -1) Then
                    _sSql = _sSql & " AND content_language= @content_language"
                End If

                Using _conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using _cmd As New SqlCommand(_sSql, _conn)
                        _cmd.CommandType = CommandType.Text
                        _conn.Open()
                        _cmd.Parameters.Add("@filename", SqlDbType.NVarChar).Value = quickLink
                        _cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID

                        If Not (m_RequestInfo.ContentLanguage = -1) Then
                            _cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        End If

                        _cmd.ExecuteNonQuery()
                    End Using 'command
                End Using 'conn
            End If

            'content is a form. Have to update title. "displayName" = "lib_title"
            If ("" <> contentTitle) Then
                ' An empty contentTitle skips this step, so a title cannot be cleared through this
                ' method.
                _sSql = "UPDATE LIBRARY SET lib_title = @lib_title  WHERE content_id = @content_id"
                If Not (m_RequestInfo.ContentLanguage = -1) Then
                    _sSql = _sSql & " AND content_language= @content_language"
                End If

                Using _conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using _cmd As New SqlCommand(_sSql, _conn)
                        _cmd.CommandType = CommandType.Text
                        _conn.Open()
                        _cmd.Parameters.Add("@lib_title", SqlDbType.NVarChar).Value = contentTitle
                        _cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID

                        If Not (m_RequestInfo.ContentLanguage = -1) Then
                            _cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        End If

                        _cmd.ExecuteNonQuery()
                    End Using 'command
                End Using 'conn
            End If

            ' Success also returns False; the trailing Return False covers the path where the
            ' catch block's handler returns instead of throwing.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return False
    End Function

#Region "content_history"

    ''' <summary>
    ''' Repoints every history row of the content item to FolderID, so history follows the item
    ''' after a move; it returns False on success.
    ''' </summary>
    Public Function UpdateContentHistoryFolderByContentID(ByVal ContentID As Long, ByVal FolderID As Long) As Boolean
        Try
            If Not (Me.EnsureValidLanguage()) Then
                Return False
            End If
            Dim _sSql As String
            ' There is no date or status filter, so all versions for the selected language, or for
            ' every language when it is -1, are moved.
            _sSql = "UPDATE content_history SET folder_id = @folder_id WHERE content_id = @content_id "
            If Not (m_RequestInfo.ContentLanguage = -1) Then
                _sSql = _sSql & " AND content_language= @content_language"
            End If

            Using _conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using _cmd As New SqlCommand(_sSql, _conn)
                    _cmd.CommandType = CommandType.Text
                    _conn.Open()
                    _cmd.Parameters.Add("@folder_id", SqlDbType.NVarChar).Value = FolderID
                    _cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID

                    If Not (m_RequestInfo.ContentLanguage = -1) Then
                        _cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If

                    _cmd.ExecuteNonQuery()
                End Using 'command
            End Using 'conn
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Retrieves all navigation collections which a content object item belongs to.
    ''' </summary>
    ''' <param name="ContentID"></param>
    ''' <returns>A collection of collections</returns>
    ''' <remarks>Modified for 4.0 to return an actual structure</remarks>
    Public Function GetEcmCollectionsByContentID(ByVal ContentID As Long) As Microsoft.VisualBasic.Collection
        Dim objItemCol_Item As New Microsoft.VisualBasic.Collection
        Dim objItem As New Microsoft.VisualBasic.Collection
        Dim sSql As String

        Try
            ' On an invalid language the empty outer collection is returned, not Nothing, so
            ' callers can iterate without a null check.
            If Not (Me.EnsureValidLanguage()) Then
                Return objItem
            End If
            sSql = "SELECT nav_tbl.nav_id, nav_tbl.nav_name, nav_tbl.nav_template, nav_tbl.nav_description, nav_tbl.folder_id, nav_tbl.recursive,nav_tbl.user_id, nav_tbl.date_created, nav_tbl.last_edit_date,nav_tbl.last_edit_lname, nav_tbl.last_edit_fname "
            sSql += " FROM nav_tbl, nav_to_content_tbl WHERE nav_tbl.nav_id = nav_to_content_tbl.nav_id AND content_id = @content_id"
            If Not (m_RequestInfo.ContentLanguage = -1) Then
                sSql = sSql & " AND content_language= @content_language"
            End If

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                    If Not (m_RequestInfo.ContentLanguage = -1) Then
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If

                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            ' Each navigation row becomes a collection of named fields, and a
                            ' fresh one is created after it is stored so entries never share
                            ' fields.
                            objItemCol_Item.Add(Convert.ToInt64(dr("nav_id")), "CollectionID", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.ReadDbString(dr("nav_name")), "CollectionTitle", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.ReadDbString(dr("nav_template")), "CollectionTemplate", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.ReadDbString(dr("nav_description")), "CollectionDescription", Nothing, Nothing)
                            objItemCol_Item.Add(Convert.ToInt64(dr("folder_id")), "FolderID", Nothing, Nothing)
                            objItemCol_Item.Add(CInt(dr("recursive")), "Recursive", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.ReadDbDate(dr("date_created")), "DateCreated", Nothing, Nothing)
                            ' The display dates are derived from values already added to this
                            ' row's collection, so the raw DateCreated and LastEditDate entries
                            ' must be added before their Display counterparts.
                            objItemCol_Item.Add(EkFunctions.FormatDisplayDate(objItemCol_Item("DateCreated"), Me.GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateCreated", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.ReadDbDate(dr("last_edit_date")), "LastEditDate", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.FormatDisplayDate(objItemCol_Item("LastEditDate"), Me.GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastEditDate", Nothing, Nothing)
                            objItemCol_Item.Add(Convert.ToInt64(dr("user_id")), "UserID", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLName", Nothing, Nothing)
                            objItemCol_Item.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFName", Nothing, Nothing)

                            ' The outer collection is keyed by nav_id converted to a string,
                            ' letting callers look up a collection by its id.
                            objItem.Add(objItemCol_Item, objItemCol_Item.Item("CollectionID"), Nothing, Nothing)
                            objItemCol_Item = New Microsoft.VisualBasic.Collection
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return objItem
    End Function

    ''' <summary>
    ''' Removes the link between one content item and one navigation collection, limited to the
    ''' current language unless it is -1; the collection itself is left unchanged and the method
    ''' returns False.
    ''' </summary>
    Public Function DeleteContentFromEcmCollection(ByVal NavID As Long, ByVal ContentID As Long) As Boolean
        Try
            If Not (Me.EnsureValidLanguage()) Then
                Return False
            End If

            Dim _sSql As String
            _sSql = "DELETE FROM nav_to_content_tbl WHERE nav_id = @nav_id AND content_id = @content_id "
            If Not (m_RequestInfo.ContentLanguage = -1) Then
                _sSql = _sSql & " AND content_language= @content_language"
            End If

            Using _conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using _cmd As New SqlCommand(_sSql, _conn)
                    _cmd.CommandType = CommandType.Text
                    _conn.Open()
                    _cmd.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = NavID
                    _cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                    _cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    _cmd.ExecuteNonQuery()
                End Using 'command
            End Using 'conn
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return False
    End Function

End Class
