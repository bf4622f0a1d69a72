' These functions read approval-queue data from SQL Server and hand it back as nested VB
' Collections, one inner Collection per row, each keyed by string names. Every function builds SQL
' text, binds its values through SqlParameters, and opens its own connection from
' m_RequestInfo.ConnectionString. The rows are then mapped into the inner Collections.
' m_RequestInfo is the state they share: its content language drives the language filters, and its
' time zone and preview mode shape the display dates and file URLs. Exceptions from each
' function's body go to EkException.ThrowException.
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW : Inherits EkModuleRW
    ' ********************************************************************************************************
    ' Gets list of information in the approval chain for a user that has yet to be reviewed:
    ' Get the ID and type, ie. Library Approval or Workflow Approval
    Public Function GetMyApprovalListv2_0(ByVal cObj1 As Collection) As Collection
        ' Runs two queries with the same approval_status_tbl filters and appends both result sets
        ' to one collection. The first pass covers items with status 'S' and takes title, editor
        ' name and dates from content_edit. The second covers status 'M', taking title and dates
        ' from content and the submitter name from users. Both passes produce the same keys
        ' (ContentID, ContentTitle, SubmittedBy, GoLive, DisplayGoLive, LastEditDate,
        ' DisplayLastEditDate, Status), so callers can treat the rows alike.
        Dim retObj As New Collection
        Dim retObjVal As Collection
        Dim strSQL As String
        Dim lUserId As Long
        Dim strContentIDs As String
        Dim strGroupList As String
        Try
            ' cObj1 must hold UserID and ContentIDs, and UserGroupList when ContentIDs is not
            ' empty; indexing a VB Collection with a missing key throws, which lands in the Catch
            ' below.
            lUserId = Convert.ToInt64(cObj1("UserID"))
            strContentIDs = CType(cObj1("ContentIDs"), String)
            ' An empty or Nothing ContentIDs (Len gives 0 for both) skips both queries, and the
            ' function returns an empty collection.
            If Len(strContentIDs) > 0 Then
                strGroupList = CType(cObj1("UserGroupList"), String)
                'First get library approved item(s)
                strSQL = "SELECT approval_status_tbl.content_id, content_edit.content_title, content_edit.last_edit_fname, content_edit.last_edit_lname, " & EkFunctions.GetDateRequest("content_edit.go_live", "", m_RequestInfo.ProviderInvariantName) & ", " & EkFunctions.GetDateRequest("content_edit.last_edit_date", "", m_RequestInfo.ProviderInvariantName) & ", content.content_status FROM approval_status_tbl, content_edit, content "
                ' The group branch is added only for a non-empty group list. SplitId turns the
                ' comma-separated text into id rows, so "3,7" matches approvals assigned to group
                ' 3 or group 7 as well as those assigned to the user.
                If Len(strGroupList) <> 0 Then
                    strSQL = strSQL & "WHERE (approval_status_tbl.user_id = @user_id OR approval_status_tbl.group_id IN (select id from SplitId(@group_ids, ','))) "
                Else
                    strSQL = strSQL & "WHERE approval_status_tbl.user_id = @user_id "
                End If
                ' The implicit joins tie content_edit and content to the approval row by
                ' content_id, and the status test limits this pass to 'S' items.
                strSQL = strSQL & "AND approval_status_tbl.content_id IN (select id from SplitId(@content_ids, ',')) AND content_edit.content_id = approval_status_tbl.content_id AND content.content_id = approval_status_tbl.content_id AND content.content_status = 'S' "
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlCommand(strSQL, connection)
                        cmd.CommandType = CommandType.Text
                        ' All three parameters are bound whichever WHERE variant was built, so one
                        ' binding block serves both query texts.
                        cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = lUserId
                        cmd.Parameters.Add("@content_ids", SqlDbType.NVarChar).Value = strContentIDs
                        cmd.Parameters.Add("@group_ids", SqlDbType.NVarChar).Value = strGroupList
                        connection.Open()
                        Using dr1 As SqlDataReader = cmd.ExecuteReader()
                            Do While dr1.Read()
                                retObjVal = New Collection
                                retObjVal.Add(Convert.ToInt64(dr1("content_id")), "ContentID")
                                retObjVal.Add(EkFunctions.ReadDbString(dr1("content_title")), "ContentTitle")
                                retObjVal.Add(EkFunctions.ReadDbString(dr1("last_edit_fname")) & " " & EkFunctions.ReadDbString(dr1("last_edit_lname")), "SubmittedBy")
                                ' The reader uses the column names go_live_date and
                                ' last_edit_date_date, so the expressions from GetDateRequest must
                                ' carry those names. A null or empty go-live stores Nothing, which
                                ' is what FormatDisplayDate then receives.
                                If (IsDBNull(dr1("go_live_date")) OrElse dr1("go_live_date") = "") Then
                                    retObjVal.Add(Nothing, "GoLive")
                                Else
                                    retObjVal.Add(EkFunctions.ReadDbDate(dr1("go_live_date")), "GoLive")
                                End If
                                ' The display value is read back from the GoLive entry just added,
                                ' so the raw date must be stored first; it is formatted for the
                                ' valid content language and the user's time zone.
                                retObjVal.Add(EkFunctions.FormatDisplayDate(retObjVal("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")

                                retObjVal.Add(EkFunctions.ReadDbDate(dr1("last_edit_date_date")), "LastEditDate")
                                retObjVal.Add(EkFunctions.FormatDisplayDate(retObjVal("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                                retObjVal.Add(EkFunctions.ReadDbString(dr1("content_status")), "Status")
                                retObj.Add(retObjVal)
                            Loop
                        End Using
                    End Using
                End Using

                ' The second pass reads 'M' items from content instead of content_edit, joining
                ' users on content.user_id for the submitter's first and last name.
                strSQL = "SELECT approval_status_tbl.content_id, content.content_title, users.last_name, users.first_name, " & EkFunctions.GetDateRequest("content.go_live", "", m_RequestInfo.ProviderInvariantName) & ", " & EkFunctions.GetDateRequest("content.last_edit_date", "", m_RequestInfo.ProviderInvariantName) & ", content.content_status FROM approval_status_tbl, content, users "
                If Len(strGroupList) <> 0 Then
                    strSQL = strSQL & "WHERE (approval_status_tbl.user_id = @user_id OR approval_status_tbl.group_id IN (select id from SplitId(@group_ids, ','))) "
                Else
                    strSQL = strSQL & "WHERE approval_status_tbl.user_id = @user_id "
                End If
                strSQL = strSQL & "AND approval_status_tbl.content_id IN (select id from SplitId(@content_ids, ',')) AND content.content_status = 'M' AND content.content_id = approval_status_tbl.content_id AND users.user_id = content.user_id "

                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlCommand(strSQL, connection)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = lUserId
                        cmd.Parameters.Add("@content_ids", SqlDbType.NVarChar).Value = strContentIDs
                        cmd.Parameters.Add("@group_ids", SqlDbType.NVarChar).Value = strGroupList
                        connection.Open()
                        Using dr2 As SqlDataReader = cmd.ExecuteReader()
                            Do While dr2.Read()
                                retObjVal = New Collection
                                retObjVal.Add(Convert.ToInt64(dr2.Item("content_id")), "ContentID")
                                retObjVal.Add(EkFunctions.ReadDbString(dr2.Item("content_title")), "ContentTitle")
                                retObjVal.Add(EkFunctions.ReadDbString(dr2.Item("first_name")) & " " & EkFunctions.ReadDbString(dr2.Item("last_name")), "SubmittedBy")
                                If (IsDBNull(dr2.Item("go_live_date")) OrElse dr2.Item("go_live_date") = "") Then
                                    retObjVal.Add(Nothing, "GoLive")
                                Else
                                    retObjVal.Add(EkFunctions.ReadDbDate(dr2.Item("go_live_date")), "GoLive")
                                End If
                                retObjVal.Add(EkFunctions.FormatDisplayDate(retObjVal("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")

                                retObjVal.Add(EkFunctions.ReadDbDate(dr2.Item("last_edit_date_date")), "LastEditDate")
                                retObjVal.Add(EkFunctions.FormatDisplayDate(retObjVal("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                                retObjVal.Add(EkFunctions.ReadDbString(dr2.Item("content_status")), "Status")
                                retObj.Add(retObjVal)
                            Loop
                        End Using
                    End Using
                End Using
            End If
        Catch e As Exception
            ' Every failure in this function, including a missing cObj1 key or a bad conversion,
            ' is passed here.
            EkException.ThrowException(e)
        End Try
        ' Assigning to the function name sets the return value, so rows from both passes come back
        ' together, 'S' rows first.
        GetMyApprovalListv2_0 = retObj
    End Function
    ' ********************************************************************************************************
    ' Gets list of information in the approval chain for a user that has yet to be reviewed:
    ' Get the ID and type, ie. Library Approval or Workflow Approval
    Public Function GetApprovalListForUserv1_1(ByVal cObj1 As Collection) As Collection
        ' Builds one query that joins approval_status_tbl, content_edit, content (status 'S' or
        ' 'M' only) and content_folder_tbl, matching id and language. cObj1 can narrow it by
        ' folder and content type and choose the sort order. Each row adds folder, user, type and,
        ' for rows with an asset, file details from the asset service.
        Dim retObj As New Collection
        Dim retObjVal As Collection
        Dim strSQL As String
        Dim lUserId As Long
        Dim strGroupList As String
        Dim strOrderBy As String
        Dim strFolderList As String = ""
        Dim lFolderId As Long = 0
        Dim strDirection As String = ""
        Dim intContentType As Integer = 0
        Dim intContentTypeId As Integer = 0
        Dim assetSuperTypes As AssetInfoData()
        ' The asset join below filters mimetype with LIKE @mimetype; this default holds for types
        ' 7 and 9, and only type 10 changes it.
        Dim mimeType As String = "%image%"
        Try
            lUserId = Convert.ToInt64(cObj1("UserID"))
            strGroupList = CType(cObj1("UserGroupList"), String)
            strOrderBy = CType(cObj1("OrderBy"), String)

            ' Replace removes every comma, so "12," becomes "12" before the numeric test further
            ' down.
            If EkFunctions.DoesKeyExist(cObj1, "FolderID") Then
                strFolderList = Replace(CType(cObj1("FolderID"), String), ",", "")
            End If
            If EkFunctions.DoesKeyExist(cObj1, "ContentType") Then
                ' The stripped text is converted to Integer implicitly; non-numeric text throws
                ' and goes to the outer Catch.
                intContentType = Replace(CType(cObj1("ContentType"), String), ",", "")
            End If
            If EkFunctions.DoesKeyExist(cObj1, "Direction") Then
                strDirection = Replace(CType(cObj1("Direction"), String), ",", "")
            End If
            ' Direction is kept only when it reads asc or desc, in any case and with spaces
            ' trimmed; anything else becomes empty, so ORDER BY uses the database default.
            Select Case LCase(Trim(strDirection))
                Case "asc", "desc"
                Case Else
                    strDirection = ""
            End Select
            ' Only these fixed column expressions can reach ORDER BY; an unknown or missing key
            ' sorts by title, and "sirname" sorts by last name and then first name.
            Select Case LCase(strOrderBy)
                Case "id"
                    strOrderBy = "ast.content_id"
                Case "title"
                    strOrderBy = "ce.content_title"
                Case "type"
                    strOrderBy = "c.content_status"
                Case "golive"
                    strOrderBy = "ce.go_live"
                Case "datemodified"
                    strOrderBy = "ce.last_edit_date"
                Case "sirname"
                    strOrderBy = "ce.last_edit_lname, ce.last_edit_fname"
                Case Else
                    strOrderBy = "ce.content_title"
            End Select

            ' The aliases go_live_date and last_edit_date_date are the names the reader uses
            ' below.
            strSQL = "SELECT ast.content_id,ast.content_language, c.image, c.asset_id, c.asset_version, ce.content_title, ce.last_edit_fname, ce.last_edit_lname, ce.user_id,ce.go_live as go_live_date,ce.last_edit_date as  last_edit_date_date, c.content_status,c.date_created, c.folder_id,cf.folderpath, c.content_type, c.content_subtype from approval_status_tbl ast join content_edit ce on (ast.content_id=ce.content_id and ast.content_language =ce.content_language) join content c on (c.content_id=ce.content_id and c.content_language =ce.content_language and ((c.content_status = 'S') or (c.content_status = 'M'))) join content_folder_tbl cf on (c.folder_id=cf.folder_id) "

            ' Types 7, 9 and 10 each add an inner join to assetdatatable, so rows without a
            ' matching asset and mimetype are dropped; other positive types are filtered later in
            ' the WHERE clause.
            If intContentType > 0 Then
                If intContentType = 7 Then
                    strSQL += " join assetdatatable adt on (c.asset_id=adt.id and adt.mimetype like @mimetype) "
                ElseIf intContentType = 9 Then 'managed asset
                    strSQL += " join assetdatatable adt on (c.asset_id=adt.id and adt.mimetype like @mimetype) "
                    ' The loop keeps the TypeId of any super type with an id from 100 to 1099 and
                    ' the name "managed files" in any case; if several match, the last one wins.
                    ' If none match, intContentTypeId stays 0 and the later filter compares
                    ' c.content_type with 0.
                    assetSuperTypes = GetAssetSuperTypes()
                    If (assetSuperTypes IsNot Nothing) Then
                        For assetCounter As Integer = 0 To assetSuperTypes.Length - 1
                            If (100 <= assetSuperTypes(assetCounter).TypeId And (assetSuperTypes(assetCounter).TypeId <= 1099) AndAlso assetSuperTypes(assetCounter).CommonName.ToLowerInvariant = "managed files") Then
                                intContentTypeId = assetSuperTypes(assetCounter).TypeId
                            End If
                        Next
                    End If
                ElseIf intContentType = 10 Then 'pdf
                    mimeType = "%pdf%"
                    strSQL += " join assetdatatable adt on (c.asset_id=adt.id and adt.mimetype like @mimetype) "
                End If
            End If

            ' Same user-or-group rule as in GetMyApprovalListv2_0, here with the schema-qualified
            ' dbo.SplitId.
            If Len(strGroupList) <> 0 Then
                strSQL = strSQL & " WHERE (ast.user_id = @user_id OR ast.group_id IN (select id from dbo.SplitId(@group_ids, ','))) "
            Else
                strSQL = strSQL & " WHERE ast.user_id = @user_id "
            End If

            ' The folder filter applies only to non-empty numeric text; otherwise @folder_id is
            ' still bound as 0 but the SQL never refers to it.
            If strFolderList <> "" And (strFolderList <> "," AndAlso EkFunctions.IsNumeric(strFolderList)) Then
                lFolderId = Jallavik.Cms.Common.EkFunctions.ReadDbLong(strFolderList)
                strSQL = strSQL & " AND c.folder_id = @folder_id"
            End If

            ' A ContentLanguage of -1 leaves out the language filter, so items in every language
            ' are returned.
            If (m_RequestInfo.ContentLanguage <> -1) Then
                strSQL = strSQL & " AND c.content_language = @content_language "
            End If

            ' Other positive types take their filter from GetContentTypeSqlQuery, with "content."
            ' rewritten to this query's alias "c."; types 7 and 10 rely on the asset join alone,
            ' and type 9 adds the super-type id found above.
            If (intContentType > 0) Then
                If (intContentType <> 7) And (intContentType <> 9) And (intContentType <> 10) Then
                    strSQL = strSQL & Replace(EkAssetMgtData.GetContentTypeSqlQuery("AND", intContentType, True, False, False), "content.", "c.")
                ElseIf intContentType = 9 Then
                    strSQL = strSQL & " AND c.content_type = @content_type_id"
                End If
            End If

            ' Rows with content_type 3333 are left out whenever the eCommerce feature is not
            ' enabled for this request.
            If Not LicenseManager.LicenseManager.IsFeatureEnable(m_RequestInfo, LicenseManager.Feature.eCommerce) Then
                strSQL &= " AND NOT (c.content_type =  " & 3333 & ") "
            End If

            ' Both parts come from the mappings above, for example "ORDER BY ce.go_live desc" for
            ' OrderBy "golive" and Direction "DESC".
            strSQL = strSQL & " ORDER BY " & strOrderBy & " " & strDirection

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(strSQL, connection)
                    cmd.CommandType = CommandType.Text
                    ' Every parameter is bound even when its clause was not added, so the binding
                    ' does not depend on which filters were chosen.
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = lUserId
                    cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = lFolderId
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@content_type_id", SqlDbType.Int).Value = intContentTypeId
                    cmd.Parameters.Add("@group_ids", SqlDbType.NVarChar).Value = strGroupList
                    cmd.Parameters.Add("@mimetype", SqlDbType.NVarChar).Value = mimeType
                    connection.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            retObjVal = New Collection
                            retObjVal.Add(Convert.ToInt64(dr.Item("content_id")), "ContentID")
                            retObjVal.Add(CLng(dr.Item("content_language")), "ContentLanguage")
                            retObjVal.Add(Convert.ToInt64(dr.Item("folder_id")), "FolderID")
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("content_title")), "ContentTitle")
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("last_edit_fname")) & " " & EkFunctions.ReadDbString(dr.Item("last_edit_lname")), "SubmittedBy")
                            ' SirName holds "last, first", while SubmittedBy holds "first last".
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("last_edit_lname")) & ", " & EkFunctions.ReadDbString(dr.Item("last_edit_fname")), "SirName")
                            retObjVal.Add(Convert.ToInt64(dr.Item("user_id")), "UserID")

                            ' Unlike GetMyApprovalListv2_0, both raw dates go through FormatDBDate
                            ' with no explicit null test, and DateCreated is stored only in
                            ' display form.
                            retObjVal.Add(EkFunctions.FormatDBDate(dr.Item("go_live_date")), "GoLive")
                            retObjVal.Add(EkFunctions.FormatDisplayDate(retObjVal("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")
                            retObjVal.Add(EkFunctions.FormatDisplayDate(dr.Item("date_created"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DateCreated")

                            retObjVal.Add(EkFunctions.FormatDBDate(dr.Item("last_edit_date_date")), "LastEditDate")
                            retObjVal.Add(EkFunctions.FormatDisplayDate(retObjVal("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("content_status")), "Status")
                            retObjVal.Add(CType(dr.Item("content_type"), Integer), "ContentType")
                            retObjVal.Add(CType(dr.Item("content_subtype"), Integer), "ContentSubType")
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("folderpath")), "Path")
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("image")), "Image")

                            'Add file extension to the return object
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("asset_id")), "AssetId")
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("asset_version")), "AssetVersion")
                            ' File details are looked up only for rows with an asset_id.
                            ' GetFileInformation is called with the asset version, and its
                            ' ImageUrl is stored under both Icon and ImageUrl.
                            If retObjVal("AssetId") <> "" Then
                                Dim assetService As AssetManagement.AssetManagementService
                                Dim asset As Jallavik.ASM.AssetConfig.AssetFileInformation
                                assetService = New AssetManagement.AssetManagementService()
                                asset = assetService.GetFileInformation(retObjVal("AssetVersion"))
                                retObjVal.Add(asset.ImageUrl, "Icon")
                                retObjVal.Add(asset.ImageUrl, "ImageUrl")
                                retObjVal.Add(asset.FileExtension, "FileExtension")
                                retObjVal.Add(asset.MimeType, "MimeType")
                                ' Preview mode builds a versioned preview URL. Otherwise the plain
                                ' view URL is tried first; if it throws, signed-in users (UserId
                                ' above 0) get the preview URL and anonymous callers see the
                                ' exception. Collection keys ignore case, so "AssetID" finds the
                                ' "AssetId" entry.
                                If m_RequestInfo.PreviewMode = True Then
                                    retObjVal.Add(GetViewUrlForPreview(CType(retObjVal("ContentType"), Integer), CType(retObjVal("AssetID"), String), CType(retObjVal("AssetVersion"), String)), "FileName")
                                Else
                                    Try
                                        retObjVal.Add(GetViewUrlNoLog(CType(retObjVal("ContentType"), Integer), CType(retObjVal("AssetID"), String)), "FileName")
                                    Catch ex As Exception
                                        If (m_RequestInfo.UserId > 0) Then
                                            retObjVal.Add(GetViewUrlForPreview(CType(retObjVal("ContentType"), Integer), CType(retObjVal("AssetID"), String), CType(retObjVal("AssetVersion"), String)), "FileName")
                                        Else
                                            Throw ex
                                        End If
                                    End Try
                                End If
                            End If
                            ' Rows without an asset still get an entry, just without the Icon,
                            ' ImageUrl, FileExtension, MimeType and FileName keys.
                            retObj.Add(retObjVal)
                        Loop
                    End Using
                End Using
            End Using
        Catch e As Exception
            EkException.ThrowException(e)
        End Try
        Return retObj
    End Function
    ' ********************************************************************************************************
    ' Finds approval state of a content item:
    ' Returns collections containing ContentID, ContentLanguage, ChainIndex and ApprovedIds (CSV string)
    Public Function GetApprovalStateByIdv2_0(ByVal ItemIDs As String) As Collection
        ' Returns one Collection per approval_status_tbl row for the given comma-separated content
        ' ids, holding ContentID, ContentLanguage, ChainIndex and ApprovedIds, limited to the
        ' request language unless that is -1.
        Dim retObj As New Collection
        ' Created before the loop and replaced after each row is added, so every row has its own
        ' Collection.
        Dim retObjVal As New Collection
        Dim strSQL As String
        Dim i As Integer
        Dim strParam As String = ""
        Try
            ' If the request language is not valid, the function returns an empty collection
            ' without querying.
            If Not EnsureValidLanguage() Then
                Return retObj
            End If
            ' An empty or Nothing list becomes "0", so the IN list always has at least one
            ' parameter.
            If Len(ItemIDs) = 0 Then
                ItemIDs = "0"
            End If
            ' Each id gets its own parameter: "5,9" produces "IN (@ItemId0,@ItemId1)", bound to
            ' "5" and "9"; every entry must be numeric text to fit the BigInt parameters.
            Dim aryIDs As String() = ItemIDs.Split(","c)
            For i = 0 To aryIDs.Length - 1
                strParam &= "@ItemId" & i.ToString() & ","
            Next
            strParam = strParam.TrimEnd(","c)
            strSQL = "SELECT content_id, content_language, chain_index, approved_ids FROM approval_status_tbl WHERE content_id IN (" & strParam & ") "
            If m_RequestInfo.ContentLanguage <> -1 Then
                strSQL &= " AND content_language=@content_language"
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(strSQL, connection)
                    cmd.CommandType = CommandType.Text
                    ' The language parameter is bound even when the language clause was left out.
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    For i = 0 To aryIDs.Length - 1
                        cmd.Parameters.Add("@ItemId" & i.ToString(), SqlDbType.BigInt).Value = aryIDs(i)
                    Next
                    connection.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            retObjVal.Add(Convert.ToInt64(dr.Item("content_id")), "ContentID")
                            retObjVal.Add(CType(dr.Item("content_language"), Long), "ContentLanguage")
                            retObjVal.Add(CType(dr.Item("chain_index"), Integer), "ChainIndex")
                            retObjVal.Add(EkFunctions.ReadDbString(dr.Item("approved_ids")), "ApprovedIds")
                            retObj.Add(retObjVal)
                            ' The fresh Collection keeps the next row's keys from clashing with
                            ' those just added.
                            retObjVal = New Collection
                        Loop
                    End Using
                End Using
            End Using
        Catch e As Exception
            EkException.ThrowException(e)
        End Try
        Return retObj
    End Function
    ''' <summary>
    ''' Lists each distinct content_language in the content table as its own Collection under the
    ''' key ContentLanguage, in whatever order the database returns them, since the query has no
    ''' ORDER BY.
    ''' </summary>
    Public Function GetDistinctLangInContentTbl() As Collection
        Dim retObj As New Collection
        Dim innerList As Collection = Nothing
        Dim sSql As String = ""
        Try
            sSql = "SELECT DISTINCT content_language FROM content"
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, connection)
                    cmd.CommandType = CommandType.Text
                    connection.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader
                        While dr.Read
                            innerList = New Collection
                            innerList.Add(CType(dr.Item("content_language"), Long), "ContentLanguage")
                            retObj.Add(innerList)
                            innerList = Nothing
                        End While
                    End Using
                End Using
            End Using
        Catch e As Exception
            EkException.ThrowException(e)
        End Try
        Return retObj
    End Function
End Class ' End Class
