' Reads stored history versions of content and restores one as current content. SearchAssetHistory
' asks the asset management service for asset versions that match a search text, then loads their
' history rows. GetHistoryContent loads one history row, joined to its live content row, into a
' keyed Collection. It can rewrite links, append asset view markup and attach metadata.
' GetContentIdFromHistId and RestoreHistoryContent both build on GetHistoryContent. The restore
' merges historic metadata into the current metadata types through ProcessHistoricMetadata, then
' writes the edit, save and history tables in that order. Every failure is handed to
' EkException.ThrowException.
Imports Jallavik.Cms.Search.Expressions
Imports System.Text
Imports System.Web
Imports System.Collections.Generic
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Resource
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.API.Content.EkContent
Imports Jallavik.Cms.Workarea.Framework
Imports Jallavik.Cms.Instrumentation

#Region "EkContentRW"
Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Returns one Collection per matching history row, newest first. The result is empty when the
    ''' request context is invalid or the service finds nothing. It is Nothing when the content
    ''' language is not valid.
    ''' </summary>
    Public Function SearchAssetHistory(ByVal assetId As String, ByVal SearchText As String) As Collection
        Dim sSqlSelect As New System.Text.StringBuilder
        Dim colRetData As New Collection
        Dim colData As New Collection
        Dim sUserName As String
        Try
            If Not EkFunctions.IsContextValid Then Return colRetData
            ' The returned strings are compared against asset_version in the query below, not
            ' against history_id.
            Dim arrHistIds As String() = (New AssetManagement.AssetManagementService()).SearchHistoryData(SearchText, assetId)
            If arrHistIds Is Nothing OrElse arrHistIds.Length < 1 Then Return colRetData
            If Not EnsureValidLanguage() Then
                Return Nothing
            End If
            ' The reader later reads this column as date_inserted_date, so the expression built by
            ' GetDateRequest must carry that name.
            sSqlSelect.Append("SELECT DISTINCT(asset_version), history_id, content_title, content_language,history_comment, " & EkFunctions.GetDateRequest("date_inserted", "", m_RequestInfo.ProviderInvariantName) & ", user_firstname, user_lastname, ")
            sSqlSelect.Append("content_status, xml_config_id, template_id ")
            sSqlSelect.Append("FROM content_history ")
            ' splitcomma turns the single comma-joined parameter back into rows, so the whole id
            ' list travels as one parameter. Rows with a null asset_version never match.
            sSqlSelect.Append("WHERE asset_version is not null and ( asset_version IN (select * from splitcomma(@asset_ids))) AND content_language=@content_language")
            sSqlSelect.Append(" ORDER BY history_id DESC ")


            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSqlSelect.ToString(), connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    ' For example, the ids {"12","15"} are sent as "12,15".
                    command.Parameters.Add("@asset_ids", SqlDbType.NVarChar).Value = String.Join(",", arrHistIds)
                    connection.Open()
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While (reader.Read())
                            ' Keys must be unique within one row's Collection, because Add throws
                            ' on a duplicate key.
                            colData.Add(System.Convert.ToInt64(reader("history_id")), "HistoryID", , )
                            colData.Add(EkFunctions.ReadDbString(reader("content_title")), "ContentTitle", , )
                            colData.Add(EkFunctions.ReadDbString(reader("content_language")), "ContentLanguage", , )
                            colData.Add(EkFunctions.ReadDbString(reader("history_comment")), "Comment", , )
                            colData.Add(EkFunctions.ReadDbDate(reader("date_inserted_date")), "DateInserted", , )
                            colData.Add(EkFunctions.ReadDbString(reader("content_status")), "ContentStatus", , )
                            ' DateInserted must already be in the Collection, because the display
                            ' form is built from it using the content language and the user's time
                            ' zone.
                            colData.Add(EkFunctions.FormatDisplayDate(colData.Item("DateInserted"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateInserted", , )
                            ' The last name comes first, so last name "L" and first name "F" give
                            ' "L F".
                            sUserName = EkFunctions.ReadDbString(reader("user_lastname")) & " " & EkFunctions.ReadDbString(reader("user_firstname"))
                            colData.Add(sUserName, "UserName", , )
                            ' These three entries repeat values already stored under other keys,
                            ' so callers can read them under either name.
                            colData.Add(colData.Item("HistoryID"), "HistID", , )
                            colData.Add(colData.Item("Comment"), "ContentComment", , )
                            colData.Add(colData.Item("DisplayDateInserted"), "ContentDate", , )

                            ' XmlConfigID and TemplateID are added only when the column is not
                            ' null, so callers have to check that the key exists before reading
                            ' it.
                            If Not (reader.IsDBNull(reader.GetOrdinal("xml_config_id"))) Then
                                colData.Add(System.Convert.ToInt64(reader("xml_config_id")), "XmlConfigID", , )
                            End If
                            If Not (reader.IsDBNull(reader.GetOrdinal("template_id"))) Then
                                colData.Add(System.Convert.ToInt64(reader("template_id")), "TemplateID", , )
                            End If

                            colRetData.Add(colData)
                            ' The finished row stays referenced by colRetData, so a new Collection
                            ' is needed for the next row; reusing the old one would fill it with
                            ' duplicate keys.
                            colData = New Collection
                        End While

                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' If ThrowException returns instead of throwing, the rows gathered so far are
            ' returned.
            EkException.ThrowException(ex)
        End Try
        Return colRetData
    End Function

    ''' <summary>
    ''' Returns an empty Collection when no history row matches hId, or when the joined content row
    ''' is missing. Metadata is attached only when a row was read.
    ''' </summary>
    Public Function GetHistoryContent(ByVal hId As Long) As Collection

        Dim sSqlSelect As String
        Dim colData As New Collection
        Dim colMetadata As New Collection
        Dim hContent As String = String.Empty
        Dim hTeaser As String = String.Empty
        Dim sitelist As List(Of FolderDomainData) = Nothing
        Try
            ' Each date column is requested through GetDateRequest and read back under its name
            ' with "_date" appended, for example h.go_live as go_live_date.
            sSqlSelect = "SELECT h.history_id, h.content_id, h.content_title, h.content_status, h.history_comment, " & EkFunctions.GetDateRequest("h.date_inserted", "", m_RequestInfo.ProviderInvariantName) & ", " & EkFunctions.GetDateRequest("h.date_created", "", m_RequestInfo.ProviderInvariantName) & ", " & EkFunctions.GetDateRequest("h.date_modified", "", m_RequestInfo.ProviderInvariantName) & ", h.user_firstname, h.user_lastname, h.content_language, h.folder_id,h.approved_ids, " & EkFunctions.GetDateRequest("h.go_live", "", m_RequestInfo.ProviderInvariantName) & ", " & EkFunctions.GetDateRequest("h.end_date", "", m_RequestInfo.ProviderInvariantName) & ",h.end_date_action, h.image,"
            sSqlSelect = sSqlSelect & "h.content_html, "
            sSqlSelect = sSqlSelect & "h.content_text, "
            sSqlSelect = sSqlSelect & "h.content_teaser ,c.content_type,h.asset_id,h.asset_version,h.xml_config_id,h.template_id,h.manual_alias, h.display_name, c.content_subtype "
            ' The inner join needs a content row with the same id and language. History for
            ' content that no longer exists in that language therefore returns nothing.
            sSqlSelect = sSqlSelect & "FROM content_history h,content c WHERE h.history_id = @history_id and (h.content_id=c.content_id and h.content_language=c.content_language)"
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSqlSelect, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@history_id", SqlDbType.BigInt).Value = hId
                    connection.Open()
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        ' The site list is loaded once, and only on staging, because only the
                        ' staging branch below passes it to ReplaceLinks.
                        If (m_RequestInfo.IsStaging) Then
                            sitelist = GetMultiSiteList()
                        End If
                        While (reader.Read())
                            colData.Add(System.Convert.ToInt64(reader("history_id")), "HistoryID", , )
                            colData.Add(System.Convert.ToInt64(reader("content_id")), "ContentID", , )
                            colData.Add(EkFunctions.ReadDbString(reader("content_title")), "ContentTitle", , )
                            colData.Add(EkFunctions.ReadDbString(reader("content_status")), "ContentStatus", , )
                            colData.Add(EkFunctions.ReadDbString(reader("history_comment"), True, True), "Comment", , )
                            colData.Add(EkFunctions.ReadDbDate(reader("date_inserted_date")), "DateInserted", , )
                            colData.Add(EkFunctions.FormatDisplayDate(colData.Item("DateInserted"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateInserted")
                            colData.Add(EkFunctions.ReadDbDate(reader("date_created_date")), "DateCreated", , )
                            colData.Add(EkFunctions.FormatDisplayDate(colData.Item("DateCreated"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateCreated", , )
                            colData.Add(EkFunctions.ReadDbDate(reader("date_modified_date")), "LastEditDate", , )
                            colData.Add(EkFunctions.FormatDisplayDate(colData.Item("LastEditDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastEditDate", , )
                            colData.Add(EkFunctions.ReadDbString(reader("user_firstname")), "EditorFname", , )
                            colData.Add(EkFunctions.ReadDbString(reader("user_lastname")), "EditorLname", , )
                            colData.Add(EkFunctions.ReadDbString(reader("content_language")), "ContentLanguage", , )
                            colData.Add(System.Convert.ToInt64(reader("folder_id")), "FolderID", , )

                            ' A null approver list is stored as an empty string, so Approvers is
                            ' always present.
                            If IsDBNull(reader("approved_ids")) Then
                                colData.Add("", "Approvers", , )
                            Else
                                colData.Add(EkFunctions.ReadDbString(reader("approved_ids")), "Approvers", , )
                            End If
                            colData.Add(reader("content_type"), "ContentType", , )
                            colData.Add(EkFunctions.ReadDbWholeNumber(reader("content_subtype")), "ContentSubType", , )
                            colData.Add(EkFunctions.FormatDBDate(reader("go_live_date")), "GoLive", , )
                            colData.Add(EkFunctions.FormatDisplayDate(colData.Item("GoLive"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayGoLive", , )
                            colData.Add(EkFunctions.FormatDBDate(reader("end_date_date")), "EndDate", , )
                            ' A null end date action is stored as 1.
                            If IsDBNull(reader("end_date_action")) Then
                                colData.Add(1L, "EndDateAction", , )
                            Else
                                colData.Add(CLng(reader("end_date_action")), "EndDateAction", , )
                            End If
                            colData.Add(EkFunctions.FormatDisplayDate(colData.Item("EndDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayEndDate", , )
                            colData.Add(EkFunctions.ReadDbString(reader("image")), "Image", , )

                            ' Links are rewritten only on staging, and only for content types 1 to
                            ' 4 with a subtype other than 1. For example, type 2 with subtype 0 is
                            ' rewritten, while type 2 with subtype 1 keeps its stored HTML.
                            If (m_RequestInfo.IsStaging AndAlso colData("ContentSubType") <> 1 AndAlso (colData("ContentType") = 1 OrElse colData("ContentType") = 2 OrElse colData("ContentType") = 3 OrElse colData("ContentType") = 4)) Then
                                hContent = EkFunctions.ReadDbString(reader("content_html"))
                                hTeaser = EkFunctions.ReadDbString(reader("content_teaser"))
                                ReplaceLinks(hContent, hTeaser, sitelist)
                                colData.Add(hContent, "ContentHtml", , )
                                colData.Add(hTeaser, "ContentTeaser", , )
                            Else
                                colData.Add(EkFunctions.ReadDbString(reader("content_html")), "ContentHtml", , )
                                colData.Add(EkFunctions.ReadDbString(reader("content_teaser")), "ContentTeaser", , )
                            End If

                            colData.Add(EkFunctions.ReadDbString(reader("content_text")), "ContentText", , )

                            Dim isPublished As Boolean = False
                            ' isPublished starts as False. The asset block below depends on it and
                            ' on the AssetID and AssetVersion keys, which this method adds nowhere
                            ' else.
                            ReadAssetFields(reader, colData, isPublished)

                            ' MediaText is copied before any asset markup is appended below, so it
                            ' holds only the stored HTML.
                            If (colData.Item("ContentType") = EkEnumeration.CMSContentType.Multimedia) Then
                                Dim mediaText As String = CStr(colData("ContentHtml"))
                                colData.Add(mediaText, "MediaText", , )
                            End If

                            If Not (reader.IsDBNull(reader.GetOrdinal("xml_config_id"))) Then
                                colData.Add(System.Convert.ToInt64(reader("xml_config_id")), "XmlConfigID", , )
                            End If

                            If Not (reader.IsDBNull(reader.GetOrdinal("template_id"))) Then
                                colData.Add(System.Convert.ToInt64(reader("template_id")), "TemplateID", , )
                            End If
                            colData.Add(EkFunctions.ReadDbString(reader("manual_alias")), "ManualAlias", , )
                            colData.Add(EkFunctions.ReadDbString(reader("display_name")), "DisplayName", , )

                            'Asset Management
                            If (isPublished AndAlso EkFunctions.IsContextValid()) Then
                                ' Published assets outside the workarea get a live link. In every
                                ' other case an iframe previews the exact historic AssetVersion.
                                Dim asmService As AssetManagement.AssetManagementService = New AssetManagement.AssetManagementService()
                                Dim htmlString As String
                                htmlString = CStr(colData("ContentHtml"))
                                If (EkAssetMgtData.IsPublishedFromCollection(colData) And (m_RequestInfo.WorkAreaOperationMode = False)) Then
                                    htmlString = htmlString + asmService.GetViewUI(CStr(colData("AssetID")), Jallavik.ASM.AssetConfig.InstanceType.Live, "", Jallavik.ASM.AssetConfig.UIType.LinkOnly)
                                Else
                                    htmlString = htmlString + "<iframe width=""100%"" height=""100%"" src=""" + asmService.GetViewUI(CStr(colData("AssetID")), Jallavik.ASM.AssetConfig.InstanceType.History, CStr(colData("AssetVersion")), Jallavik.ASM.AssetConfig.UIType.Preview) + """></iframe>"
                                End If
                                ' A Collection item cannot be reassigned by key, so ContentHtml is
                                ' removed and added again with the extended HTML.
                                colData.Remove("ContentHtml")
                                colData.Add(htmlString, "ContentHtml", , )
                            End If
                        End While

                        ' Count is zero only when no row was read, which avoids a metadata query
                        ' for a missing history id.
                        If (colData.Count <> 0) Then
                            colMetadata = GetHistoryMetadata(hId)
                            colData.Add(colMetadata, "ContentMetadata", , )
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return colData
    End Function

    ''' <summary>
    ''' Loads the full history record, including its metadata, only to read ContentID. Returns 0
    ''' when no row matches.
    ''' </summary>
    Public Function GetContentIdFromHistId(ByVal histId As Long) As Long
        Dim retId As Long
        Dim cData As New Collection
        Dim tId As Long = 0
        Try
            cData = GetHistoryContent(histId)
            If DoesKeyExist(cData, "ContentID") Then
                tId = cData("ContentID")
            End If
            retId = tId
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cData = Nothing
        End Try
        Return retId
    End Function

    ''' <summary>
    ''' Rebuilds the history version named by hObj("HistID") as the current content. Editor, user,
    ''' status and content type come from hObj rather than from history. Returns the result of the
    ''' save-table insert.
    ''' </summary>
    Public Function RestoreHistoryContent(ByVal hObj As Collection) As Boolean
        Dim hDATA As New Collection
        Dim mTypeColl As New Collection
        Dim mRowColl As New Collection
        Dim mItemColl As New Collection
        Dim rContentMData As New Collection
        Dim hId As Long
        Dim mExists As Boolean
        Dim tValidation As New Collection

        Try
            hId = hObj("HistID")
            hDATA = GetHistoryContent(hId)
            ' Every metadata type that exists now gets an entry. A historic value is used when the
            ' names match ignoring case, for example "Keywords" and "keywords". Otherwise the
            ' type's default is used.
            mTypeColl = GetMetadataTypes("id", 0)
            For Each mRowColl In mTypeColl
                mExists = False
                ' ContentMetadata exists only when GetHistoryContent found a row. For an unknown
                ' hId this lookup fails, and the error goes to the catch block.
                For Each mItemColl In hDATA("ContentMetadata")
                    If LCase(mItemColl("MetaTypeName")) = LCase(mRowColl("MetaTypeName")) Then
                        mRowColl.Add(ProcessHistoricMetadata(mRowColl("MetaTypeName"), mItemColl("MetaText"), hDATA("ContentLanguage")), "MetaText", , )
                        mRowColl.Add(hDATA("ContentLanguage"), "ContentLanguage", , )
                        mExists = True
                        Exit For
                    End If
                Next mItemColl

                If Not mExists Then
                    mRowColl.Add(mRowColl("MetaDefault"), "MetaText", , )
                    mRowColl.Add(hDATA("ContentLanguage"), "ContentLanguage", , )
                End If
                ' The type Collections returned by GetMetadataTypes are extended in place and
                ' collected into rContentMData, which replaces the historic metadata below.
                mRowColl.Add(hDATA("ContentID"), "ContentID", , )
                rContentMData.Add(mRowColl)
            Next
            hDATA.Remove("ContentMetadata")
            hDATA.Add(rContentMData, "ContentMetadata", , )
            ' The historic editor and status are dropped, so the restored copy records the
            ' caller's values.
            hDATA.Remove("EditorFname")
            hDATA.Remove("EditorLname")
            hDATA.Remove("ContentStatus")
            hDATA.Add(hObj("EditorFname"), "EditorFname", , )
            hDATA.Add(hObj("EditorLname"), "EditorLname", , )
            hDATA.Add(hObj("UserID"), "UserID", , )
            hDATA.Add(hObj("ContentStatus"), "ContentStatus", , )

            ' ContentType is removed only if present, so that the Add below cannot hit a duplicate
            ' key.
            If (EkFunctions.DoesKeyExist(hDATA, "ContentType")) Then
                hDATA.Remove("ContentType")
            End If
            hDATA.Add(hObj("ContentType"), "ContentType", , )

            ' The three inserts run in this order, but only the save-table result decides the
            ' return value.
            InsertIntoEditTbl(hDATA)
            Dim retVal As Boolean = InsertIntoSaveTbl(hDATA)
            InsertIntoHistoryTbl(hDATA)
            'get all form validations related to this history id
            tValidation = GetHistoryFormValidations(hId)
            If tValidation.Count > 0 Then
                ' This is read after InsertIntoHistoryTbl, so the row just inserted is included
                ' when taking the maximum id for the content.
                Dim maxId As Long = GetMaxContentHistoryID(hDATA("ContentID"))
                'insert all of the form validations into new tables
                For Each fv As Collection In tValidation
                    InsertIntoFrmValidationEditTbl(hObj("UserID"), fv)
                    AddValidationToHistory(maxId, fv)
                Next
            End If


            ' Only types 101 to 1098 are treated as assets; 100 and 1099 are excluded. The asset
            ' version is restored only when an AssetID was found.
            If (hObj("ContentType") > 100) And (hObj("ContentType") < 1099) Then
                Dim aData As Collection = GetAssetInfoByID(hId, hObj("ContentType"))
                If Len(CStr(aData("AssetID"))) > 0 Then
                    RestoreHistory(aData("AssetID"), aData("AssetVersion"))
                End If
            End If

            Return retVal
        Catch ex As Exception
            ' If ThrowException returns, the function ends without reaching Return retVal and
            ' yields the default False.
            EkException.ThrowException(ex)
        Finally
            hDATA = Nothing
            mTypeColl = Nothing
            mRowColl = Nothing
            mItemColl = Nothing
            rContentMData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only meta tag type 100 is checked. If its title is "number" the value must be numeric, and
    ''' if it is "date" the value must parse as a date; a value that fails falls back to the type's
    ''' default. For example, "abc" for a number title gives the default, while "42" is kept. Other
    ''' titles and other types return MetaValue unchanged.
    ''' </summary>
    Public Function ProcessHistoricMetadata(ByVal MetaName As String, ByVal MetaValue As String, ByVal MetaLanguage As Integer) As String

        Dim lcMetaTitle As String
        Dim MetaText As String
        If (100 = GetMetaTagTypeFromName(MetaName, MetaLanguage)) Then
            MetaText = GetMetaDefaultFromName(MetaName, MetaLanguage)
            lcMetaTitle = LCase(GetMetaTitleFromName(MetaName, MetaLanguage))
            If ("number" = lcMetaTitle) Then
                If (EkFunctions.IsNumeric(MetaValue)) Then
                    MetaText = MetaValue
                End If
            Else
                If ("date" = lcMetaTitle) Then
                    If (IsDate(MetaValue)) Then
                        MetaText = MetaValue
                    End If
                Else
                    MetaText = MetaValue
                End If
            End If
        Else
            MetaText = MetaValue
        End If
        Return MetaText
    End Function

    ''' <summary>
    ''' Returns the id of the first metadata type that matches the name and language, or 0 when none
    ''' matches. The object type filter applies only when MetaObjectType is not zero.
    ''' </summary>
    Public Function GetMetaTypeIdFromName(ByVal MetaName As String, ByVal MetaLanguage As Integer, Optional ByVal MetaObjectType As Long = 0) As Long
        Dim retValue As Long
        Dim sqlstring As String = ""
        Try
            retValue = 0
            sqlstring = "SELECT meta_type_id FROM metadata_type WHERE meta_name = @meta_name AND meta_language = @meta_language"
            If MetaObjectType <> 0 Then
                sqlstring = sqlstring & " AND metadata_type.object_type = @object_type"
            End If
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sqlstring, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@meta_name", SqlDbType.NVarChar).Value = MetaName
                    command.Parameters.Add("@meta_language", SqlDbType.Int).Value = MetaLanguage
                    command.Parameters.Add("@object_type", SqlDbType.BigInt).Value = MetaObjectType
                    connection.Open()
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While (reader.Read())
                            ' Only the first row is read, so when several types match, the
                            ' database's row order decides which id is returned.
                            retValue = EkFunctions.ReadDbLongNumber(reader("meta_type_id"), 0)
                            Exit While
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retValue
    End Function

End Class
#End Region 'EkContentRW
