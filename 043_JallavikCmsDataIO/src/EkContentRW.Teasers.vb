' Loads teaser rows for a folder (by id or path) or for a set of content blocks through stored
' procedures, and turns each row into a ContentBase. GetContentTeasers first maps the
' TeasersRequest (object type, preview flag, folder, start date, sort order, direction) and the
' request language onto a procedure name and its parameters. It then streams the reader, drops
' rows that are not yet live, fills each item and resolves asset file details. For list requests
' it writes the paging total and private-content flag back into the same request object.
' GetTemplateFileFromArray is a separate linear lookup of a template file name by id.
Option Explicit On

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Settings
Imports System.Collections.Generic
Imports System.Configuration.ConfigurationManager
Imports System.Linq

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Data members"

    ''' <summary>
    ''' Prefix for every TemplateLink built in GetContentTeasers; the query text and id are appended
    ''' to it.
    ''' </summary>
    Private m_strSite As String

#End Region

#Region "Get content list functions"

#Region "WebControl interface, GetContentListPageRequest & GetContentListPageResponse classes"

    ''' <summary>
    ''' tr is ByRef because, for TeasersList requests, RecordsAffected and (outside preview)
    ''' PrivateExists are written back to it after the query. sCategory is sent only for TeasersList
    ''' requests. The result is an array in the order the procedure returns rows, and it is empty
    ''' when no rows qualify.
    ''' </summary>
    Public Function GetContentTeasers(ByRef tr As TeasersRequest, Optional ByVal sCategory As String = "") As ContentBase()
        Dim arr_list As New List(Of ContentBase)
        Dim content_data As ContentBase
        Dim dbReader As System.Data.Common.DbDataReader = Nothing
        ' Default procedure; it is replaced by the content-block procedure or the folder preview
        ' procedure below.
        Dim sSql As String = "cms_loadteaserbyfolder"
        ' -1 means no folder id was given, in which case the folder path is used instead.
        Dim nTargetFolder As Long = -1
        Dim sFolderPath As String = ""
        Dim nLanguage As Integer = -1
        Dim sOrderBy As String = ""
        Dim sOrderByDirection As String = "desc"
        Dim sBeginDate As String = tr.StartDate
        Dim bHasBeginDate As Boolean = False
        Dim pre_date As Date = Nothing
        Dim tmpQLink As String = ""
        Dim nContentType As Integer = -1
        Dim bOK As Boolean = True
        Dim assetId As String = String.Empty
        Dim version As String = String.Empty
        Dim html As String = String.Empty
        Dim teaser As String = String.Empty
        Dim stagingMultiSiteList As List(Of FolderDomainData) = Nothing

        ' For content blocks tr.Folder is converted straight to a Long, so a non-numeric value
        ' makes CType throw here.
        If tr.ObjectType = Jallavik.Cms.Common.EkEnumeration.TeasersObjects.TeasersDatablocks Then
            sSql = "cms_loadteaserbycontent"
            nTargetFolder = CType(tr.Folder, Long)
        Else
            If tr.PreviewMode = True Then
                sSql = "cms_loadteaserbyfolder_preview"
            End If
            ' A numeric value other than -1 is treated as a folder id; anything else is sent as a
            ' path. For example, "42" gives objectid 42 with an empty path, while "/News/" leaves
            ' objectid at -1 and sends the path.
            If EkFunctions.IsNumeric(tr.Folder) AndAlso CType(tr.Folder, Double) <> -1 Then
                nTargetFolder = CType(tr.Folder, Long)
            Else
                sFolderPath = CType(tr.Folder, String)
            End If
        End If
        ' A parseable start date is moved forward one day and later sent as yyyyMMdd. Any other
        ' value is cleared, and the startdate parameter is then not added at all.
        If (IsDate(sBeginDate)) Then
            bHasBeginDate = True
            pre_date = Convert.ToDateTime(sBeginDate)
            pre_date = pre_date.AddDays(1)
        Else
            sBeginDate = ""
        End If
        ' The enum name is lowercased, and the two editor-name sorts are folded into the
        ' author-name cases handled by the Select below.
        sOrderBy = tr.OrderBy.ToString().ToLowerInvariant()
        If sOrderBy = "lasteditorlname" Then
            sOrderBy = "authorlname"
        ElseIf sOrderBy = "lasteditorfname" Then
            sOrderBy = "authorfname"
        End If
        ' Ascending is chosen when the enum equals Asc or its text is "asc", "ascending" or "1";
        ' every other value keeps "desc".
        If tr.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Asc Or tr.OrderByDirection.ToString().ToLowerInvariant() = "asc" Or tr.OrderByDirection.ToString().ToLowerInvariant() = "ascending" Or tr.OrderByDirection.ToString().ToLowerInvariant() = "1" Then
            sOrderByDirection = "asc"
        End If
        ' -1 means no language was chosen for the request, so the default content language is used
        ' instead; the result also drives date formatting for each row.
        If (m_RequestInfo.ContentLanguage = -1) Then
            nLanguage = m_RequestInfo.DefaultContentLanguage
        Else
            nLanguage = m_RequestInfo.ContentLanguage
        End If

        ' Turns the sort key into a column name for the procedure. For example, "lasteditorlname"
        ' becomes "authorlname" above and then "last_edit_lname" here. Unknown keys fall back to
        ' sorting by title.
        Select Case sOrderBy
            Case "title"
                sOrderBy = "content_title"
            Case "datecreated"
                sOrderBy = "date_created"
            Case "datemodified"
                sOrderBy = "last_edit_date"
            Case "startdate"
                sOrderBy = "go_live"
            Case "authorlname"
                sOrderBy = "last_edit_lname"
            Case "authorfname"
                sOrderBy = "last_edit_fname"
            Case "rated"
                sOrderBy = "content_rating_average"
            Case "contentviewcount"
                sOrderBy = "content_view_count"
            Case Else
                sOrderBy = "content_title"
        End Select
        ' The Using block disposes the connection. The reader is also opened with CloseConnection,
        ' so closing the reader at the end closes the connection as well.
        Using dbconn As System.Data.Common.DbConnection = Provider.CreateConnection
            dbconn.ConnectionString = m_RequestInfo.ConnectionString
            Command = Provider.CreateCommand
            Command.Connection = dbconn
            Command.CommandText = sSql
            Command.CommandType = System.Data.CommandType.StoredProcedure
            'build parameter list
            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("loginnumber", m_RequestInfo.UniqueId, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectid", nTargetFolder, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("folderpath", sFolderPath, DbType.String, tr.Folder.Length + 1, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("recursive", tr.Recursive, DbType.Boolean, 1, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("preview", tr.PreviewMode, DbType.Boolean, 1, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("itemtype", (tr.ContentType), DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("itemlanguage", nLanguage, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("orderby", sOrderBy, DbType.String, 30, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("direction", sOrderByDirection, DbType.String, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("IncludeAnalyticsData", tr.GetAnalyticsData, DbType.Boolean, 1, ParameterDirection.Input))
            ' Paging, output and category parameters exist only for list requests. privateexists
            ' is omitted in preview, which matches the conditions under which it is read back
            ' after the loop.
            If tr.ObjectType = Jallavik.Cms.Common.EkEnumeration.TeasersObjects.TeasersList Then
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("enablepaging", tr.EnablePaging, DbType.Boolean, 1, ParameterDirection.Input))
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("pagesize", tr.MaxNumber, DbType.Int32, 4, ParameterDirection.Input))
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("currentpage", tr.CurrentPage, DbType.Int32, 4, ParameterDirection.Input))
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("recordsaffected", 0, DbType.Int32, 4, ParameterDirection.Output))
                If Not tr.PreviewMode Then
                    Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("privateexists", 0, DbType.Boolean, 1, ParameterDirection.Output))
                End If
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("category", sCategory, DbType.String, 100, ParameterDirection.Input))
            End If
            If bHasBeginDate Then
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("startdate", Format(pre_date, "yyyyMMdd"), DbType.String, 30, ParameterDirection.Input))
            End If
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("blogrange", CInt(tr.BlogRange), DbType.Int32, 4, ParameterDirection.Input))
            ' Hidden content is always excluded from this query.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("hidden", 0, DbType.Boolean, 1, ParameterDirection.Input))
            dbconn.Open()
            dbReader = Command.ExecuteReader(CommandBehavior.CloseConnection)
            Command.Dispose()

            ' The staging site list is fetched once before the loop and reused by ReplaceLinks for
            ' every row.
            If dbReader.HasRows Then
                ' Only need to get this list once
                If m_RequestInfo.IsStaging Then
                    stagingMultiSiteList = GetMultiSiteList()
                End If

                While (dbReader.Read())
                    'step through all records, 1 at a time
                    bOK = True
                    ' Only unpublished rows outside preview that carry a go_live value are
                    ' checked. They are kept once go_live is at or before the current UTC time.
                    ' Every other row passes this check.
                    If CBool(dbReader("published") = 0) AndAlso (Not tr.PreviewMode) AndAlso (Len(EkFunctions.GetDateValue(dbReader("go_live"))) > 0) Then
                        If (EkFunctions.ReadDbDate(dbReader("go_live")) <= System.DateTime.UtcNow) Then
                            ' content is not set to "Always Live", GoLive date has passed
                            bOK = True
                        Else
                            ' content not yet live
                            bOK = False
                        End If
                    Else
                        bOK = True
                    End If
                    If (bOK) Then
                        content_data = New ContentBase()
                        content_data.Id = EkFunctions.ReadDbLongNumber(dbReader("content_id"), 0)
                        content_data.Title = EkFunctions.ReadDbString(dbReader("content_title"))
                        content_data.Comment = EkFunctions.ReadDbString(dbReader("last_edit_comment"))
                        content_data.ContentStatus = EkFunctions.ReadDbString(dbReader("content_status"))
                        content_data.Language = CInt(dbReader("content_language"))
                        content_data.DateCreated = EkFunctions.ReadDbDate(dbReader("date_created"))
                        content_data.DisplayDateCreated = EkFunctions.FormatDisplayDate(content_data.DateCreated, nLanguage, m_RequestInfo.UserTimeZone)
                        content_data.LastEditorLname = EkFunctions.ReadDbString(dbReader("last_edit_lname"))
                        content_data.LastEditorFname = EkFunctions.ReadDbString(dbReader("last_edit_fname"))
                        content_data.UserId = EkFunctions.ReadDbLongNumber(dbReader("user_id"), 0)
                        content_data.FolderId = CLng(dbReader("folder_id"))
                        content_data.IsPrivate = EkFunctions.ReadDbBool(dbReader("private"))
                        ' The stored image path is combined with the site and application image
                        ' paths, and the thumbnail is derived from that combined path.
                        content_data.Image = EkFunctions.AppendSitePathToContentImage(EkFunctions.ReadDbString(dbReader("image")), m_RequestInfo.SitePath, m_RequestInfo.AppImgPath)
                        content_data.ImageThumbnail = EkFunctions.GetThumbnailForContent(content_data.Image)
                        content_data.IsPublished = EkFunctions.ReadDbBool(dbReader("published"))
                        content_data.ContentSubType = CType(dbReader("content_subtype"), EkEnumeration.CMSContentSubtype)
                        nContentType = CInt((dbReader("content_type")))
                        content_data.ContentType = CType(nContentType, EkEnumeration.CMSContentType)
                        ' With GetHtml, both body and teaser are loaded; otherwise only the teaser
                        ' is loaded. On staging, body and teaser of ordinary content, forms and
                        ' their archived types (except PageBuilder data) are passed through
                        ' ReplaceLinks with the site list before being stored.
                        If tr.GetHtml Then
                            If m_RequestInfo.IsStaging Then
                                If (Not content_data.ContentSubType = EkEnumeration.CMSContentSubtype.PageBuilderData AndAlso (nContentType = EkEnumeration.CMSContentType.Content OrElse nContentType = EkEnumeration.CMSContentType.Forms OrElse nContentType = EkEnumeration.CMSContentType.Archive_Content OrElse nContentType = EkEnumeration.CMSContentType.Archive_Forms)) Then
                                    html = EkFunctions.ReadDbString(dbReader("content_html"))
                                    teaser = EkFunctions.ReadDbString(dbReader("content_teaser"))
                                    ReplaceLinks(html, teaser, stagingMultiSiteList)
                                    content_data.Html = html
                                    content_data.Teaser = teaser
                                Else
                                    content_data.Html = EkFunctions.ReadDbString(dbReader("content_html"))
                                    content_data.Teaser = EkFunctions.ReadDbString(dbReader("content_teaser"))
                                End If
                            Else
                                content_data.Html = EkFunctions.ReadDbString(dbReader("content_html"))
                                content_data.Teaser = EkFunctions.ReadDbString(dbReader("content_teaser"))
                            End If
                        Else
                            content_data.Teaser = EkFunctions.ReadDbString(dbReader("content_teaser"))
                        End If

                        content_data.StagingDomain = EkFunctions.ReadDbString(dbReader("staginghost_domain_name"))
                        content_data.ProductionDomain = EkFunctions.ReadDbString(dbReader("productionhost_domain_name"))
                        tmpQLink = EkFunctions.ReadDbString(dbReader("filename"))

                        If tmpQLink.IndexOf("http://") > -1 OrElse tmpQLink.IndexOf("https://") > -1 OrElse tmpQLink.IndexOf("ftp://") > -1 Then
                            content_data.QuickLink = tmpQLink
                        Else
                            content_data.QuickLink = "/" & tmpQLink
                        End If

                        content_data.DateModified = EkFunctions.ReadDbDate(dbReader("last_edit_date"))
                        content_data.DisplayDateModified = EkFunctions.FormatDisplayDate(content_data.DateModified, nLanguage, m_RequestInfo.UserTimeZone)
                        ' Any failure converting or formatting these dates is swallowed. Fields
                        ' set before the failure keep their values, and the rest stay at their
                        ' defaults. The display strings are formatted even when the underlying
                        ' column is null.
                        Try
                            If Not IsDBNull(dbReader("go_live")) Then
                                content_data.GoLiveDate = CType(EkFunctions.GetDateValue(dbReader("go_live")), Date)
                            End If
                            content_data.DisplayGoLiveDate = EkFunctions.FormatDisplayDate(content_data.GoLiveDate, nLanguage, m_RequestInfo.UserTimeZone)
                            If Not IsDBNull(dbReader("end_date")) Then
                                content_data.EndDate = CType(EkFunctions.GetDateValue(dbReader("end_date")), Date)
                            End If
                            content_data.DisplayEndDate = EkFunctions.FormatDisplayDate(content_data.EndDate, nLanguage, m_RequestInfo.UserTimeZone)
                        Catch ex As Exception
                        End Try
                        ' Content blocks get no template link. For a form with Id 25 the link is
                        ' m_strSite followed by "?ekfrm=25"; other types use "id=" instead.
                        If tr.ObjectType <> Jallavik.Cms.Common.EkEnumeration.TeasersObjects.TeasersDatablocks Then
                            Dim tmp_str As String = ""
                            Dim tmp_qs As String = ""
                            If tmp_str.IndexOf("?") > 0 Then
                                tmp_qs = "&"
                            Else
                                tmp_qs = "?"
                            End If
                            If dbReader("content_type") = Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms Then
                                content_data.TemplateLink = m_strSite & tmp_str & tmp_qs & "ekfrm=" & CStr(content_data.Id)
                            Else
                                content_data.TemplateLink = m_strSite & tmp_str & tmp_qs & "id=" & CStr(content_data.Id)
                            End If
                        End If
                        ' A null end-date action defaults to Stop_Publish.
                        If IsDBNull(dbReader("end_date_action")) Then
                            content_data.EndDateAction = EkEnumeration.CMSEndDateAction.Stop_Publish
                        Else
                            content_data.EndDateAction = CType(dbReader("end_date_action"), EkEnumeration.CMSEndDateAction)
                        End If
                        ' XMLCollectionID is filled only when a valid start date was supplied and
                        ' the column is not null; otherwise it is 0.
                        If bHasBeginDate AndAlso Not (IsDBNull(dbReader("xml_config_id"))) Then
                            content_data.XMLCollectionID = CLng(dbReader("xml_config_id"))
                        Else
                            content_data.XMLCollectionID = 0
                        End If
                        'Content Analytics
                        If tr.GetAnalyticsData OrElse tr.OrderBy = EkEnumeration.TeasersOrderBy.RATED OrElse tr.OrderBy = EkEnumeration.TeasersOrderBy.CONTENTVIEWCOUNT Then
                            content_data.AnalyticsInfo = New Common.AnalyticsData()
                            content_data.AnalyticsInfo.ContentRatingCount = EkFunctions.ReadDbWholeNumber(dbReader("content_rating_count"))
                            content_data.AnalyticsInfo.ContentRatingAverage = EkFunctions.ReadDbDecimal(dbReader("content_rating_average"))
                            content_data.AnalyticsInfo.ContentViewCount = EkFunctions.ReadDbWholeNumber(dbReader("content_view_count"))
                        End If
                        ' AssetInfo is always created, but Id and Version are set only when the
                        ' columns hold non-empty text.
                        content_data.AssetInfo = New AssetData()
                        assetId = EkFunctions.ReadDbString(dbReader("asset_id"))
                        version = EkFunctions.ReadDbString(dbReader("asset_version"))
                        If Not (String.IsNullOrEmpty(assetId)) Then
                            content_data.AssetInfo.Id = CStr(dbReader("asset_id"))
                        End If
                        If Not (String.IsNullOrEmpty(version)) Then
                            content_data.AssetInfo.Version = CStr(dbReader("asset_version"))
                            ' File details are looked up only for content types strictly between
                            ' 100 and 1099 or strictly between 1100 and 2099, so 102 qualifies
                            ' while 1099 and 1100 do not. The lookup also requires a valid
                            ' context.
                            If (content_data.ContentType > 100 And content_data.ContentType < 1099) Or (content_data.ContentType > 1100 And content_data.ContentType < 2099) Then
                                If EkFunctions.IsContextValid() Then
                                    Dim assetService As New AssetManagement.AssetManagementService
                                    Dim assetFileInfo As ASM.AssetConfig.AssetFileInformation = assetService.GetFileInformation(content_data.AssetInfo.Version)
                                    content_data.AssetInfo.FileExtension = assetFileInfo.FileExtension
                                    content_data.AssetInfo.Icon = assetFileInfo.ImageUrl
                                    content_data.AssetInfo.ImageUrl = assetFileInfo.ImageUrl
                                    content_data.AssetInfo.MimeType = assetFileInfo.MimeType

                                    ' Preview builds a versioned preview URL. Otherwise the normal
                                    ' view URL is used; if that throws, a logged-in user (UserId >
                                    ' 0) gets the preview URL, while for anonymous users the row
                                    ' is dropped and a warning is logged.
                                    If tr.PreviewMode Then
                                        content_data.AssetInfo.FileName = GetViewUrlForPreview(0, content_data.AssetInfo.Id, content_data.AssetInfo.Version)
                                    Else
                                        Try
                                            content_data.AssetInfo.FileName = GetViewUrlNoLog(0, content_data.AssetInfo.Id)
                                        Catch ex As Exception
                                            If m_RequestInfo.UserId > 0 Then
                                                content_data.AssetInfo.FileName = GetViewUrlForPreview(0, content_data.AssetInfo.Id, content_data.AssetInfo.Version)
                                            Else
                                                bOK = False
                                                EkException.WriteToEventLog(ex.Message, EventLogEntryType.Warning)
                                            End If
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                        ' bOK can be cleared by the asset lookup above, so it is checked again
                        ' before the item is added.
                        If bOK Then
                            arr_list.Add(content_data)
                        End If
                    End If
                End While
            End If
            ' Output parameter values are read only after the reader is closed, since they are
            ' filled in once the result set has been consumed.
            dbReader.Close()
            If tr.ObjectType = EkEnumeration.TeasersObjects.TeasersList Then
                tr.RecordsAffected = CInt(Command.Parameters("recordsaffected").Value)
                If Not tr.PreviewMode Then
                    tr.PrivateExists = CBool(Command.Parameters("privateexists").Value)
                End If
            End If
            Command.Dispose()
        End Using
        ' Converts the collected items to an array; an empty query yields an empty array.
        Return arr_list.ToArray()
    End Function

#End Region

#Region "Helper functions/Enumerations"

    ''' <summary>
    ''' Returns the FileName of the first template whose Id matches, or "" when none matches. Any
    ''' exception during the scan, such as arr_data being Nothing, also yields "".
    ''' </summary>
    Private Function GetTemplateFileFromArray(ByRef arr_data() As TemplateData, ByVal Id As Long) As String
        Dim idx As Integer = 0
        Dim ret_val As String = ""

        Try
            ' A linear scan that stops at the first match, so with duplicate ids the earliest
            ' entry wins.
            For idx = 0 To (arr_data.Length - 1)
                If (arr_data(idx).Id = Id) Then
                    ret_val = arr_data(idx).FileName
                    Exit For
                End If
            Next
        Catch
            ret_val = ""
        End Try
        Return ret_val
    End Function

#End Region
#End Region

End Class
