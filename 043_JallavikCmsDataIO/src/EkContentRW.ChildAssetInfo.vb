' Runs a combined search over content, forms, catalog entries and DMS assets, and returns one page
' of results as SearchContentItem records. When assets are included, the asset management service
' is queried first, or its cached results on the request are reused. The matching asset ids are
' then joined into a comma-separated string and handed to the cms_LoadSearchResult stored
' procedure together with the other filters. Each returned row is turned into an item with a
' type-specific QuickLink and optional asset rank and size. The request object carries paging
' state between calls through SearchResults, DMSLastPageIndex and RecordsAffected.
#Region "Imports"
Imports System
Imports System.Data
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Data.Cache
Imports Jallavik.Cms.Interfaces.Context
Imports System.Linq
Imports Jallavik.Cms.Instrumentation

#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Find All Child AssetInfo"

    ''' <summary>
    ''' oSR is both input and output. It may come back with asset search or native type flags
    ''' switched off, SearchText cleared or replaced, SearchResults cached, DMSLastPageIndex
    ''' advanced and RecordsAffected set. Callers paging through results should pass the same object
    ''' back so the cached asset results and the start index carry over.
    ''' </summary>
    Public Function FindAllChildAssetInfo(ByRef oSR As SearchAssetRequest) As SearchContentItem()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim oConnection As System.Data.Common.DbConnection = Nothing
        Dim sXML As String = ""
        Dim bDMSFilter As Boolean = False
        Dim sVal As String = ""
        Dim ids As String = ""
        Dim scFinal() As SearchContentItem = Nothing
        Dim content_id As Long = 0
        Dim content_langid As Integer = 0
        Dim [ctype] As Integer = 0
        Dim idcol As String = "id"
        Dim scIndex As Integer = 0
        Dim dmsRank As Double
        ' Holds folder ids that pass the target-folder filter, keyed by Long so the lookup in the
        ' read loop matches the type of childFolderID.
        Dim validStateTargetFolderList As Hashtable
        Dim childFolderID As Long
        Dim sortOrderBy As String = ""
        Dim sortDirection As String = "ASC"
        Dim DMSResult As String = ""
        ' Highest index in oSR.SearchResults that matched a returned row; added to
        ' DMSLastPageIndex at the end.
        Dim numFilteredResult As Integer = 0
        Dim lastDMSSearchNumberOfResults As Integer = 0

        Try
            ' Maps the requested order onto a column name for the procedure's orderby parameter;
            ' any value not listed here, including Title, falls through to content_title.
            If (oSR.OrderBy = EkEnumeration.SearchOrderBy.DateCreated) Then
                sortOrderBy = "date_created"
            Else
                If (oSR.OrderBy = EkEnumeration.SearchOrderBy.LastEditDate) Then
                    sortOrderBy = "last_edit_date"
                Else
                    If (oSR.OrderBy = EkEnumeration.SearchOrderBy.ID) Then
                        sortOrderBy = "content_id"
                    Else
                        If (oSR.OrderBy = EkEnumeration.SearchOrderBy.FirstName) Then
                            sortOrderBy = "last_edit_fname"
                        Else
                            If (oSR.OrderBy = EkEnumeration.SearchOrderBy.LastName) Then
                                sortOrderBy = "last_edit_lname"
                            Else
                                If (oSR.OrderBy = EkEnumeration.SearchOrderBy.UserID) Then
                                    sortOrderBy = "user_id"
                                Else
                                    sortOrderBy = "content_title"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Only a direction of 0 means descending; every other value keeps ASC. The same rule
            ' is applied again to the asset request.
            If (oSR.OrderByDirection = 0) Then
                sortDirection = "DESC"
            End If

            If (oSR.SearchAssets) Then
                ' With no DMS content type ids there is nothing to match assets against, so the
                ' asset search is switched off before it starts.
                ids = Me.GetDmsTypesAsCSVofTypeIds()
                If (ids.Trim.Length = 0) Then
                    oSR.SearchAssets = False
                End If
            End If
            ' The search becomes asset-only when assets are the only selected kind, or when assets
            ' are searched with at least one asset metadata item. In that case every native flag
            ' is cleared below, so sVal stays empty.
            If ((oSR.SearchAssets = True And oSR.SearchContent = False And oSR.SearchContentArchived = False And oSR.SearchForms = False And oSR.SearchFormsArchived = False And oSR.SearchCatalog = False) Or (oSR.SearchAssets = True And (Not oSR.AssetSearchItems Is Nothing) AndAlso oSR.AssetSearchItems.Length > 0)) Then
                bDMSFilter = True
            End If
            If (bDMSFilter = True) Then
                oSR.SearchContent = False
                oSR.SearchContentArchived = False
                oSR.SearchForms = False
                oSR.SearchFormsArchived = False
                oSR.SearchCatalog = False
            End If
            ' Builds the native content type list in a fixed order from the flags: content 1,
            ' archived content 3, forms 2, archived forms 4, catalog 3333. For example, content
            ' plus forms gives "1,2".
            sVal = ""
            'content types with eksearch.dll
            If (oSR.SearchContent = True) Then
                If (sVal.Length > 0) Then
                    sVal = sVal & ","
                End If

                sVal = sVal & Convert.ToString(1)
            End If
            If (oSR.SearchContentArchived = True) Then
                If (sVal.Length > 0) Then
                    sVal = sVal & ","
                End If
                sVal = sVal & Convert.ToString(3)
            End If
            If (oSR.SearchForms = True) Then
                If (sVal.Length > 0) Then
                    sVal = sVal & ","
                End If
                sVal = sVal & Convert.ToString(2)
            End If
            If (oSR.SearchFormsArchived = True) Then
                If (sVal.Length > 0) Then
                    sVal = sVal & ","
                End If
                sVal = sVal & Convert.ToString(4)
            End If
            If (oSR.SearchCatalog = True) Then
                If (sVal.Length > 0) Then
                    sVal = sVal & ","
                End If
                sVal = sVal & Convert.ToString(3333)
            End If

            Dim sMetaSearchText As String = ""
            Dim SearchMDArr() As Jallavik.ASM.AssetConfig.SearchMetaData = Nothing
            Dim respData() As Jallavik.ASM.AssetConfig.SearchData = Nothing

            ' The asset service is only created when EkFunctions reports a valid context. Without
            ' it, the Search call below fails and falls into the catch.
            If (oSR.SearchAssets = True) Then
                Dim assetMgtService As AssetManagement.AssetManagementService = Nothing
                If (Jallavik.Cms.Common.EkFunctions.IsContextValid()) Then
                    assetMgtService = New AssetManagement.AssetManagementService()
                End If
                Dim reqData = New Jallavik.ASM.AssetConfig.AssetSearchRequestData()
                sMetaSearchText = oSR.SearchText.Trim()
                ' A lone "%" is treated the same as no search text.
                If (sMetaSearchText = "" Or sMetaSearchText = "%") Then
                    sMetaSearchText = ""
                End If

                If ((Not assetMgtService Is Nothing)) Then
                    Try
                        Dim qt As Jallavik.ASM.AssetConfig.enQueryType
                        assetMgtService = New AssetManagement.AssetManagementService()
                        ' Translates the CMS search type into the asset query type; any type not
                        ' listed, such as exact phrase, becomes ExactPhrase.
                        Select Case oSR.SearchType
                            Case EkEnumeration.SearchTypes.MatchAll
                                qt = ASM.AssetConfig.enQueryType.AND_Condition
                            Case EkEnumeration.SearchTypes.MatchAny
                                qt = ASM.AssetConfig.enQueryType.OR_Condition
                            Case EkEnumeration.SearchTypes.Understand  'AdvancedSearch
                                qt = ASM.AssetConfig.enQueryType.KEYWORD
                            Case Else
                                qt = ASM.AssetConfig.enQueryType.ExactPhrase
                        End Select

                        ' SearchMDArr is passed here and then sent as the request's metadata
                        ' array.
                        pConvertAssetSearchMetaData(oSR.AssetSearchItems, SearchMDArr)

                        reqData.AssetType = "*"
                        reqData.ClientID = GetMyAssetMgtID()
                        reqData.Language = CStr(m_RequestInfo.ContentLanguage)
                        reqData.QueryType = qt
                        reqData.SearchInstance = ASM.AssetConfig.enSearchInstance.DMS
                        reqData.SearchMetaDataArray = SearchMDArr
                        If (oSR.OrderByDirection = 0) Then
                            reqData.SearchOrder = Jallavik.ASM.AssetConfig.enSearchOrder.DESC
                        Else
                            reqData.SearchOrder = Jallavik.ASM.AssetConfig.enSearchOrder.ASC
                        End If
                        ' With no general text, the title text is used as the asset search string.
                        If (sMetaSearchText = "" And oSR.Title_SearchText <> "") Then
                            sMetaSearchText = oSR.Title_SearchText
                        End If
                        ' This marker clears oSR.SearchText too, so the keyword and title keyword
                        ' parameters sent to the procedure are empty as well.
                        If (sMetaSearchText = "<assetsTitleOnly>") Then
                            'specific instruction for advanced search
                            sMetaSearchText = ""
                            oSR.SearchText = ""
                        End If
                        reqData.SearchString = sMetaSearchText
                        reqData.SortOrder = 1
                    Catch ex As Exception
                    End Try
                End If

                ' Exceptions in this block are swallowed unless the search is asset-only. For a
                ' mixed search, an asset failure just leaves DMSResult empty and the native search
                ' still runs.
                Try
                    'Begin Asset Specific Paging for Workarea
                    If (oSR.isWorkareaSearch) Then
                        ' The folder restriction is only sent to the asset service for workarea
                        ' searches; other searches are left to the procedure's folderid filter.
                        reqData.FolderID = CType(oSR.FolderID, Long)
                    End If
                    ' DMSLastPageIndex is advanced at the end of each call, so a follow-up call
                    ' asks the service to start past the results already consumed.
                    reqData.RecordToStart = oSR.DMSLastPageIndex

                    ' Asset results are cached on the request, so the service is only queried on
                    ' the first call. Later pages reuse the same array and only refresh the count.
                    If oSR.SearchResults Is Nothing Then
                        respData = assetMgtService.Search(reqData)

                        If Not IsNothing(respData) Then
                            Dim i2 As Integer
                            ' Copies only ID, Rank (as Integer) and Size into the cache type; the
                            ' rest of the service response is dropped.
                            Dim DMSData(respData.Length - 1) As Jallavik.Cms.SearchCacheData
                            For i2 = 0 To respData.Length - 1
                                DMSData(i2) = New Jallavik.Cms.SearchCacheData
                                DMSData(i2).ID = respData(i2).ID
                                DMSData(i2).Rank = CType(respData(i2).Rank, Integer)
                                DMSData(i2).Size = respData(i2).Size
                            Next
                            oSR.SearchResults = DMSData

                            lastDMSSearchNumberOfResults = oSR.SearchResults.Length
                        End If
                    Else
                        lastDMSSearchNumberOfResults = oSR.SearchResults.Length
                    End If

                    ' End Asset Specific Paging for Workarea
                    If (Not oSR.SearchResults Is Nothing) AndAlso (oSR.SearchResults.Length > 0) Then
                        Dim sbPaging As New System.Text.StringBuilder()
                        Dim sbIE As New System.Text.StringBuilder()
                        Dim sbAll As New System.Text.StringBuilder()
                        Dim j As Integer

                        ' Produces a list with a trailing comma, e.g. ids A and B give "A,B,". It
                        ' goes to the procedure as DmsResults, sized as its length plus one.
                        For j = 0 To oSR.SearchResults.Length - 1
                            Dim dt As SearchCacheData = oSR.SearchResults(j)
                            sbPaging.Append(dt.ID)
                            sbPaging.Append(",")
                            dt = Nothing

                        Next
                        DMSResult = sbPaging.ToString
                    ElseIf (bDMSFilter = True And sMetaSearchText <> "") Then
                        Return scFinal
                    End If
                Catch ex As Exception
                    If (bDMSFilter = True) Then Throw
                End Try
            End If
            ' Custom search items are serialized to XML and passed as CustomSearchXml; with none,
            ' an empty string is sent.
            If (oSR.CustomSearchItems IsNot Nothing) AndAlso (oSR.CustomSearchItems.Length >= 1) Then
                Dim searchItems As SearchItemCustom() = oSR.CustomSearchItems
                sXML = EkXml.Serialize(searchItems.GetType, searchItems)
                ' Removes any time-of-day with fractional seconds and offset, together with the
                ' single word character before it. A serialized value shaped like
                ' yyyy-MM-ddThh:mm:ss.fffffff+hh:mm keeps only its date part.
                sXML = System.Text.RegularExpressions.Regex.Replace(sXML, "(\w)(\d{1,2}):(\d{1,2}):(\d{1,2})(\.)(\d{1,10})[\+-](\d{1,2}):(\d{1,2})", "")
                ' Doubles apostrophes the SQL literal way before the XML reaches the procedure.
                sXML = sXML.Replace("'", "''")
            End If

            Dim sStoredProcedure As String = "cms_LoadSearchResult"


            ' Search type 5 requires numeric text; anything else is replaced with "0" before it is
            ' sent as keywords.
            If (Convert.ToInt32(oSR.SearchType) = 5) AndAlso (Not EkFunctions.IsNumeric(oSR.SearchText)) Then
                oSR.SearchText = "0"
            End If
            oConnection = Provider.CreateConnection()
            oConnection.ConnectionString = m_RequestInfo.ConnectionString
            Command = Provider.CreateCommand()
            Command.Connection = oConnection
            Command.CommandText = sStoredProcedure
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandTimeout = Jallavik.Cms.Common.EkConstants.SqlCommandTimeout
            Command.Parameters.Clear()

            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("loginnumber", m_RequestInfo.UniqueId, DbType.Int32, 4, ParameterDirection.Input))
            'This filter relates tothe popup screen where search is based on path
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("folderid", oSR.FolderID, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("folderpath", oSR.FolderPath, DbType.String, 100, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("Recursive", Convert.ToInt32(oSR.Recursive), DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("Preview", Convert.ToInt32(m_RequestInfo.PreviewMode), DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("QueryType", Convert.ToInt32(oSR.SearchType), DbType.Int32, 4, ParameterDirection.Input))
            ' keyword_id is a new Guid on every call, so no two executions share it.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("keywords", Jallavik.Cms.Common.EkFunctions.BrowserEncode(oSR.SearchText), DbType.String, -1, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("keyword_id", System.Guid.NewGuid(), DbType.Guid, 32, ParameterDirection.Input))
            ' Undoes doubled apostrophes before normalizing, so title matching sees the plain text
            ' while keywords get the browser-encoded form.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("titlekeywords", Jallavik.Cms.Common.EkFunctions.NormalizeData(oSR.SearchText.Replace("''", "'")), DbType.String, -1, ParameterDirection.Input))

            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("title", oSR.Title_SearchText, DbType.String, 200, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("comments", oSR.Comments_SearchText, DbType.String, 1000, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("teaser", oSR.Teaser_SearchText, DbType.String, 1000, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("lastname", oSR.LastEditorsLastName_SearchText, DbType.String, 100, ParameterDirection.Input))
            ' A missing status is sent as an empty string rather than a null parameter.
            If (oSR.ItemStatus_SearchText Is Nothing) Then
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("status", "", DbType.String, 5, ParameterDirection.Input))
            Else
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("status", oSR.ItemStatus_SearchText, DbType.String, 5, ParameterDirection.Input))
            End If

            ' A date equal to Date.MinValue.Date means no bound and is sent as "". Otherwise it is
            ' formatted invariantly as MM/dd/yyyy HH:mm:ss, so the result does not depend on the
            ' server culture.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("CreatedStartDate", IIf(oSR.DateCreated_MinSearchDate = Date.MinValue.Date, "", oSR.DateCreated_MinSearchDate.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)), DbType.String, 50, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("CreatedEndDate", IIf(oSR.DateCreated_MaxSearchDate = Date.MinValue.Date, "", oSR.DateCreated_MaxSearchDate.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)), DbType.String, 50, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ModifiedStartDate", IIf(oSR.DateModified_MinSearchDate = Date.MinValue.Date, "", oSR.DateModified_MinSearchDate.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)), DbType.String, 50, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ModifiedEndDate", IIf(oSR.DateModified_MaxSearchDate = Date.MinValue.Date, "", oSR.DateModified_MaxSearchDate.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)), DbType.String, 50, ParameterDirection.Input))
            ' Native codes and DMS type ids are joined into one list. For example, sVal "1,2" and
            ' ids "7,8" give "1,2,7,8". With ids only, just ids is sent; otherwise sVal alone is
            ' sent, which may be empty.
            If (ids <> "" And sVal <> "") Then
                'combining both types - native types and dms types for user selected search with content or forms filters.
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ContentType", sVal & "," & ids, DbType.String, 100, ParameterDirection.Input))
            ElseIf (ids <> "" And sVal = "") Then
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ContentType", ids, DbType.String, 100, ParameterDirection.Input))
            Else
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ContentType", sVal, DbType.String, 100, ParameterDirection.Input))
            End If
            ' The workarea flag is a Boolean sent as an Int32 parameter.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("IsWorkArea", oSR.isWorkareaSearch, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("SearchInHTML", Convert.ToInt32(oSR.SearchInHTML), DbType.Int32, 4, ParameterDirection.Input))
            ' An item language of 0 means none was chosen, so the request's current content
            ' language is used.
            If (oSR.ItemLanguageID <> 0) Then
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ContentLanguage", oSR.ItemLanguageID, DbType.Int32, 4, ParameterDirection.Input))
            Else
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ContentLanguage", m_RequestInfo.ContentLanguage, DbType.Int32, 4, ParameterDirection.Input))
            End If
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("AllowFragments", Convert.ToInt32(oSR.AllowFragments), DbType.Int32, 4, ParameterDirection.Input))
            ' The size is the length plus one, so the parameter size is at least 1 even when sXML
            ' is empty.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("CustomSearchXml", sXML, DbType.String, (sXML.Length + 1), ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("fulltext", m_RequestInfo.FullTextSearch, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("orderby", sortOrderBy, DbType.String, 30, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("direction", sortDirection, DbType.String, 4, ParameterDirection.Input))

            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("PageSize", oSR.PageSize, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("CurrentPage", oSR.CurrentPage, DbType.Int32, 4, ParameterDirection.Input))


            ' Passes the size of the cached asset result set, not only the current page.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("DmsResultCount", lastDMSSearchNumberOfResults, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("DmsResults", DMSResult, DbType.AnsiString, DMSResult.Length + 1, ParameterDirection.Input))

            ' RecordsAffected is an output parameter; it is read after the reader is closed,
            ' because output values are only populated once the reader is done.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("RecordsAffected", 0, DbType.Int32, 4, ParameterDirection.Output))
            oConnection.Open()
            ' CloseConnection ties the connection's lifetime to the reader, so closing dr also
            ' closes oConnection.
            dr = Command.ExecuteReader(CommandBehavior.CloseConnection)
            Command.Dispose()
            ' A non-empty comma list of target folder descriptions limits results to the
            ' sub-folders each description resolves to under oSR.FolderID. Duplicate folder ids
            ' across descriptions are added once.
            Dim hasAuthoringStateFilter As Boolean = (oSR.TargetFolderDescriptionList.Length > 0)
            validStateTargetFolderList = New Hashtable
            If hasAuthoringStateFilter Then
                Dim targetFolderDescriptions() As String = Split(oSR.TargetFolderDescriptionList, ",")
                hasAuthoringStateFilter = (targetFolderDescriptions.GetLength(0) > 0)
                For Each folderDescription As String In targetFolderDescriptions
                    Dim subFolderIds As Collection = GetAllSubFolderIdsCol(oSR.FolderID, folderDescription)
                    For Each childFolderID In subFolderIds
                        If Not validStateTargetFolderList.Contains(childFolderID) Then
                            validStateTargetFolderList.Add(childFolderID, True)
                        End If
                    Next
                Next
            End If

            ' folder_id is read first because rows outside the target folder set are skipped
            ' entirely and do not take a slot in scFinal.
            While dr.Read
                childFolderID = Convert.ToInt64(dr("folder_id"))

                If (Not hasAuthoringStateFilter OrElse validStateTargetFolderList.Contains(childFolderID)) Then
                    ' The array grows by one per accepted row. If no row is accepted, scFinal
                    ' stays Nothing and the caller gets Nothing, not an empty array.
                    ReDim Preserve scFinal(scIndex)
                    [ctype] = CType(dr("content_type"), Integer)
                    Dim ctext As String = CType(dr("content_text"), String)
                    scFinal(scIndex) = New SearchContentItem
                    content_id = CType(dr("content_id"), Long)
                    content_langid = Convert.ToInt32(dr("content_language"))
                    scFinal(scIndex).ID = content_id
                    scFinal(scIndex).ContentText = ctext
                    scFinal(scIndex).DisplayDateModified = Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(Convert.ToDateTime(dr("last_edit_date_date")), Me.m_RequestInfo.UserTimeZone).ToString("g")
                    scFinal(scIndex).FolderID = childFolderID

                    scFinal(scIndex).LanguageID = CType(content_langid, Integer)
                    scFinal(scIndex).LastEditorFname = Convert.ToString(dr("last_edit_fname"))
                    scFinal(scIndex).LastEditorLname = Convert.ToString(dr("last_edit_lname"))
                    scFinal(scIndex).ContentType = CType([ctype], EkEnumeration.CMSContentType) '(type is overridden below for some content types)

                    ' Types 2 and 4, the same codes added for forms and archived forms, link with
                    ' the ekfrm identifier; every other type uses id.
                    If ([ctype] = 2) Or ([ctype] = 4) Then
                        idcol = "ekfrm"
                    Else
                        idcol = "id"
                    End If
                    ' Asset rows are re-typed as AssetData. Their QuickLink opens showcontent.aspx
                    ' in a popup window script for image extensions and points to
                    ' DownloadAsset.aspx for everything else.
                    If (EkConstants.IsAssetContentType([ctype], True)) Then
                        scFinal(scIndex).ContentType = EkEnumeration.CMSContentType.AssetData
                        scFinal(scIndex).AssetInfo = New AssetData
                        scFinal(scIndex).AssetInfo.Id = Convert.ToString(dr("asset_id"))
                        If (Jallavik.Cms.Common.EkFunctions.IsImage(System.IO.Path.GetExtension(scFinal(scIndex).AssetInfo.FileName))) Then
                            scFinal(scIndex).QuickLink = "javascript:void window.open('" & m_RequestInfo.ApplicationPath & "showcontent.aspx?id=" & content_id & "&LangType=" & content_langid & "','showcontent','toolbar=0,location=0,directories=0,status=0,menubar=0,scrollbars=1,resizable=1,width=700,height=600')"
                        Else
                            scFinal(scIndex).QuickLink = m_RequestInfo.ApplicationPath & "DownloadAsset.aspx?id=" & content_id
                        End If
                    End If
                    If EkConstants.IsAssetContentType([ctype], True) = False Then
                        ' For non-asset rows, a non-empty domain hostname column gives a
                        ' linkit.aspx link. Otherwise a null quicklink column gives a linkit.aspx
                        ' link carrying folder, terms, search type and fragment flag, and a stored
                        ' quicklink gets those values appended.
                        If (EkFunctions.ReadDbString(dr(pGetDomainHostnameColumn())).Trim.Length > 0) Then
                            scFinal(scIndex).QuickLink = m_RequestInfo.ApplicationPath & "linkit.aspx?LinkIdentifier=" & idcol & "&amp;ItemId=" & scFinal(scIndex).ID
                        Else
                            If IsDBNull(dr("quicklink")) Then
                                scFinal(scIndex).QuickLink = m_RequestInfo.ApplicationPath & "linkit.aspx?LinkIdentifier=" & idcol & "&ItemID=" & scFinal(scIndex).ID & "&FolderID=" & scFinal(scIndex).FolderID & "&terms=" & Jallavik.Cms.Common.EkFunctions.UrlEncode(oSR.SearchText.Replace("''", "'")) & "&searchtype=" & oSR.SearchType & "&fragment=" & CStr(oSR.AllowFragments)
                            Else
                                ' The separator depends on whether the stored link already has a
                                ' query string. For example, "page.aspx" becomes
                                ' "page.aspx?terms=..." while "page.aspx?id=5" becomes
                                ' "page.aspx?id=5&terms=...".
                                If Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("quicklink")).IndexOf("?") = -1 Then
                                    scFinal(scIndex).QuickLink = m_RequestInfo.SitePath & Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("quicklink")) & "?terms=" & Jallavik.Cms.Common.EkFunctions.UrlEncode(oSR.SearchText.Replace("''", "'")) & "&searchtype=" & oSR.SearchType & "&fragment=" & CStr(oSR.AllowFragments)
                                Else
                                    scFinal(scIndex).QuickLink = m_RequestInfo.SitePath & Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("quicklink")) & "&terms=" & Jallavik.Cms.Common.EkFunctions.UrlEncode(oSR.SearchText.Replace("''", "'")) & "&searchtype=" & oSR.SearchType & "&fragment=" & CStr(oSR.AllowFragments)
                                End If
                            End If
                        End If
                    End If
                    scFinal(scIndex).FolderPath = Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("folder_name"))
                    scFinal(scIndex).Teaser = Convert.ToString(dr("content_teaser"))
                    scFinal(scIndex).Title = Convert.ToString(dr("content_title"))
                    scFinal(scIndex).ItemStatus = Convert.ToString(dr("content_status"))
                    scFinal(scIndex).GoLiveDate = EkFunctions.FormatDBDate(Convert.ToString(dr("go_live_date")))
                    scFinal(scIndex).EndDate = EkFunctions.FormatDBDate(Convert.ToString(dr("end_date_date")))
                    scFinal(scIndex).Image = EkFunctions.ReadDbString(dr("image"))
                    scFinal(scIndex).PrivateContent = Convert.ToBoolean(dr("private_content"))
                    ' A null asset_version becomes an empty string; a matched asset below
                    ' overwrites it again from the same column.
                    If (IsDBNull(dr("asset_version"))) Then
                        scFinal(scIndex).AssetVersion = ""
                    Else
                        scFinal(scIndex).AssetVersion = CStr(dr("asset_version"))
                    End If

                    Dim sri As Int32 = 0
                    ' Enriches asset rows from the cached results; any failure here is swallowed
                    ' and the row is still kept, since scIndex is advanced after the catch.
                    Try
                        If EkConstants.IsAssetContentType([ctype], True) AndAlso _
                         (Not oSR.SearchResults Is Nothing) AndAlso _
                         oSR.SearchResults.Length > 0 Then
                            Dim guid As String = CStr(dr("asset_id"))

                            sri = 0
                            ' Scans every cached result for each asset row and compares ids
                            ' case-insensitively against asset_id, so duplicate ids would each
                            ' overwrite rank and size.
                            For sri = 0 To oSR.SearchResults.Length - 1
                                If oSR.SearchResults(sri).ID IsNot Nothing AndAlso oSR.SearchResults(sri).ID.ToLowerInvariant() = guid.ToLowerInvariant() Then
                                    ' keep record of index for later paging purposes within here
                                    Dim dt As SearchCacheData = oSR.SearchResults(sri)
                                    ' Rank is scaled by 1000 and shown as a percentage with one
                                    ' decimal. For example, 875 becomes 0.875, which formats as
                                    ' 87.5 % in the current culture. Size is shown as a whole
                                    ' number with group separators.
                                    dmsRank = (dt.Rank / 1000)
                                    scFinal(scIndex).Rank = dmsRank.ToString("p01")
                                    scFinal(scIndex).Size = dt.Size.ToString("n00")
                                    scFinal(scIndex).AssetVersion = CStr(dr("asset_version"))

                                    ' File details are only fetched with a valid context. The
                                    ' service's ImageUrl fills both ImageUrl and Icon.
                                    If Jallavik.Cms.Common.EkFunctions.IsContextValid() Then
                                        Dim assetInfo As Jallavik.ASM.AssetConfig.AssetFileInformation = New AssetManagement.AssetManagementService().GetFileInformation(scFinal(scIndex).AssetVersion)
                                        scFinal(scIndex).AssetInfo.ImageUrl = assetInfo.ImageUrl
                                        scFinal(scIndex).AssetInfo.Icon = assetInfo.ImageUrl
                                        scFinal(scIndex).AssetInfo.MimeType = assetInfo.MimeType
                                    End If


                                    ' Keeps the highest matched index. For example, matches at 0,
                                    ' 3 and 7 leave 7.
                                    If sri > numFilteredResult Then
                                        numFilteredResult = sri
                                    End If

                                    dt = Nothing
                                End If
                            Next sri
                        End If
                    Catch ex As Exception
                        'Prevent load crash on future jquery search sort
                    End Try
                    scIndex = scIndex + 1
                End If
            End While

            ' Advances the asset start index by the highest matched position. With the previous
            ' example, an index of 20 becomes 27 for the next call's RecordToStart.
            oSR.DMSLastPageIndex = oSR.DMSLastPageIndex + numFilteredResult

            ' The reader has to be closed before the output parameter is read below.
            dr.Close()
            oConnection.Close()
            oSR.RecordsAffected = CInt(Command.Parameters("RecordsAffected").Value)
        Catch ex As Exception
            ' Any failure in the whole search, including a rethrown asset error, is passed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
            ' Cleanup runs on every path, including the early return for an asset-only search with
            ' no hits.
            CloseReader(dr)
            If (Not oConnection Is Nothing) Then oConnection.Close()
            validStateTargetFolderList = Nothing
        End Try

        ' Returns Nothing when no row passed the folder filter or the procedure returned no rows.
        Return scFinal
    End Function

#End Region
End Class
