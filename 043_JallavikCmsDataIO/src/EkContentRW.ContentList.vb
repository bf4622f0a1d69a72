' Reads one page of content records for a content search and queues document-management work items
' through a stored procedure. GetContentList gets a SQL template from GetReadableContentSql and
' fills it with paging bounds, an ORDER BY, and a WHERE clause. That WHERE clause is built from
' the criteria plus permission, readability and content-type conditions. Each row of the first
' result set becomes a ContentData, and the total count is read from the second result set. The
' recursive-folder step and GetContentTypeWhereClause both remove filters from the criteria before
' criteria.GenerateSql runs, so that order matters. GetContentColumnMap supplies the
' property-to-column map passed in as columnMap, and AddWorkToService sends collection values to
' add_worktobedone for three action codes.
Imports System.Data.Common
Imports System.Text
Imports Jallavik.ASM.AssetConfig
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"

#End Region

#Region "Privates"

#Region "ContentSearch Support"

#Region "GetContentList"

    ''' <summary>
    ''' Returns one page of rows as ContentData and changes the caller's criteria along the way: it
    ''' may remove its FolderId and ContentType filters, and it sets PagingInfo.TotalRecords. Any
    ''' exception is logged and rethrown.
    ''' </summary>
    Private Function GetContentList(ByVal criteria As Criteria(Of ContentProperty), ByVal folderRecursive As Boolean, ByVal filterNonReadableContent As Boolean, ByVal tableName As String, ByVal columnMap As Dictionary(Of ContentProperty, String)) As List(Of ContentData)
        Try
            Dim contents As New List(Of ContentData)
            Dim returnContent As ContentData
            Dim sqlCounter As New StringBuilder
            Dim fieldsClause As String = ""
            Dim sqlText As String
            Dim orderbyClause As String = ""

            'The Join on the folder table should not be used if we are doing a Recursive folder search.  It joins
            'to a table value function that does a recursive search.
            Dim folderId As Long = 0
            Dim assetHtml As String = String.Empty
            Dim assetTeaser As String = String.Empty
            Dim allMultiSiteList As List(Of FolderDomainData) = Nothing

            ' Example: a FolderId filter EqualTo 12 is removed from the criteria, folderId becomes
            ' 12, and the recursive child-folder join is used. With any other operator the filter
            ' stays in the criteria and folderRecursive ends False. If the value does not parse as
            ' a Long, the filter is still removed, so no folder condition is applied at all.
            If folderRecursive Then
                'If the FolderRecursive flag is set to true, then we need to find the filter for the folder ID
                'and capture the value so that it can be passed to the recursion function and then we will remove
                'the folder filters from the criteria.  This same Filters collection is also used in the code 
                'abstraction used to generate the SQL text.
                folderRecursive = False 'set this to false.  If we find the filters for the folder ID and one of THOSE is = we will set back to true to indicate we should use the recursion join
                Dim filter As CriteriaFilter(Of ContentProperty) = criteria.FindFieldFilter(ContentProperty.FolderId)
                If filter IsNot Nothing AndAlso filter.Operator = CriteriaFilterOperator.EqualTo Then
                    criteria.Filters.Remove(filter)
                    If Long.TryParse(filter.Value.ToString(), folderId) Then
                        'Set the flag back to true
                        folderRecursive = True
                    End If
                End If
            End If

            ' The recursive template joins the content table to the child folders of folderId. The
            ' plain template selects from the table alone.
            If folderRecursive Then
                sqlText = GetReadableContentSql(tableName, True, folderId)
            Else
                sqlText = GetReadableContentSql(tableName)
            End If

            Using connection As DbConnection = GetDBConnection()

                ' The command starts with the empty text of sqlCounter and gets its real text from
                ' the String.Format further down.
                Using command As DbCommand = GetDBCommand(connection, sqlCounter.ToString())

                    ' This must run before GenerateSql. It removes the Assets and
                    ' NonLibraryContent content-type filters from the criteria and turns them into
                    ' range conditions, so GenerateSql never sees them.
                    Dim contentTypeWhereClause As String = GetContentTypeWhereClause(criteria)

                    ' GenerateSql is given the command and the column map, and writes its
                    ' condition text and sort text back into fieldsClause and orderbyClause.
                    criteria.GenerateSql(command, columnMap, fieldsClause, orderbyClause)

                    ' The clause always gets a WHERE, because the permission condition below is
                    ' always appended. Example: a generated "content_title = ..." becomes " WHERE
                    ' content_title = ... AND (private = 0 OR ...)".
                    If fieldsClause.Length > 0 Then
                        fieldsClause = " WHERE " & fieldsClause & " AND "
                    Else
                        fieldsClause = " WHERE "
                    End If

                    'Add the filter for content permissions
                    fieldsClause = fieldsClause & "(private = 0 OR (private = 1 AND dbo.IsAllowed(content_id, content_language," & m_objRI.UserId.ToString & ") = 1)) "

                    'Add the filter for non-readable content
                    If filterNonReadableContent Then
                        'Add the filter for content readability
                        fieldsClause = fieldsClause & "and dbo.CanReadContent(content_id, content_language," & m_objRI.UserId.ToString & ") = 1 "
                    End If

                    ' The content-type text is joined to the permission conditions with "and", so
                    ' it can only narrow the result.
                    If contentTypeWhereClause.Length > 0 Then
                        fieldsClause = fieldsClause & "and (" & contentTypeWhereClause & ")"
                    End If

                    ' Falling back to content_id keeps an ORDER BY available for the ROW_NUMBER()
                    ' OVER clause, which SQL Server requires to have one.
                    If orderbyClause.Length > 0 Then
                        orderbyClause = " ORDER BY " & orderbyClause
                    Else
                        orderbyClause = " ORDER BY content_id "
                    End If

                    Dim startRow As Integer = criteria.PagingInfo.StartRow
                    Dim endRow As Integer = criteria.PagingInfo.EndRow

                    command.CommandType = CommandType.Text
                    ' Placeholders: {0} is startRow, {1} is endRow (used both as the TOP count and
                    ' as the upper row bound), {2} is the ORDER BY, and {3} is the WHERE clause,
                    ' which appears in both the page query and the count query. Example: StartRow
                    ' 11 and EndRow 20 give TOP 20 and keep rows 11 to 20 inclusive.
                    command.CommandText = String.Format(sqlText, startRow, endRow, orderbyClause, fieldsClause)

                    connection.Open()

                    ' On staging, the multi-site list is fetched once per call and reused for
                    ' every row's link replacement below. Otherwise it stays Nothing.
                    If (m_RequestInfo.IsStaging) Then
                        allMultiSiteList = GetMultiSiteList()
                    End If

                    ' CloseConnection makes disposing the reader also close the connection opened
                    ' above.
                    Using reader As DbDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)

                        While reader.Read()
                            returnContent = New ContentData
                            returnContent.Id = EkFunctions.ReadDbLong(reader("content_id"))
                            returnContent.Title = reader("content_title").ToString()
                            returnContent.LanguageId = EkFunctions.ReadDbWholeNumber(reader("content_language"))

                            returnContent.Status = CStr(reader("content_status"))
                            returnContent.DateCreated = EkFunctions.ReadDbDate(reader("date_created"))
                            returnContent.UserId = EkFunctions.ReadDbLong(reader("user_id"))

                            returnContent.EditorLastName = reader("last_edit_lname").ToString()
                            returnContent.EditorFirstName = reader("last_edit_fname").ToString()
                            ' LastEditDate is stored as the string form of the date read from the
                            ' row. The display value is formatted from that string near the end of
                            ' the loop.
                            returnContent.LastEditDate = CStr(EkFunctions.ReadDbDate(reader("last_edit_date")))
                            returnContent.FolderId = EkFunctions.ReadDbLong(reader("Folder_Id"))

                            returnContent.IsInherited = EkFunctions.ReadDbBool(reader("Inherit_Permissions"))
                            returnContent.InheritedFrom = EkFunctions.ReadDbLong(reader("Inherit_Permissions_From"))
                            returnContent.IsXmlInherited = EkFunctions.ReadDbBool(reader("Inherit_xml"))
                            returnContent.XmlInheritedFrom = EkFunctions.ReadDbLong(reader("Inherit_xml_From"))

                            returnContent.IsPrivate = EkFunctions.ReadDbBool(reader("Private_Content"))
                            returnContent.ContType = EkFunctions.ReadDbWholeNumber(reader("Content_Type"))
                            returnContent.SubType = CType(EkFunctions.ReadDbWholeNumber(reader("content_subtype")), EkEnumeration.CMSContentSubtype)
                            returnContent.ExternalTypeId = EkFunctions.ReadDbLong(reader("ExternalContentTypeId"))

                            returnContent.IsSearchable = EkFunctions.ReadDbBool(reader("searchable"))
                            returnContent.IsPublished = EkFunctions.ReadDbBool(reader("published"))

                            returnContent.Path = CStr(reader("folderpath"))

                            ' Only on staging, and not for PageBuilderData, do the html and teaser
                            ' of content types 1 to 4 pass through ReplaceLinks with the
                            ' multi-site list before being stored. Every other row copies both
                            ' columns as they are.
                            If m_RequestInfo.IsStaging AndAlso returnContent.SubType <> EkEnumeration.CMSContentSubtype.PageBuilderData Then
                                If returnContent.ContType = 1 OrElse returnContent.ContType = 2 OrElse returnContent.ContType = 3 OrElse returnContent.ContType = 4 Then
                                    assetHtml = EkFunctions.ReadDbString(reader("content_html"))
                                    assetTeaser = EkFunctions.ReadDbString(reader("content_teaser"))
                                    ReplaceLinks(assetHtml, assetTeaser, allMultiSiteList)
                                    returnContent.Html = assetHtml
                                    returnContent.Teaser = assetTeaser
                                Else
                                    returnContent.Html = reader("Content_html").ToString()
                                    returnContent.Teaser = reader("content_teaser").ToString()
                                End If
                            Else
                                returnContent.Html = reader("Content_html").ToString()
                                returnContent.Teaser = reader("content_teaser").ToString()
                            End If

                            returnContent.LanguageDescription = reader("Language_Name").ToString()
                            returnContent.GoLive = EkFunctions.FormatDBDate(EkFunctions.ReadDbDate(reader("go_live")))
                            returnContent.EndDate = EkFunctions.FormatDBDate(EkFunctions.ReadDbDate(reader("end_date")))

                            ' The quicklink is built from IsPrivate as read from Private_Content.
                            ' The inherited override below happens after this call.
                            returnContent.Quicklink = GetQuicklink(EkFunctions.ReadDbString(reader("filename")), returnContent.Id, returnContent.LanguageId, returnContent.ContType, m_RequestInfo.HostUrl, EkFunctions.ReadDbString(reader("staginghost_domain_name")), EkFunctions.ReadDbString(reader("productionhost_domain_name")), returnContent.IsPrivate, "")

                            returnContent.Text = EkFunctions.GetContentTextToIndex(EkFunctions.ReadDbString(reader("Content_Text")))

                            'If the Inherited flag is set to true, then we know the object is not private
                            If returnContent.IsInherited Then
                                ' A row that inherits permissions is reported as not private,
                                ' whatever its Private_Content column holds.
                                returnContent.IsPrivate = False
                            Else
                                returnContent.IsPrivate = EkFunctions.ReadDbBool(reader("Private_Content"))
                            End If

                            ' Each row gets a new AssetData. ReadAssetFields fills it from the
                            ' same reader row and sets asset_Exists when asset fields are present.
                            returnContent.AssetData = New Common.AssetData()
                            Dim asset_Exists As Boolean = False

                            ReadAssetFields(reader, returnContent.AssetData, asset_Exists)

                            ' File extension, icon, image URL and MIME type come from the asset
                            ' management service only when an asset exists and the code runs
                            ' inside an HTTP request. Otherwise they stay as ReadAssetFields left
                            ' them.
                            If (asset_Exists And System.Web.HttpContext.Current IsNot Nothing) Then
                                Dim host As AssetManagement.AssetManagementService = New AssetManagement.AssetManagementService()
                                Dim fileInfo As AssetFileInformation = host.GetFileInformation(returnContent.AssetData.Version)

                                returnContent.AssetData.FileExtension = fileInfo.FileExtension
                                returnContent.AssetData.Icon = fileInfo.ImageUrl
                                returnContent.AssetData.ImageUrl = fileInfo.ImageUrl
                                returnContent.AssetData.MimeType = fileInfo.MimeType
                            End If

                            ' Content types 1 to 4 always end with MIME type text/html and the
                            ' content form icon, which overrides any values set by the asset
                            ' service above. Both branches set the same values.
                            If (1 = returnContent.ContType) Or (3 = returnContent.ContType) Then
                                'need to get content html
                                returnContent.AssetData.MimeType = "text/html"
                                returnContent.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/contentForm.png")
                            ElseIf (2 = returnContent.ContType) Or (4 = returnContent.ContType) Then
                                returnContent.AssetData.MimeType = "text/html"
                                returnContent.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/contentForm.png")
                            End If

                            ' For type 104 the icon is chosen by MIME type. Example: "Audio/MPEG"
                            ' lowercases to contain "audio/" and gets the audio icon. Any other
                            ' MIME type keeps the image URL it already had.
                            If (104 = returnContent.ContType) Then
                                If returnContent.AssetData.MimeType.ToLowerInvariant.IndexOf("audio/") > -1 Then
                                    returnContent.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/FileTypes/audio.png")
                                ElseIf returnContent.AssetData.MimeType.ToLowerInvariant.IndexOf("video/") > -1 Then
                                    returnContent.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/FileTypes/video.png")
                                End If
                            End If
                            ' Generate an image tag for this asset's image
                            If Len(returnContent.AssetData.ImageUrl) > 0 Then
                                ' When there is an image URL, Icon is replaced by a 16 by 16 img
                                ' tag whose src and alt are both that URL, each passed through
                                ' HtmlEncodedAttribute.
                                Dim strRtn As String = "<img"
                                strRtn += HtmlEncodedAttribute("src", returnContent.AssetData.ImageUrl)
                                strRtn += HtmlEncodedAttribute("width", "16")
                                strRtn += HtmlEncodedAttribute("height", "16")
                                strRtn += HtmlEncodedAttribute("border", "0")
                                strRtn += HtmlEncodedAttribute("alt", returnContent.AssetData.ImageUrl)
                                strRtn += ">"
                                returnContent.AssetData.Icon = strRtn
                            End If

                            ' Get localized string for date fields:
                            returnContent.DisplayLastEditDate = EkFunctions.FormatDisplayDate(returnContent.LastEditDate, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                            ' Display dates are formatted for the valid content language and the
                            ' user's time zone from the request, separately from the raw values
                            ' stored above.
                            returnContent.DisplayDateCreated = EkFunctions.FormatDisplayDate(returnContent.DateCreated, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                            returnContent.DisplayGoLive = EkFunctions.FormatDisplayDate(returnContent.GoLive, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                            returnContent.DisplayEndDate = EkFunctions.FormatDisplayDate(returnContent.EndDate, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)

                            contents.Add(returnContent)
                        End While

                        'Get the total count from the second recordset that comes back from the SQL
                        reader.NextResult()
                        ' The second result set is the count query from GetReadableContentSql. Its
                        ' single value is the number of matching rows regardless of paging.
                        reader.Read()
                        'Get the TotalRecords and set it back to the caller in the PagingInfo object
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0)

                    End Using

                End Using

            End Using

            Return contents

        Catch ex As Exception
            ' The exception is logged, and Throw rethrows it with its original stack, so callers
            ' still see the failure.
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns ContentType filters for Assets and NonLibraryContent into SQL range text and removes
    ''' those filters from the criteria. Filters with any other content-type value stay in the
    ''' criteria and are left for GenerateSql. Example: one Assets filter returns "content_type
    ''' &gt;= 100 AND content_type &lt;= 1099" followed by a line break. With no matching filters
    ''' the result is empty, and GetContentList then adds no content-type condition.
    ''' </summary>
    Private Function GetContentTypeWhereClause(ByVal criteria As Criteria(Of ContentProperty)) As String
        Dim whereClause As New StringBuilder
        Dim filters As List(Of CriteriaFilter(Of ContentProperty)) = criteria.FindAllFieldFilters(ContentProperty.ContentType)

        For Each filter As CriteriaFilter(Of ContentProperty) In filters
            ' The filter value is converted implicitly to the content type enumeration so it can
            ' be matched against the two cases below.
            Dim contentType As EkEnumeration.CMSContentType = filter.Value
            Select Case contentType
                Case EkEnumeration.CMSContentType.Assets
                    criteria.Filters.Remove(filter)
                    'Get any Custom Content Types
                    whereClause.AppendLine("content_type >= 100 AND content_type <= 1099")

                Case EkEnumeration.CMSContentType.NonLibraryContent
                    criteria.Filters.Remove(filter)

                    whereClause.AppendLine(
                        "(content_type = 1 OR content_type = 2 OR content_type = 3333 OR  " &
                        "(100 <= content_type AND content_type <= 1099) OR content_type = 2)")
            End Select
        Next

        Return whereClause.ToString()
    End Function

    ''' <summary>
    ''' Non-recursive overload, which passes False and a folder id of 0 so no folder join is
    ''' emitted.
    ''' </summary>
    Private Function GetReadableContentSql(ByVal tableName As String) As String
        Return GetReadableContentSql(tableName, False, 0)
    End Function

    ''' <summary>
    ''' Builds a two-statement template. The first statement returns rows numbered by ROW_NUMBER and
    ''' trimmed to the requested page. The second counts every matching row. The table name and
    ''' folder id are inserted now, while {0} to {3} are left as literal placeholders for the
    ''' String.Format in GetContentList. Example: folderId 12 emits "join
    ''' dbo.GetRecursiveChildFolders(12,0, 1) folders".
    ''' </summary>
    Private Function GetReadableContentSql(ByVal tableName As String, ByVal folderRecursive As Boolean, ByVal folderId As Long) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT *")
        sql.AppendLine("FROM ( ")
        sql.AppendLine(" SELECT TOP {1} ROW_NUMBER() OVER ({2})")
        sql.AppendLine(" AS Row")
        sql.AppendLine(" ,*")
        'Check to see if we have to join using the recursive folders function
        If folderRecursive Then
            sql.AppendLine(" FROM " & tableName & " contentTbl")
            sql.AppendLine(" join dbo.GetRecursiveChildFolders(" & folderId & ",0, 1) folders")
            sql.AppendLine("     on folders.folderId = contentTbl.Folder_Id")
        Else
            sql.AppendLine(" FROM " & tableName & " contentTbl")
        End If
        ' The WHERE clause sits inside the subquery, so filtering happens before rows are
        ' numbered, and Row counts only matching rows.
        sql.AppendLine("{3})")
        sql.AppendLine("AS ContentWithRowNumbers")
        ' Both bounds are inclusive. TOP {1} already stops numbering at the upper bound, and this
        ' keeps rows from {0} onward.
        sql.AppendLine("WHERE(Row >= {0} And Row <= {1}) ")
        ' The count repeats the same table, the same folder join and the same {3} filter, so
        ' TotalRecords matches the paged query's filtering without its row limits.
        sql.AppendLine("Select count(*) from " & tableName & " contentTbl")

        'Check to see if we have to join using the recursive folders function
        If folderRecursive Then
            sql.AppendLine(" join dbo.GetRecursiveChildFolders(" & folderId & ",0, 1) folders")
            sql.AppendLine("     on folders.folderId = contentTbl.Folder_Id")
        End If

        sql.AppendLine("{3}")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Maps 16 content properties to column names and builds a new dictionary on each call. Because
    ''' Add throws on a repeated key, each property appears once. The FolderPath, domain-name and
    ''' inherit columns are the ones read back by name in GetContentList.
    ''' </summary>
    Public Function GetContentColumnMap() As Dictionary(Of ContentProperty, String)
        Dim columns As New Dictionary(Of ContentProperty, String)()

        Dim property1 As ContentProperty
        Dim column As String
        property1 = ContentProperty.Id : column = "content_id" : columns.Add(property1, column)
        property1 = ContentProperty.FolderId : column = "folder_id" : columns.Add(property1, column)
        property1 = ContentProperty.Title : column = "content_title" : columns.Add(property1, column)
        property1 = ContentProperty.LanguageId : column = "content_language" : columns.Add(property1, column)
        property1 = ContentProperty.DateCreated : column = "date_created" : columns.Add(property1, column)
        property1 = ContentProperty.LastEditDate : column = "last_edit_date" : columns.Add(property1, column)
        property1 = ContentProperty.LastEditorFirstName : column = "last_edit_fname" : columns.Add(property1, column)
        property1 = ContentProperty.LastEditorLastName : column = "last_edit_lname" : columns.Add(property1, column)
        property1 = ContentProperty.Status : column = "content_status" : columns.Add(property1, column)
        property1 = ContentProperty.ContentType : column = "content_type" : columns.Add(property1, column)
        property1 = ContentProperty.UserId : column = "user_id" : columns.Add(property1, column)
        property1 = ContentProperty.FolderName : column = "Folder_Name" : columns.Add(property1, column)

        'Virtual fields, these need to work with a FUNCTION in the database
        property1 = ContentProperty.FolderPath : column = "FolderPath" : columns.Add(property1, column)
        property1 = ContentProperty.StagingDomainName : column = "staginghost_domain_name" : columns.Add(property1, column)
        property1 = ContentProperty.ProduvtionDomainName : column = "productionhost_domain_name" : columns.Add(property1, column)

        property1 = ContentProperty.InheritedFrom : column = "inherit_permissions_from" : columns.Add(property1, column)

        Return columns
    End Function

