' Loads content items as ContentBase objects for a list of ids, checking read permission on each
' one. LoadContentListByIds first settles the id source. It may use the caller's ids as given, or
' derive ids or library entries from a metadata value of the item named by DynamicId. It then runs
' a stored procedure and filters the rows by go-live date and by CanReadListItem. Library entries
' skip the database query and are built directly through ConvertLibDataToContentBase.
' CanReadListItem relies on CheckReadGranted for private items, and both read the user id and
' language from the shared m_RequestInfo.
Imports Jallavik.Cms.Common
Imports Jallavik.ASM.AssetConfig
Imports AssetManagement
Imports Jallavik.Cms.SqlDbParameter

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Text placed in front of the IsAllowed function name when CheckReadGranted builds its query
    ''' for database providers other than SqlClient.
    ''' </summary>
    Private m_strFunctionPrefix As String


#Region "IContent "

    ''' <summary>
    ''' Retrieves a list of content items, with optional analytics data, from the content table
    ''' </summary>
    ''' <param name="req">the request criteria</param>
    ''' <returns>Array of ContentBase objects</returns>
    ''' <remarks>Calls: GetContentMetadata()</remarks>
    Public Function LoadContentListByIds(ByRef req As ContentRequest) As ContentBase()
        ' The method has two paths. When the metadata branch sets isFromTaxonomy, cBaseList is
        ' filled from library lookups and no query runs. Otherwise the stored procedure rows fill
        ' cBaseList. With ListOrder ordering, the result may then be re-sorted to follow the order
        ' of the ids.
        Dim dr As System.Data.Common.DbDataReader = Nothing
        ' Default sort is descending, and only the checks on OrderByDirection below can switch it
        ' to "asc".
        Dim order_by_dir As String = "desc"
        Dim order_by_field As String = "content_title"
        Dim [cType] As Integer
        Dim cInfo As ContentBase = Nothing
        Dim cBaseData As ContentBase() = Nothing
        Dim cBaseList As New List(Of ContentBase)
        Dim foundViewPerm As Boolean = False
        ' Maps the trimmed content id text to its ContentBase, so ListOrder results can be
        ' re-sorted to match the position of each id in req.Ids.
        Dim seqorder As New Hashtable
        Dim intMetaTagType As Integer = -1
        Dim strMetaSeparator As String = ""
        Dim strMetaValue As String = ""
        ' Stays True only when the ids remain a plain comma list, which happens when no metadata
        ' branch runs or it takes case 4. Re-sorting by list order depends on this, because a
        ' subquery string cannot be split into ids.
        Dim HtmlBackup As Boolean = True
        Dim libData As LibraryData
        ' Set by the library-path cases (5, 6 and 7) so that the stored procedure query is skipped
        ' and cBaseList holds only library-derived items.
        Dim isFromTaxonomy As Boolean = False
        Dim contentHtml As String = String.Empty
        Dim contentTeaser As String = String.Empty
        Dim lstDomains As List(Of FolderDomainData) = Nothing

        Const spName As String = "usp_CMS_loadContentListByIds"

        Try
            ' req.Ids is ByRef, so the cleaned list and any later rewrite of it are seen by the
            ' caller. If EnsureValidLanguage fails, the method returns Nothing, not an empty
            ' array.
            req.Ids = GetValididatedLongIntList(req.Ids)
            If (Not EnsureValidLanguage()) Then
                Return cBaseData
            End If

            Dim lkLanguage As Integer
            ' A ContentLanguage of -1 means the request's default content language is used for the
            ' query and for the metadata subqueries.
            If m_RequestInfo.ContentLanguage = -1 Then
                lkLanguage = m_RequestInfo.DefaultContentLanguage
            Else
                lkLanguage = m_RequestInfo.ContentLanguage
            End If
            ' Needs both a positive DynamicId and a non-empty MetaTag. When both hold, req.Ids is
            ' rebuilt from the metadata value and the caller's ids are thrown away.
            If (req.DynamicId > 0) And (req.MetaTag <> "") Then
                Dim row As Collection = Nothing
                Dim metadata As Collection = Nothing
                metadata = GetContentMetadata(req.DynamicId)
                If metadata IsNot Nothing AndAlso metadata.Count > 0 Then
                    ' MetaTypeName is compared without regard to case, and the first match wins.
                    ' With no match, intMetaTagType stays -1 and the Case Else branch below sets
                    ' the ids to "0".
                    For Each row In metadata
                        If Convert.ToString(row("MetaTypeName")).ToLowerInvariant = req.MetaTag.ToLowerInvariant Then
                            strMetaValue = CType(row("MetaText"), String)
                            intMetaTagType = CType(row("MetaTagType"), Integer)
                            strMetaSeparator = CType(row("MetaSeparator"), String)
                            Exit For
                        End If
                    Next
                End If
                Select Case intMetaTagType
                    Case 2
                        If String.IsNullOrEmpty(strMetaValue) Then
                            req.Ids = "0"
                        Else
                            Dim parsedId As Long
                            ' The custom separator is first turned into commas, and only parts
                            ' that parse as Long are kept. For example, value "12;34;x" with
                            ' separator ";" becomes "12,34". If no part parses, the list becomes
                            ' "0".
                            Dim idList As String = String.Join(",", strMetaValue.Replace(strMetaSeparator, ",").Split(","c).Where(Function(v) Long.TryParse(v, parsedId)))
                            If idList.Length = 0 Then idList = "0"
                            ' req.Ids becomes a subquery over nav_to_content_tbl rather than an id
                            ' list. The stored procedure receives it as text through the
                            ' contentRequestIds parameter, and HtmlBackup is cleared so list-order
                            ' re-sorting is not tried.
                            req.Ids = "select content_id from nav_to_content_tbl where nav_id in (" & idList & ") and content_language=" & lkLanguage
                        End If
                        HtmlBackup = False
                        Exit Select
                    Case 3
                        'assets in a local folder.
                        If String.IsNullOrEmpty(strMetaValue) Then
                            req.Ids = "0"
                        Else
                            Dim parsedId As Long
                            Dim idList As String = String.Join(",", strMetaValue.Replace(strMetaSeparator, ",").Split(","c).Where(Function(v) Long.TryParse(v, parsedId)))
                            If idList.Length = 0 Then idList = "0"
                            ' Same as case 2, but the subquery selects all content in the listed
                            ' folders for the chosen language.
                            req.Ids = "select content_id from content where folder_id in (" & idList & ") and content_language=" & lkLanguage
                        End If
                        HtmlBackup = False
                        Exit Select
                    Case 4
                        'assets identified by ID
                        If String.IsNullOrEmpty(strMetaValue) Then
                            req.Ids = "0"
                        Else
                            Dim parsedId As Long
                            Dim idList As String = String.Join(",", strMetaValue.Replace(strMetaSeparator, ",").Split(","c).Where(Function(v) Long.TryParse(v, parsedId)))
                            If idList.Length = 0 Then idList = "0"
                            ' The metadata value itself supplies the ids, so HtmlBackup stays True
                            ' and list-order re-sorting can still apply.
                            req.Ids = idList
                        End If
                        Exit Select
                    Case 5
                        HtmlBackup = False
                        If String.IsNullOrEmpty(strMetaValue) Then
                            req.Ids = "0"
                        Else
                            ' The raw value is split on the first character of the separator, with
                            ' no HTML decoding here, unlike cases 6 and 7.
                            Dim arrFilePath As String() = strMetaValue.Split(CChar(strMetaSeparator))
                            req.LibraryType = 1
                            For Each item As String In arrFilePath
                                ' Only the first occurrence of the site path is replaced by "/".
                                ' With SitePath "/site/", the path "/site/uploadedImages/a.jpg"
                                ' becomes "/uploadedImages/a.jpg" before the library lookup.
                                libData = GetLibraryInfoByPathFileName(Replace(item, m_RequestInfo.SitePath, "/", 1, 1), 0)
                                If libData IsNot Nothing Then
                                    ' PrivateExists is set for any private item found, even one
                                    ' that the permission check below then drops.
                                    If libData.IsPrivate Then
                                        req.PrivateExists = True
                                    End If
                                    If CanReadListItem(libData.ContentId, libData.IsPrivate) Then
                                        cInfo = ConvertLibDataToContentBase(libData)
                                        If cInfo IsNot Nothing Then
                                            ' A trailing slash is trimmed from the quick link here
                                            ' and in case 7, but case 6 keeps the file name as it
                                            ' is.
                                            cInfo.QuickLink = cInfo.QuickLink.TrimEnd("/"c)
                                            cBaseList.Add(cInfo)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        isFromTaxonomy = True
                        Exit Select
                    Case 6
                        HtmlBackup = False
                        If String.IsNullOrEmpty(strMetaValue) Then
                            req.Ids = "0"
                        Else
                            ' The value is HTML-decoded before splitting so that encoded paths
                            ' match library file names.
                            Dim arrFilePath As String() = System.Web.HttpUtility.HtmlDecode(strMetaValue).Split(CChar(strMetaSeparator))
                            strMetaValue = EkFunctions.HtmlEncode(strMetaValue)
                            req.LibraryType = 3
                            For Each item As String In arrFilePath
                                libData = GetLibraryInfoByPathFileName(Replace(item, m_RequestInfo.SitePath, "/", 1, 1), 0)
                                If libData IsNot Nothing Then
                                    If libData.IsPrivate Then
                                        req.PrivateExists = True
                                    End If
                                    If CanReadListItem(libData.ContentId, libData.IsPrivate) Then
                                        cInfo = ConvertLibDataToContentBase(libData)
                                        If cInfo IsNot Nothing Then
                                            cBaseList.Add(cInfo)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        isFromTaxonomy = True
                        Exit Select
                    Case 7
                        HtmlBackup = False
                        If String.IsNullOrEmpty(strMetaValue) Then
                            req.Ids = "0"
                        Else
                            Dim arrFilePath As String() = System.Web.HttpUtility.HtmlDecode(strMetaValue).Split(CChar(strMetaSeparator))
                            strMetaValue = EkFunctions.HtmlEncode(strMetaValue)
                            req.LibraryType = 2
                            Dim idx As Integer = 0
                            For Each item As String In arrFilePath
                                ' Only paths that contain "/uploadedFiles/" are looked up, and any
                                ' other item is skipped without a lookup.
                                idx = item.IndexOf("/uploadedFiles/")
                                If 0 <= idx Then
                                    libData = GetLibraryInfoByPathFileName(Replace(item, m_RequestInfo.SitePath, "/", 1, 1), 0)
                                    If libData IsNot Nothing Then
                                        If libData.IsPrivate Then
                                            req.PrivateExists = True
                                        End If
                                        If CanReadListItem(libData.ContentId, libData.IsPrivate) Then
                                            cInfo = ConvertLibDataToContentBase(libData)
                                            If cInfo IsNot Nothing Then
                                                cInfo.QuickLink = cInfo.QuickLink.TrimEnd("/"c)
                                                cBaseList.Add(cInfo)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        isFromTaxonomy = True
                        Exit Select
                    Case Else
                        ' Any other meta tag type, including -1 when no metadata row matched,
                        ' narrows the query to id 0.
                        req.Ids = "0"
                        Exit Select
                End Select
            End If
            ' Runs for the plain id path and for cases 2, 3 and 4. An empty id list is replaced by
            ' "0", and semicolons are accepted as separators by turning them into commas.
            If Not isFromTaxonomy Then
                If req.Ids.Length = 0 Then
                    req.Ids = "0"
                End If

                If req.Ids.IndexOf(";") <> -1 Then
                    req.Ids = req.Ids.Replace(";", ",")
                End If

                ' The enum name, in lower case, is mapped to a column name. For example,
                ' DateModified becomes "datemodified" and then "last_edit_date". ListOrder, or any
                ' name not listed, falls back to content_title.
                order_by_field = req.OrderBy.ToString.ToLowerInvariant
                ' Ascending is detected either from the enum value or from its string form being
                ' "asc", "ascending" or "1". Any other value leaves the default "desc".
                If ((req.OrderByDirection = EkEnumeration.OrderByDirection.Ascending) Or (req.OrderByDirection.ToString.ToLowerInvariant = "asc") Or (req.OrderByDirection.ToString.ToLowerInvariant = "ascending") Or (req.OrderByDirection.ToString.ToLowerInvariant = "1")) Then
                    order_by_dir = "asc"
                End If

                Select Case order_by_field
                    Case "title"
                        order_by_field = "content_title"
                    Case "datecreated"
                        order_by_field = "date_created"
                    Case "datemodified"
                        order_by_field = "last_edit_date"
                    Case "startdate"
                        order_by_field = "go_live"
                    Case "lasteditorlname"
                        order_by_field = "last_edit_lname"
                    Case "lasteditorfname"
                        order_by_field = "last_edit_fname"
                    Case "contentratingaverage"
                        order_by_field = "content_rating_average"
                    Case "contentviewcount"
                        order_by_field = "content_view_count"
                    Case Else 'reverts back to content_title if bad field value was passed in
                        order_by_field = "content_title"
                End Select

                ' Uses the class-level Connection and Command members, which the Finally block
                ' below closes and disposes.
                Connection = Provider.CreateConnection
                Connection.ConnectionString = m_RequestInfo.ConnectionString
                Command = Provider.CreateCommand
                Command.Connection = Connection
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Setup the command and parameters
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Command.CommandType = CommandType.StoredProcedure
                Command.CommandText = spName

                Command.Parameters.Clear()
                ' The parameter size is set to the trimmed length of the ids text, so a long id
                ' list or subquery is passed without a fixed limit.
                Command.Parameters.Add(SqlCreateParameter("contentRequestIds", req.Ids, DbType.String, req.Ids.Trim.Length, ParameterDirection.Input))
                Command.Parameters.Add(SqlCreateParameter("isPreviewModeInd", req.PreviewMode, DbType.Boolean, 1, ParameterDirection.Input))
                Command.Parameters.Add(SqlCreateParameter("language_id", lkLanguage, DbType.Int32, 4, ParameterDirection.Input))
                Command.Parameters.Add(SqlCreateParameter("orderby", order_by_field, DbType.String, 50, ParameterDirection.Input))
                Command.Parameters.Add(SqlCreateParameter("direction", order_by_dir, DbType.String, 4, ParameterDirection.Input))
                Command.Parameters.Add(SqlCreateParameter("includeAnalyticsData", req.GetAnalyticsData, DbType.Boolean, 1, ParameterDirection.Input))

                Connection.Open()
                ' CloseConnection ties the connection to the reader, so closing the reader also
                ' closes the connection.
                dr = Command.ExecuteReader(CommandBehavior.CloseConnection)
                Command.Dispose()

                ' The domain list is loaded once before the loop and reused by ReplaceLinks for
                ' each row that qualifies.
                If m_RequestInfo.IsStaging Then
                    lstDomains = GetMultiSiteList()
                End If

                While dr.Read
                    foundViewPerm = False ' Initialize to False.

                    ' A row is dropped only when it is unpublished, the request is not in preview,
                    ' and a go-live date is set that is still after UtcNow. An unpublished row
                    ' with no go-live date passes this step.
                    If (CBool(dr("published") = 0) AndAlso Not req.PreviewMode AndAlso CBool(Len(EkFunctions.GetDateValue(dr("go_live"))))) Then
                        'It is not published. If GoLive is in future, then don't retrieve
                        If (DateTime.Compare(DirectCast(
                           EkFunctions.ReadDbDate(dr("go_live")), DateTime), Date.UtcNow) <= 0) Then
                            foundViewPerm = True
                        End If
                    Else
                        foundViewPerm = True
                    End If

                    ' Rows that pass the date test still go through CanReadListItem, which checks
                    ' further only for private items.
                    If (foundViewPerm) Then
                        foundViewPerm =
                            CanReadListItem(EkFunctions.ReadDbLongNumber(dr("content_id"), 0), Convert.ToBoolean(dr("private")))
                    End If

                    If (foundViewPerm) Then
                        cInfo = New ContentBase
                        cInfo.Id = EkFunctions.ReadDbLongNumber(dr("content_id"), 0)
                        cInfo.Title = EkFunctions.ReadDbString(dr("content_title"))
                        cInfo.Image = EkFunctions.AppendSitePathToContentImage(EkFunctions.ReadDbString(dr("image")), m_RequestInfo.SitePath, m_RequestInfo.AppImgPath)
                        cInfo.ImageThumbnail = EkFunctions.GetThumbnailForContent(cInfo.Image)
                        cInfo.Comment = EkFunctions.ReadDbString(dr("last_edit_comment"))
                        cInfo.ContentStatus = EkFunctions.ReadDbString(dr("content_status"))
                        cInfo.Language = CType(dr("content_language"), Integer)
                        cInfo.DateCreated = DirectCast(EkFunctions.ReadDbDate(dr("date_created")), DateTime)
                        cInfo.DisplayDateCreated = EkFunctions.FormatDisplayDate(cInfo.DateCreated, GetValidContentLanguage, m_RequestInfo.UserTimeZone)
                        cInfo.LastEditorLname = EkFunctions.ReadDbString(dr("last_edit_lname"))
                        cInfo.LastEditorFname = EkFunctions.ReadDbString(dr("last_edit_fname"))
                        cInfo.UserId = EkFunctions.ReadDbLongNumber(dr("user_id"), 0)
                        cInfo.FolderId = CType(dr("folder_id"), Long)
                        cInfo.IsInherited = CType(dr("inherit_permissions"), Boolean)
                        cInfo.IsPrivate = Convert.ToBoolean(dr("private"))
                        cInfo.IsPublished = EkFunctions.ReadDbBool(dr("published"))
                        cInfo.ContentSubType = CType(EkFunctions.ReadDbWholeNumber(dr("content_subtype")), EkEnumeration.CMSContentSubtype)
                        [cType] = CType(dr("content_type"), Integer)
                        cInfo.ContentType = CType([cType], EkEnumeration.CMSContentType)
                        cInfo.XMLCollectionID = EkFunctions.ReadDbLong(dr("xml_config_id"))
                        If (cInfo.IsPrivate AndAlso (Not req.PrivateExists)) Then
                            req.PrivateExists = True
                        End If

                        cInfo.InheritedFrom = CType(dr("inherit_permissions_from"), Long)
                        cInfo.StagingDomain = EkFunctions.ReadDbString(dr("staginghost_domain_name"))
                        cInfo.ProductionDomain = EkFunctions.ReadDbString(dr("productionhost_domain_name"))
                        ' On staging, links in the HTML and teaser are rewritten using the domain
                        ' list. This applies only to content, form and archived content or form
                        ' types, and never to PageBuilderData subtypes.
                        If req.GetHtml AndAlso m_RequestInfo.IsStaging AndAlso cInfo.ContentSubType <> EkEnumeration.CMSContentSubtype.PageBuilderData AndAlso
                        (cInfo.ContentType = EkEnumeration.CMSContentType.Content OrElse cInfo.ContentType = EkEnumeration.CMSContentType.Forms OrElse cInfo.ContentType = EkEnumeration.CMSContentType.Archive_Content OrElse cInfo.ContentType = EkEnumeration.CMSContentType.Archive_Forms) Then
                            contentHtml = EkFunctions.ReadDbString(dr("content_html"))
                            contentTeaser = EkFunctions.ReadDbString(dr("content_teaser"))
                            ReplaceLinks(contentHtml, contentTeaser, lstDomains)
                            cInfo.Html = contentHtml
                            cInfo.Teaser = contentTeaser
                        Else
                            ' The teaser is always read, but the full HTML only when the request
                            ' asks for it.
                            If req.GetHtml Then
                                cInfo.Html = EkFunctions.ReadDbString(dr("content_html"))
                                cInfo.Teaser = EkFunctions.ReadDbString(dr("content_teaser"))
                            Else
                                cInfo.Teaser = EkFunctions.ReadDbString(dr("content_teaser"))
                            End If
                        End If
                        cInfo.QuickLink = EkFunctions.ReadDbString(dr("filename"))

                        cInfo.DateModified = DirectCast(EkFunctions.ReadDbDate(dr("last_edit_date")), DateTime)
                        cInfo.DisplayDateModified = EkFunctions.FormatDisplayDate(cInfo.DateModified, GetValidContentLanguage, m_RequestInfo.UserTimeZone)
                        ' An exception from reading or formatting the go-live or end date is
                        ' ignored, so those properties keep their defaults and the row is still
                        ' returned.
                        Try
                            cInfo.GoLiveDate = CType(EkFunctions.GetDateValue(dr("go_live")), Date)
                            cInfo.DisplayGoLiveDate = EkFunctions.FormatDisplayDate(cInfo.GoLiveDate, GetValidContentLanguage, m_RequestInfo.UserTimeZone)
                            cInfo.StartDate = cInfo.GoLiveDate
                            cInfo.DisplayStartDate = cInfo.DisplayGoLiveDate
                        Catch ex As Exception

                        End Try
                        Try
                            cInfo.EndDate = CType(EkFunctions.GetDateValue(dr("end_date")), Date)
                            cInfo.DisplayEndDate = EkFunctions.FormatDisplayDate(cInfo.EndDate, GetValidContentLanguage, m_RequestInfo.UserTimeZone)
                        Catch ex As Exception

                        End Try

                        ' A null end_date_action falls back to the enum value 1.
                        If IsDBNull(dr("end_date_action")) Then
                            cInfo.EndDateAction = CType(1, EkEnumeration.CMSEndDateAction)
                        Else
                            cInfo.EndDateAction = CType(dr("end_date_action"), Jallavik.Cms.Common.EkEnumeration.CMSEndDateAction)
                        End If

                        ' Only the first row for each id is kept for list-order re-sorting.
                        ' Duplicate ids in the result still end up in cBaseList.
                        If req.OrderBy = EkEnumeration.ContentListOrderBy.ListOrder AndAlso Not seqorder.ContainsKey(Convert.ToString(cInfo.Id).Trim()) Then
                            seqorder.Add(Convert.ToString(cInfo.Id).Trim(), cInfo)
                        End If

                        ' Analytics data is also filled when sorting by rating or view count, so
                        ' the values behind that sort are available to the caller.
                        If req.GetAnalyticsData OrElse order_by_field = "content_rating_average" OrElse order_by_field = "content_view_count" Then
                            cInfo.AnalyticsInfo = New AnalyticsData()
                            cInfo.AnalyticsInfo.ContentRatingAverage = EkFunctions.ReadDbDecimal(dr("content_rating_average"))
                            cInfo.AnalyticsInfo.ContentRatingCount = EkFunctions.ReadDbWholeNumber(dr("content_rating_count"))
                            cInfo.AnalyticsInfo.ContentViewCount = EkFunctions.ReadDbWholeNumber(dr("content_view_count"))
                        End If


                        ' Get asset management info
                        If EkFunctions.ReadDbString(dr("asset_id")).Length > 0 AndAlso EkFunctions.IsContextValid() Then
                            ' Asset information is built only when asset_id is non-empty and
                            ' EkFunctions.IsContextValid allows it. A new AssetManagementService
                            ' is created for each such row to read the file details for the
                            ' version.
                            cInfo.AssetInfo = New Common.AssetData()
                            cInfo.AssetInfo.Id = EkFunctions.ReadDbString(dr("asset_id"))
                            cInfo.AssetInfo.Version = EkFunctions.ReadDbString(dr("asset_version"))
                            Dim assetService As AssetManagementService = New AssetManagementService()
                            Dim fileInfo As AssetFileInformation = assetService.GetFileInformation(cInfo.AssetInfo.Version)
                            cInfo.AssetInfo.ImageUrl = fileInfo.ImageUrl
                            cInfo.AssetInfo.Icon = fileInfo.ImageUrl
                            cInfo.AssetInfo.MimeType = fileInfo.MimeType
                            ' In preview, the versioned preview URL is used. Otherwise the view
                            ' URL is tried first. If that throws, a signed-in user (UserId above
                            ' 0) gets the preview URL, and an anonymous request passes the
                            ' exception on.
                            If m_RequestInfo.PreviewMode Then
                                cInfo.AssetInfo.FileName = GetViewUrlForPreview(cInfo.AssetInfo.Type, cInfo.AssetInfo.Id, cInfo.AssetInfo.Version)
                            Else
                                Try
                                    cInfo.AssetInfo.FileName = GetViewUrlNoLog(cInfo.AssetInfo.Type, cInfo.AssetInfo.Id)
                                Catch ex As Exception
                                    If m_RequestInfo.UserId > 0 Then
                                        cInfo.AssetInfo.FileName = GetViewUrlForPreview(cInfo.AssetInfo.Type, cInfo.AssetInfo.Id, cInfo.AssetInfo.Version)
                                    Else
                                        Throw ex
                                    End If
                                End Try
                            End If
                        End If

                        cBaseList.Add(cInfo)
                    End If
                End While
                dr.Close()
                Connection.Close()
                dr = Nothing
            End If

            ' cBaseList holds either library items or database rows, in the order the procedure
            ' returned them or the lookups produced them.
            cBaseData = cBaseList.ToArray
            If (Nothing IsNot cBaseData) AndAlso (1 <= cBaseData.Length) Then
                ' Re-sorting needs ListOrder, a plain id list (HtmlBackup True) and more than one
                ' distinct row. For ids "30,10,20", ascending gives 30, 10, 20 and descending
                ' gives 20, 10, 30. Ids with no readable row are left out.
                If ((req.OrderBy = EkEnumeration.ContentListOrderBy.ListOrder) And HtmlBackup) AndAlso ((Not seqorder Is Nothing) AndAlso (seqorder.Count > 1)) Then
                    Dim cBaseDataList As New List(Of ContentBase)
                    Dim strId As String = ""
                    Dim separator As Char() = {","c}
                    Dim ids() As String
                    ids = req.Ids.Split(separator)
                    ' Only the Descending enum value reverses the order here, while the earlier
                    ' check for "asc" also accepts the string forms.
                    If (req.OrderByDirection = EkEnumeration.OrderByDirection.Descending) Then
                        Dim i As Integer
                        For i = ids.Length - 1 To 0 Step -1
                            strId = ids(i)
                            If seqorder.ContainsKey(strId.Trim.ToString) Then
                                cBaseDataList.Add(DirectCast(seqorder(strId.Trim.ToString), ContentBase))
                            End If
                        Next
                    Else
                        Dim i As Integer

                        For i = 0 To (ids.Length - 1)
                            strId = ids(i)
                            If seqorder.ContainsKey(strId.Trim.ToString) Then
                                cBaseDataList.Add(DirectCast(seqorder(strId.Trim.ToString), ContentBase))
                            End If
                        Next
                    End If
                    cBaseData = cBaseDataList.ToArray
                End If
            End If
            Return (cBaseData)
        Catch ex As Exception
            ' Every exception is passed to EkException.ThrowException. If that call returns, the
            ' final Return hands back whatever cBaseData held, possibly Nothing.
            EkException.ThrowException(ex)
        Finally
            ' The cleanup runs on every exit, including an early return or an exception, and
            ' closes the reader and connection if they are still open.
            If dr IsNot Nothing AndAlso (Not dr.IsClosed) Then dr.Close()
            dr = Nothing
            If Connection IsNot Nothing Then
                If Connection.State = ConnectionState.Open Then
                    Connection.Close()
                End If
            End If
            Command.Dispose()
        End Try
        Return cBaseData
    End Function
