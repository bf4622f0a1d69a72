' Finds content whose end date is coming up soon and manages the language tables of a content
' management data layer. GetContentToExpire assembles one SQL query from keys in the caller's
' Collection, reads each row into a keyed inner Collection and returns these inside an outer
' Collection. The language methods switch rows in language_type on or off, run the stored
' procedures tied to that change, and list the active languages a content item has or lacks. Every
' database method passes failures to EkException.ThrowException; GetContentToExpire reads through
' ExecSQLReturnDR and closes the reader itself, while the others open their own connections inside
' Using blocks.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Workarea
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Framework.Search.Solr.Internal
Imports Jallavik.Cms
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Search.Internal
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Content

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Content - Select/Browse Links"
    ''' <summary>
    ''' cInfo may carry OrderBy, Direction, ContentType, FilterType with FilterID, and Interval, and
    ''' any of them may be absent. UserId -1 returns all matching rows; any other value adds the
    ''' private-content check. Each inner Collection is keyed ContentID, ContentLanguage,
    ''' ContentTitle, FolderID, EditorFname, EditorLname, UserID, DisplayEndDate, Path, AssetId,
    ''' AssetVersion and ContentType, plus asset file details when the row has an asset.
    ''' </summary>
    Public Function GetContentToExpire(ByVal UserId As Long, ByVal cInfo As Collection) As Collection
        Dim ListDataOuter As Collection = New Collection
        Dim ListDataInner As Collection = New Collection
        Dim sqlOrder As String
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim interval As Long
        Dim endDate As String
        Dim direction As String = ""
        Dim Type As String = ""
        Dim HasContentType As Boolean = False
        Dim aryAssetSuperTypes() As AssetInfoData
        Dim FolderId As Long = 0
        Dim FilterType As String = ""
        Dim sqlParams As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)()


        Try
            Dim OrderBy As String = ""

            ' The ten-day default holds when Interval is missing or is an empty string.
            interval = 10   'default to 10 days
            'Intial retrieval, check for various passed parameters.
            If (EkFunctions.DoesKeyExist(cInfo, "OrderBy")) Then OrderBy = cInfo("OrderBy")
            If (EkFunctions.DoesKeyExist(cInfo, "ContentType")) Then
                Type = cInfo("ContentType")
                HasContentType = True
            End If
            If (EkFunctions.DoesKeyExist(cInfo, "FilterType")) Then
                FilterType = cInfo("FilterType")
                ' The match on "path" ignores case, and FilterID is read only for it; other filter
                ' types are read but add no condition.
                If (FilterType.ToLowerInvariant = "path") Then
                    FolderId = cInfo("FilterID")
                End If
            End If

            If EkFunctions.DoesKeyExist(cInfo, "Direction") Then direction = cInfo("Direction")
            ' Direction is checked after trimming and upper-casing, but the original text is kept,
            ' so "desc" stays "desc" while "up" or "" become empty, which leaves the default
            ' ascending order.
            Select Case UCase(Trim(direction))
                Case "ASC", "DESC"
                Case Else
                    direction = ""
            End Select
            ' Every sort adds folder_id as a second key. "type" sorts by content_status, and a
            ' missing or unrecognised OrderBy falls back to end_date.
            If (OrderBy = "title") Then
                sqlOrder = " ORDER BY " & "content.content_title " & direction & ", content.folder_id"
            ElseIf (OrderBy = "id") Then
                sqlOrder = " ORDER BY " & "content.content_id " & direction & ", content.folder_id"
            ElseIf (OrderBy = "author") Then
                sqlOrder = " ORDER BY " & "content.last_edit_lname " & direction & ", content.folder_id"
            ElseIf (OrderBy = "type") Then
                sqlOrder = " ORDER BY " & "content.content_status " & direction & ", content.folder_id"
            ElseIf (OrderBy = "golive") Then
                sqlOrder = " ORDER BY " & "content.go_live " & direction & ", content.folder_id"
            ElseIf (OrderBy = "datemodified") Then
                sqlOrder = " ORDER BY " & "content.last_edit_date " & direction & ", content.folder_id"
            Else
                sqlOrder = " ORDER BY " & "content.end_date " & direction & ", content.folder_id"
            End If

            If (EkFunctions.DoesKeyExist(cInfo, "Interval")) Then
                ' The value is converted to Long implicitly, so "30" widens the window to thirty
                ' days. Text that is not numeric throws here and goes to the outer Catch.
                If (cInfo("Interval") <> "") Then
                    interval = cInfo("Interval")
                End If
            End If

            endDate = System.DateTime.UtcNow.AddDays(interval)

            'Note: comparison of dates must be greater than or equal since we are dealing with DateTime and not Just Date

            Dim sqlText As String

            ' The window covers end dates from the current UTC time through interval days ahead,
            ' and both ends are inclusive. With interval 10, an item ending in three days is
            ' listed, while one that ended an hour ago is not. For other users, private rows
            ' appear only when dbo.IsAllowed returns 1 for the id in m_objRI.
            If (UserId = -1) Then
                'administrator, can see all content
                sqlText = "SELECT content_id, content_language, content_title, folder_id, content_type, asset_id, asset_version,  " & m_strFunctionPrefix & "FindFolderPath(folder_id) as folder_path,last_edit_fname, last_edit_lname, user_id, " & EkFunctions.GetDateRequest("end_date", "", Me.m_RequestInfo.ProviderInvariantName) & " FROM content WHERE end_date <= " & EkFunctions.FormatDate(System.DateTime.UtcNow.AddDays(interval), Me.m_RequestInfo.ProviderInvariantName) & " AND end_date >= " & EkFunctions.FormatDate(System.DateTime.UtcNow, Me.m_RequestInfo.ProviderInvariantName)
            Else
                sqlText = "SELECT content_id, content_language, content_title, folder_id, content_type, asset_id, asset_version, " & m_strFunctionPrefix & "FindFolderPath(folder_id) as folder_path,last_edit_fname, last_edit_lname, user_id, " & EkFunctions.GetDateRequest("end_date", "", Me.m_RequestInfo.ProviderInvariantName) & " FROM content WHERE end_date <= " & EkFunctions.FormatDate(System.DateTime.UtcNow.AddDays(interval), Me.m_RequestInfo.ProviderInvariantName) & " AND end_date >= " & EkFunctions.FormatDate(System.DateTime.UtcNow, Me.m_RequestInfo.ProviderInvariantName) & " AND (private = 0 OR (private = 1 AND dbo.IsAllowed(content_id, content_language," & m_objRI.UserId.ToString & ") = 1)) "
            End If

            ' The equality test matches only items directly in that folder, not items in its
            ' subfolders.
            If (FilterType.ToLowerInvariant = "path") Then
                sqlParams.Add(SqlDbParameter.SqlInParameter("folderId", FolderId, DbType.Int64, 8))
                sqlText &= " AND content.folder_id = @folderId"
            End If
            ' A ContentLanguage of -1 leaves every language in the result; any other value keeps
            ' only that language.
            If Not (m_RequestInfo.ContentLanguage = -1) Then
                sqlParams.Add(SqlDbParameter.SqlInParameter("content_language", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
                sqlText &= " AND content.content_language = @content_language"
            End If
            ' Type is compared with the string form of the ContentType values. Images and PDFs are
            ' found by a text pattern on the MimeType element inside content_text, not by a type
            ' column.
            If (Type <> "") Then
                Select Case Type
                    Case CStr(ContentType.Images)
                        sqlText &= " AND content.content_text like '%<MimeType>%image%</MimeType>%'"
                    Case CStr(ContentType.ManagedFiles)
                        sqlText &= " AND content.content_text not like '%<MimeType>%image%</MimeType>%'"
                        ' The managed-files type id is the super type with TypeId from 100 to 1099
                        ' whose CommonName is "managed files" in any case. If several match, the
                        ' last one wins. If none match, 0 is bound and only content_type 0 can
                        ' match.
                        aryAssetSuperTypes = GetAssetSuperTypes()
                        Dim tmpIndex As Integer
                        Dim managedFileTypeId As Long = 0
                        If aryAssetSuperTypes IsNot Nothing Then
                            For tmpIndex = 0 To aryAssetSuperTypes.Length - 1
                                If (CType(aryAssetSuperTypes(tmpIndex), AssetSuperTypeData).TypeId >= 100 And CType(aryAssetSuperTypes(tmpIndex), AssetSuperTypeData).TypeId <= 1099 AndAlso CType(aryAssetSuperTypes(tmpIndex), AssetSuperTypeData).CommonName.ToLowerInvariant = "managed files") Then
                                    managedFileTypeId = CType(aryAssetSuperTypes(tmpIndex), AssetSuperTypeData).TypeId
                                End If
                            Next
                        End If
                        sqlText &= " AND content.content_type = @contentType"
                        sqlParams.Add(SqlDbParameter.SqlInParameter("contentType", managedFileTypeId, DbType.Int64, 8))
                    Case CStr(ContentType.PDF)
                        sqlText &= " AND content.content_text like '%<MimeType>%pdf%</MimeType>%'"
                    Case Else
                        ' Type can be non-empty only when the ContentType key existed, so
                        ' HasContentType is True here and the builder receives True, False, False.
                        ' CLng throws on a non-numeric Type.
                        sqlText &= EkAssetMgtData.GetContentTypeSqlQuery("AND", CLng(Type), HasContentType, False, Not HasContentType)

                End Select
            End If

            ' ORDER BY must come last, after every WHERE condition added above.
            sqlText &= sqlOrder

            dr = ExecSQLReturnDR(sqlText, sqlParams)

            ' Collection.Add throws on a duplicate key, so each row needs a fresh inner
            ' Collection.
            Do While (dr.Read())
                ListDataInner.Add(CType(dr("content_id"), Long), "ContentID")
                ListDataInner.Add(dr("content_language"), "ContentLanguage")
                ListDataInner.Add(EkFunctions.ReadDbString(dr("content_title")), "ContentTitle")
                ListDataInner.Add(CType(dr("folder_id"), Long), "FolderID")
                ListDataInner.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFname")
                ListDataInner.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLname")
                ListDataInner.Add(CType(dr("user_id"), Long), "UserID")

                ' The reader expects a column named end_date_date here, so it must match the
                ' column GetDateRequest produces for end_date in the SELECT. The value is
                ' formatted for the user's time zone and content language.
                ListDataInner.Add(EkFunctions.FormatDisplayDate(dr("end_date_date"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate")


                ListDataInner.Add(EkFunctions.ReadDbString(dr("folder_path")), "Path")

                ListDataInner.Add(EkFunctions.ReadDbString(dr("asset_id")), "AssetId")
                ListDataInner.Add(EkFunctions.ReadDbString(dr("asset_version")), "AssetVersion")

                ' Asset details are looked up only when the row has an asset id and
                ' EkFunctions.IsContextValid is true. Icon and ImageUrl hold the same value.
                ' ContentType is added in both branches, so every row has it.
                If (ListDataInner("AssetId") <> "" AndAlso EkFunctions.IsContextValid) Then
                    Dim m_objAsset As AssetManagement.AssetManagementService = New AssetManagement.AssetManagementService
                    Dim information As ASM.AssetConfig.AssetFileInformation = m_objAsset.GetFileInformation(ListDataInner("AssetVersion"))
                    ListDataInner.Add(information.ImageUrl, "Icon")
                    ListDataInner.Add(information.ImageUrl, "ImageUrl")
                    ListDataInner.Add(information.FileExtension, "FileExtension")
                    ListDataInner.Add(information.MimeType, "MimeType")
                    ListDataInner.Add(CInt(dr("content_type")), "ContentType")
                    ' Preview mode builds a URL that uses the asset version. Otherwise the normal
                    ' view URL is tried first; if it fails, a signed-in user (UserId > 0) gets the
                    ' preview URL instead and an anonymous caller gets the exception rethrown.
                    If m_RequestInfo.PreviewMode Then
                        ListDataInner.Add(GetViewUrlForPreview(ListDataInner("ContentType"), ListDataInner("AssetID"), ListDataInner("AssetVersion")), "FileName")
                    Else
                        Try
                            ListDataInner.Add(GetViewUrlNoLog(ListDataInner("ContentType"), ListDataInner("AssetID")), "FileName")
                        Catch e As Exception
                            If m_RequestInfo.UserId > 0 Then
                                ListDataInner.Add(GetViewUrlForPreview(ListDataInner("ContentType"), ListDataInner("AssetID"), ListDataInner("AssetVersion")), "FileName")
                            Else
                                Throw e
                            End If
                        End Try
                    End If
                Else
                    ListDataInner.Add(CInt(dr("content_type")), "ContentType")

                End If

                ' The filled inner Collection goes into the outer one, and the next line starts a
                ' new one for the next row.
                ListDataOuter.Add(ListDataInner)
                ListDataInner = New Collection
            Loop
            GetContentToExpire = ListDataOuter

        Catch ex As Exception
            ' The result is set to an empty Collection before ThrowException, so that is what
            ' returns if control leaves the Catch normally.
            GetContentToExpire = New Collection
            EkException.ThrowException(ex)
        Finally
            ' The reader is closed on both success and failure; it stays Nothing if the query
            ' never ran.
            If (Not dr Is Nothing) Then dr.Close()

            ListDataOuter = Nothing
            ListDataInner = Nothing
            dr = Nothing
        End Try
    End Function

#End Region

#Region "Offline folders"
    'Offline folders
    Public Function IsAssetMediaBlock(ByVal MimeType As String) As Boolean
        ' Only these three exact, case-sensitive MIME strings give True; any other value, an empty
        ' string included, gives False.
        Dim rtn As Boolean
        If (MimeType = "application/x-shockwave-flash" Or MimeType = "video/x-ms-wmv" Or MimeType = "video/x-ms-wma") Then

            rtn = True
        Else
            rtn = False
        End If
        Return rtn
    End Function
#End Region

#Region "Localization"

    ''' <summary>
    ''' Every id in languageList is activated and every other language is deactivated, in one batch
    ''' of two updates. The return value is False after success and stays True only if
    ''' ThrowException returns without throwing.
    ''' </summary>
    Public Function SaveAllSystemLanguages(ByVal languageList As List(Of Integer)) As Boolean
        Dim languageIdList As New List(Of String)()
        Dim languageIds As String = ""
        Dim errorLang As Boolean = True
        Dim sqlText As String = ""
        Try
            For i As Integer = 0 To languageList.Count - 1
                ' Each Integer becomes a String as it is added, so the list can be joined. For
                ' example, {1033, 1036} becomes "1033,1036", which is bound as one nvarchar
                ' parameter and split by dbo.splitid.
                languageIdList.Add(languageList(i))
            Next
            languageIds = Join(languageIdList.ToArray(), ",")
            sqlText = "Update language_type Set activated=1 Where Language_id IN (select id from dbo.splitid(@Language_id, ',')); Update language_type Set activated=0 Where Language_id NOT IN (select id from dbo.splitid(@Language_id, ','))"
            Using connLang As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdLang As SqlCommand = New SqlCommand(sqlText, connLang)
                    cmdLang.CommandType = CommandType.Text
                    connLang.Open()
                    cmdLang.Parameters.Add("@Language_id", SqlDbType.NVarChar).Value = languageIds
                    cmdLang.ExecuteNonQuery()
                End Using
            End Using
            errorLang = False

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return errorLang
    End Function

    ''' <summary>
    ''' Runs the parameterless procedure cms_activatelanguage with a one-hour command timeout, set
    ''' before the connection opens.
    ''' </summary>
    Public Sub UpdateTaxonomyLanguageMapping()
        Try
            Using conn As DbConnection = GetDBConnection()
                Using sqlComm As DbCommand = GetDBCommand(conn, "cms_activatelanguage")
                    sqlComm.CommandTimeout = 3600
                    conn.Open()
                    sqlComm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs cms_deactivatelanguage for one language and passes this machine's DNS host name as
    ''' siteAddress, with the same one-hour timeout.
    ''' </summary>
    Public Sub CleanLanguageItems(ByVal languageId As Integer)
        Try
            Using conn As DbConnection = GetDBConnection()
                Using sqlComm As DbCommand = GetDBCommand(conn, "cms_deactivatelanguage")
                    sqlComm.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId, DbType.Int32, 4))
                    sqlComm.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", System.Net.Dns.GetHostName(), DbType.String, 1000))
                    sqlComm.CommandTimeout = 3600
                    conn.Open()
                    sqlComm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs two queries into one result. First come the active languages the content already exists
    ''' in, tagged "VIEW", then the active languages it does not exist in, tagged "ADD"; each group
    ''' is sorted by language_name. A content id with no rows gets every active language tagged
    ''' "ADD".
    ''' </summary>
    Public Function DisplayAddViewLanguage(ByVal ContentId As Long) As Collection
        Dim ListDataInner As New Collection
        Dim ListDataOuter As New Collection
        Dim sqlText As String = ""
        Try
            sqlText = "select language_id,language_name, local_name, xml_lang from language_type where activated=1 and language_id  in (select content_language from content where content_id =@content_id) "
            sqlText = sqlText & " order by language_name "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using lcmd As New SqlCommand(sqlText, conn)
                    lcmd.CommandType = CommandType.Text
                    lcmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentId
                    conn.Open()

                    Using dr As SqlDataReader = lcmd.ExecuteReader()
                        While dr.Read()
                            ListDataInner.Add(CType(dr("language_id"), Integer), "ID")
                            ListDataInner.Add(EkFunctions.ReadDbString(dr("language_name")), "Name")
                            ListDataInner.Add(EkFunctions.ReadDbString(dr("local_name")), "LocalName")
                            ListDataInner.Add(EkFunctions.ReadDbString(dr("xml_lang")), "XmlLang")
                            ListDataInner.Add("VIEW", "Type")

                            ListDataOuter.Add(ListDataInner)
                            ' The same variable is replaced after each row, and the second loop
                            ' keeps using it, so rows from the two queries never share a
                            ' Collection.
                            ListDataInner = New Collection
                        End While
                    End Using

                End Using
            End Using

            sqlText = "select language_id,language_name, local_name, xml_lang from language_type where activated=1 and language_id  not in (select content_language from content where content_id =@content_id)"
            sqlText = sqlText & " order by language_name "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using lcmd As New SqlCommand(sqlText, conn)
                    lcmd.CommandType = CommandType.Text
                    lcmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentId
                    conn.Open()

                    Using dr As SqlDataReader = lcmd.ExecuteReader()
                        While dr.Read()
                            ListDataInner.Add(CType(dr("language_id"), Integer), "ID")
                            ListDataInner.Add(EkFunctions.ReadDbString(dr("language_name")), "Name")
                            ListDataInner.Add(EkFunctions.ReadDbString(dr("local_name")), "LocalName")
                            ListDataInner.Add(EkFunctions.ReadDbString(dr("xml_lang")), "XmlLang")
                            ListDataInner.Add("ADD", "Type")


                            ListDataOuter.Add(ListDataInner)
                            ListDataInner = New Collection
                        End While
                    End Using

                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (ListDataOuter)
    End Function

    ''' <summary>
    ''' Returns the active languages in which the item has a row with content_status 'A'. The query
    ''' has no ORDER BY, and an unknown id gives an empty list.
    ''' </summary>
    Public Function GetAllTranslatedLanguages(ByVal contentId As Long) As List(Of LanguageData)
        Dim list As New List(Of LanguageData)

        Try

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using lcmd As New SqlCommand("select language_id,language_name from language_type where activated=1 and language_id  in (select content_language from content where content_id =@content_id and content_status='A')", conn)
                    lcmd.CommandType = CommandType.Text
                    lcmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentId
                    conn.Open()

                    Using dr As SqlDataReader = lcmd.ExecuteReader()
                        While dr.Read()

                            Dim contentLanguage As New LanguageData
                            contentLanguage.Id = EkFunctions.ReadDbWholeNumber(dr("language_id"))
                            contentLanguage.Name = EkFunctions.ReadDbString(dr("language_name"))
                            list.Add(contentLanguage)

                        End While
                    End Using

                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (list)
    End Function

    Public Function GetSiteLanguage() As Integer
        ' Reads the default language from the request information rather than from the database.
        Return m_RequestInfo.DefaultContentLanguage
    End Function

    ''' <summary>
    ''' Returns the text from startPos up to the next strExp, matched without regard to case, and
    ''' moves startPos onto the delimiter itself, not past it. For "a,bc" with startPos 1 and ",",
    ''' it returns "a" and sets startPos to 2; called again with 3, it finds no delimiter, returns
    ''' "bc" and sets startPos to 4. A startPos of -1 returns "" and leaves startPos unchanged.
    ''' </summary>
    Private Function GetNextFromCommaStr(ByRef startPos As Long, ByVal strValue As String, ByVal strExp As String) As String
        Dim ret As String
        Dim iPos As Integer = 0
        If (startPos <> -1) Then
            iPos = InStr(startPos, strValue, strExp, CompareMethod.Text)
        Else
            Return ""
        End If

        If (iPos = 0) Then
            'Last one
            ret = Mid(strValue, startPos, Len(strValue) - startPos + 1)
            startPos = Len(strValue)
        Else
            ret = Mid(strValue, startPos, iPos - startPos)
            startPos = iPos
        End If
        GetNextFromCommaStr = ret
    End Function
#End Region

End Class