#End Region

#Region "User Synchronized Subscription Methods"
    ''' <summary>
    ''' Runs the sync_getallsubscribedcontent stored procedure with the start row version and sync
    ''' type. The adapter places every result set it returns into the DataSet as a separate table.
    ''' </summary>
    Public Function GetAllSynchronizedSubscription(ByVal startVersion As Int64, ByVal syncType As Int32) As DataSet
        ' Code assumes the table exists.
        Dim ds As New DataSet

        Dim adapter As New SqlClient.SqlDataAdapter
        Using con As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("sync_getallsubscribedcontent", con)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add("@rowversion", SqlDbType.BigInt).Value = startVersion
                command.Parameters.Add("@synctype", SqlDbType.TinyInt).Value = syncType
                con.Open()
                adapter.SelectCommand = command
                adapter.Fill(ds)
            End Using
        End Using

        Return ds
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Queues a work item through add_worktobedone only for action codes 8000, 4000 and 2097232;
    ''' any other code does nothing. Failures are written to the event log as information and not
    ''' rethrown, and the connection is closed in Finally whether or not the call succeeded.
    ''' </summary>
    Public Sub AddWorkToService(ByVal cCont As Collection, ByVal actionTaken As Int32)
        Dim actionConn As DbConnection = Nothing

        ' Or evaluates all three comparisons, which is harmless here because none has side
        ' effects.
        If ((actionTaken = 8000) Or (actionTaken = 4000) Or (actionTaken = 2097232)) Then
            Try
                actionConn = Provider.CreateConnection
                actionConn.ConnectionString = Me.m_RequestInfo.ConnectionString
                Dim actionCmd As DbCommand = Provider.CreateCommand
                actionCmd.Connection = actionConn
                actionCmd.CommandText = "add_worktobedone"
                actionCmd.CommandType = CommandType.StoredProcedure
                ' The timeout is given in seconds.
                actionCmd.CommandTimeout = 120
                ' For action 2097232 the parameters come from the messageid, topiclang, newtopic
                ' and userid keys. messageid fills inContent_id, newtopic fills inContent_type and
                ' userid fills inFolder_id.
                If (actionTaken = 2097232) Then
                    actionCmd.Parameters.Clear()
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_id", cCont("messageid"), DbType.Int64, 8, ParameterDirection.Input))
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_language", cCont("topiclang"), DbType.Int32, 4, ParameterDirection.Input))
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAction_to_perform", actionTaken, DbType.Int32, 4, ParameterDirection.Input))
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAction_status", "performAction", DbType.String, 40, ParameterDirection.Input))
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAction_priority", 0, DbType.Int32, 4, ParameterDirection.Input))

                    Dim Server_id As [String] = Nothing
                    ' When no DocumentManagerData instance exists, an error is logged and
                    ' inServer_id is sent with a Nothing value instead of a server id.
                    If DocumentManagerData.Instance Is Nothing Then
                        EkException.WriteToEventLog("DocumentManagerData.Instance in EkContentRW should not be null!", EventLogEntryType.Error)
                    Else
                        Server_id = DocumentManagerData.Instance.ServerID()
                    End If
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inServer_id", Server_id, DbType.String, 40, ParameterDirection.Input))
                    ' This action never sends an asset id.
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAsset_id", DBNull.Value, DbType.String, 40, ParameterDirection.Input))
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_type", cCont("newtopic"), DbType.Int32, 4, ParameterDirection.Input))
                    actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inFolder_id", cCont("userid"), DbType.Int64, 8, ParameterDirection.Input))
                    actionConn.Open()
                    actionCmd.ExecuteNonQuery()
                Else
                    ' For actions 8000 and 4000 nothing is sent unless the collection has an
                    ' AssetID key. ContentID, ContentLanguage and ContentType each fall back to
                    ' DBNull when absent.
                    If (EkFunctions.DoesKeyExist(cCont, "AssetID")) Then
                        actionCmd.Parameters.Clear()

                        If (EkFunctions.DoesKeyExist(cCont, "ContentID")) Then
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_id", cCont("ContentID"), DbType.Int64, 8, ParameterDirection.Input))
                        Else
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_id", DBNull.Value, DbType.Int64, 8, ParameterDirection.Input))
                        End If

                        If (EkFunctions.DoesKeyExist(cCont, "ContentLanguage")) Then
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_language", cCont("ContentLanguage"), DbType.Int32, 4, ParameterDirection.Input))
                        Else
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_language", DBNull.Value, DbType.Int32, 4, ParameterDirection.Input))
                        End If

                        If (EkFunctions.DoesKeyExist(cCont, "ContentType")) Then
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_type", cCont("ContentType"), DbType.Int32, 4, ParameterDirection.Input))
                        Else
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inContent_type", DBNull.Value, DbType.Int32, 4, ParameterDirection.Input))
                        End If

                        actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAction_to_perform", actionTaken, DbType.Int32, 4, ParameterDirection.Input))
                        actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAction_status", "performAction", DbType.String, 40, ParameterDirection.Input))
                        actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAction_priority", 0, DbType.Int32, 4, ParameterDirection.Input))
                        Dim Server_id As [String] = Nothing
                        If DocumentManagerData.Instance Is Nothing Then
                            EkException.WriteToEventLog("DocumentManagerData.Instance in EkContentRW should not be null!", EventLogEntryType.Error)
                        Else
                            Server_id = DocumentManagerData.Instance.ServerID()
                        End If
                        actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inServer_id", Server_id, DbType.String, 40, ParameterDirection.Input))

                        If (EkFunctions.DoesKeyExist(cCont, "AssetID")) Then
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAsset_id", cCont("AssetID"), DbType.String, 40, ParameterDirection.Input))
                        Else
                            actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inAsset_id", DBNull.Value, DbType.String, 40, ParameterDirection.Input))
                        End If

                        ' FolderID is read without a key check. If the key is missing, the
                        ' Collection raises an error that the Catch below logs, and no work item
                        ' is added.
                        actionCmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("inFolder_id", cCont("FolderID"), DbType.Int64, 8, ParameterDirection.Input))
                        actionConn.Open()
                        actionCmd.ExecuteNonQuery()
                    End If
                End If
            Catch ex As Exception
                ' Errors are recorded only as an information entry containing the message, and the
                ' caller is not told the work item failed.
                EkException.WriteToEventLog(ex.Message, EventLogEntryType.Information)
            Finally
                If Not IsNothing(actionConn) Then
                    actionConn.Close()
                End If
            End Try
        End If
    End Sub

    Public Sub AddWorkToServiceForSuggested(ByVal cCont As Collection, ByVal actionTaken As Int32)
    End Sub

#End Region

#Region "Member Functions"

#End Region

End Class