#End Region

    ''' <summary>
    ''' Items that are not private are always readable. For a private item, user id 0 is refused,
    ''' user id 1 is allowed without a lookup, and any other user is checked through
    ''' CheckReadGranted.
    ''' </summary>
    Public Function CanReadListItem(Id As Long, IsPrivate As Boolean) As Boolean
        Dim result As Boolean = True

        If IsPrivate Then
            If (Me.m_RequestInfo.UserId = 0) Then
                result = False
            ElseIf (Me.m_RequestInfo.UserId = 1) Then
                result = True
            Else
                result = CheckReadGranted(Id)
            End If
        End If

        Return result
    End Function

    Public Function CheckReadGranted(contentid As Long) As Boolean
        CheckReadGranted = False
        ' The SqlClient path opens a new connection for each call and runs the IsAllowed database
        ' function with typed parameters. Parameters are matched by name, so the order in which
        ' they are added does not matter.
        If (Me.m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.SqlClient) Then
            Dim connString As String = Me.m_RequestInfo.ConnectionString
            Dim sql As String = "select dbo.IsAllowed(@contentid, @contentlanguage, @userid)"

            Using _connection = New System.Data.SqlClient.SqlConnection(connString)
                Using _command = New System.Data.SqlClient.SqlCommand(sql, _connection)
                    ' Setup the command and parameters

                    _command.Parameters.Add("@contentid", SqlDbType.BigInt).Value = contentid
                    _command.Parameters.Add("@userid", SqlDbType.BigInt).Value = Me.m_RequestInfo.UserId
                    _command.Parameters.Add("@contentlanguage", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                    _connection.Open()
                    ' The scalar result is converted with Convert.ToBoolean, so 1 gives True and 0
                    ' gives False.
                    CheckReadGranted = Convert.ToBoolean(_command.ExecuteScalar())
                End Using
            End Using
        Else
            ' Other providers build the call as text with m_strFunctionPrefix in front of
            ' IsAllowed, passing the content id, the request's content language and the user id,
            ' and select it from dual.
            CheckReadGranted = Convert.ToBoolean(ExecSQLReturnValue("select " & Me.m_strFunctionPrefix & "IsAllowed(" & CStr(contentid) & "," & CStr(Me.m_RequestInfo.ContentLanguage) & "," & CStr(Me.m_RequestInfo.UserId) & ") from dual", Nothing))
        End If
    End Function

    ''' <summary>
    ''' Builds a minimal ContentBase from a library entry for the library-path cases of
    ''' LoadContentListByIds. A Nothing input returns Nothing, which callers skip.
    ''' </summary>
    Public Function ConvertLibDataToContentBase(lib_data As LibraryData) As ContentBase
        ConvertLibDataToContentBase = Nothing

        If lib_data IsNot Nothing Then
            ' FileName and Title are read through the LibraryBaseData type, and the file name
            ' becomes the QuickLink that callers may trim of a trailing slash.
            ConvertLibDataToContentBase = New ContentBase With {
                .Id = lib_data.ContentId,
                .QuickLink = DirectCast(lib_data, LibraryBaseData).FileName,
                .Title = DirectCast(lib_data, LibraryBaseData).Title,
                .ContentType = CType(lib_data.ContentType, EkEnumeration.CMSContentType),
                .IsPrivate = lib_data.IsPrivate,
                .ContentSubType = lib_data.ContentSubType
            }
        End If
    End Function

End Class
