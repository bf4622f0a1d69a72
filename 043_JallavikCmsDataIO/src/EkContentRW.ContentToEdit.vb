' Reads a content item's working (edit) copy and returns it as a keyed Collection for an editor.
' GetEditContent builds one SQL query over the edit, content, folder, library and usage-statistics
' tables, copies the first row into named keys, rewrites links when on staging, appends asset
' information for asset content, then attaches the edit metadata. GetContentToEdit and
' GetContentToEditPreview take that edit collection, or the preview one, and overlay fields from
' GetContentByID plus size limits. Collection keys must be unique, so each overlay removes a key
' before re-adding it.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.DataIO.LibraryData.Enum
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.API.SmartForm
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.DataIO.LibraryData


#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Member Variables"

    ''' <summary>
    ''' SQL function name spliced directly into GetEditContent's query text as a two-argument null
    ''' substitute for the library filename, for example ISNULL on SQL Server; it must be set to a
    ''' valid function for the database before that query runs.
    ''' </summary>
    Private m_strNullFunction As String

#End Region

#Region "Public functions"

#Region "Get"


    ''' <summary>
    ''' Get Content to update.
    ''' </summary>
    ''' <param name="Id">Content ID</param>
    ''' <returns>Collection of content properties</returns>
    ''' <remarks></remarks>
    Public Function GetContentToEdit(ByVal Id As Int64) As Collection
        ' The initial instance is discarded as soon as GetContentByID is assigned; only collTemp
        ' is ever returned.
        Dim results As New Collection
        Dim collTemp As New Collection
        Try
            ' GetEditContent returns an empty collection when the language is invalid or no edit
            ' row exists; the merge is then skipped and the empty collection is returned as-is.
            collTemp = GetEditContent(Id)
            If (collTemp.Count > 0) Then
                ' The full content record supplies author, domain, XML inheritance and publishing
                ' fields that the edit row lacks or that must reflect the content record rather
                ' than the edit copy.
                results = GetContentByID(Id, False, True, True)
                ' Collection.Add throws on a duplicate key, so these keys must not already be
                ' present from GetEditContent; keys that GetEditContent does set are removed first
                ' further down.
                collTemp.Add(results.Item("UserName"), "UserName")
                collTemp.Add(results.Item("Domain"), "Domain")
                collTemp.Add(results.Item("DisplayDateCreated"), "DisplayDateCreated")
                collTemp.Add(results.Item("XmlInherited"), "XmlInherited")
                collTemp.Add(results.Item("XmlInheritedFrom"), "XmlInheritedFrom")
                collTemp.Add(results.Item("XmlConfiguration"), "XmlConfiguration")
                ' The edit row's status is kept under CurrentContentStatus before ContentStatus is
                ' replaced with the content record's status; the Remove must come before the Add
                ' or Add would fail on the existing key.
                collTemp.Add(collTemp.Item("ContentStatus"), "CurrentContentStatus")
                collTemp.Remove("ContentStatus")
                collTemp.Add(results.Item("ContentStatus"), "ContentStatus")
                ' GetEditContent adds PrivateContent from the edit query; the existence check
                ' keeps Remove from throwing if the key is absent.
                If (EkFunctions.DoesKeyExist(collTemp, "PrivateContent")) Then
                    collTemp.Remove("PrivateContent")
                End If
                collTemp.Add(results.Item("PrivateContent"), "PrivateContent")
                collTemp.Add(results.Item("ApprovalMethod"), "ApprovalMethod")
                collTemp.Add(results.Item("IsSearchable"), "IsSearchable")
                collTemp.Add(results.Item("ManualAliasID"), "ManualAliasID")
                ' GetEditContent always adds Published when a row was read, so this removal lets
                ' the content record's value replace it.
                If (EkFunctions.DoesKeyExist(collTemp, "Published")) Then
                    collTemp.Remove("Published")
                End If
                collTemp.Add(results.Item("Published"), "Published")
                ' Quicklink comes from GetEditContent's library filename and is replaced here.
                ' LockedContentLink is not set by GetEditContent, so its check simply guards the
                ' later Add.
                If (EkFunctions.DoesKeyExist(collTemp, "Quicklink")) Then
                    collTemp.Remove("Quicklink")
                End If
                If (EkFunctions.DoesKeyExist(collTemp, "LockedContentLink")) Then
                    collTemp.Remove("LockedContentLink")
                End If
                collTemp.Add(results.Item("Quicklink"), "Quicklink")
                ' ExternalTypeId is added only in this method; the preview variant leaves it out.
                collTemp.Add(results.Item("ExternalTypeId"), "ExternalTypeId")
                collTemp.Add(results.Item("LockedContentLink"), "LockedContentLink")
                results = Nothing
                results = New Collection

                ' Size limits are appended last so the editor can enforce maximum body and summary
                ' lengths.
                collTemp.Add(Me.GetMaxContentSize(EkEnumeration.MaxSize.content), "MaxContentSize")
                collTemp.Add(Me.GetMaxContentSize(EkEnumeration.MaxSize.Summary), "MaxSummarySize")
            End If
        Catch ex As Exception
            ' Any failure, including a duplicate-key error from Add, is passed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
            results = Nothing
        End Try
        Return collTemp
    End Function

    ''' <summary>
    ''' Get Content to update.
    ''' </summary>
    ''' <param name="Id">Content ID</param>
    ''' <returns>Collection of content properties</returns>
    ''' <remarks></remarks>
    Public Function GetContentToEditPreview(ByVal Id As Int64) As Collection
        Dim results As New Collection
        Dim collTemp As New Collection
        Try
            ' Same merge as GetContentToEdit, but the base values come from the preview read of
            ' the edit copy.
            collTemp = GetEditContentPreview(Id)
            If (collTemp.Count > 0) Then
                results = GetContentByID(Id, False, True, True)
                collTemp.Add(results.Item("UserName"), "UserName")
                collTemp.Add(results.Item("Domain"), "Domain")
                collTemp.Add(results.Item("DisplayDateCreated"), "DisplayDateCreated")
                collTemp.Add(results.Item("XmlInherited"), "XmlInherited")
                collTemp.Add(results.Item("XmlInheritedFrom"), "XmlInheritedFrom")
                collTemp.Add(results.Item("XmlConfiguration"), "XmlConfiguration")
                ' As in GetContentToEdit, the edit status moves to CurrentContentStatus before the
                ' content record's status takes the ContentStatus key.
                collTemp.Add(collTemp.Item("ContentStatus"), "CurrentContentStatus")
                collTemp.Remove("ContentStatus")
                collTemp.Add(results.Item("ContentStatus"), "ContentStatus")
                If (EkFunctions.DoesKeyExist(collTemp, "PrivateContent")) Then
                    collTemp.Remove("PrivateContent")
                End If
                collTemp.Add(results.Item("PrivateContent"), "PrivateContent")
                collTemp.Add(results.Item("ApprovalMethod"), "ApprovalMethod")
                collTemp.Add(results.Item("IsSearchable"), "IsSearchable")
                collTemp.Add(results.Item("ManualAliasID"), "ManualAliasID")
                If (EkFunctions.DoesKeyExist(collTemp, "Published")) Then
                    collTemp.Remove("Published")
                End If
                collTemp.Add(results.Item("Published"), "Published")
                If (EkFunctions.DoesKeyExist(collTemp, "Quicklink")) Then
                    collTemp.Remove("Quicklink")
                End If
                If (EkFunctions.DoesKeyExist(collTemp, "LockedContentLink")) Then
                    collTemp.Remove("LockedContentLink")
                End If
                collTemp.Add(results.Item("Quicklink"), "Quicklink")
                ' Unlike GetContentToEdit, no ExternalTypeId is added here.
                collTemp.Add(results.Item("LockedContentLink"), "LockedContentLink")
                results = Nothing
                results = New Collection

                collTemp.Add(Me.GetMaxContentSize(EkEnumeration.MaxSize.content), "MaxContentSize")
                collTemp.Add(Me.GetMaxContentSize(EkEnumeration.MaxSize.Summary), "MaxSummarySize")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            results = Nothing
        End Try
        Return collTemp
    End Function

    ''' <summary>
    ''' Gets content information for editing.
    ''' </summary>
    ''' <param name="id">content ID.</param>
    ''' <returns>Collection of content properties</returns>
    ''' <remarks></remarks>
    Public Overloads Function GetEditContent(ByVal Id As Int64) As Collection
        Dim result As New Collection
        Dim metadata As New Collection
        Dim sSql As String
        Dim ContentStr As String = ""
        Dim resultHTML As String = String.Empty
        Dim resultTeaser As String = String.Empty
        Dim multiSiteList As List(Of Jallavik.Cms.FolderDomainData) = Nothing

        Try
            ' An invalid language yields an empty collection, which both callers treat as "nothing
            ' to edit".
            If (Not EnsureValidLanguage()) Then
                Return result
            End If

            ' The edit copy supplies title, status, body, dates and editor fields; the content
            ' table supplies type, subtype, privacy, creation date and the published flag.
            sSql = "SELECT content.private_content,content_edit.content_id, content_edit.content_title, content_edit.content_status,content.content_type,content.content_subtype,content.flag_def_id, content_edit.last_edit_fname, content_edit.last_edit_lname, content_edit.last_edit_comment, content_edit.last_edit_date, content_edit.user_id, content_edit.folder_id, content_edit.go_live, content_edit.end_date, content_edit.end_date_action, content.date_created, content_edit.content_language, content_edit.image, "
            sSql = sSql & "content_edit.content_teaser, "
            sSql = sSql & "content_edit.content_html, "
            sSql = sSql & "content_edit.content_text, content_edit.manual_alias,content_edit.asset_id,content_edit.asset_version, content_edit.xml_config_id, content_edit.template_id "
            ' The null function turns a missing library filename into a single space. The folder
            ' columns supply domain names, folder name and path.
            sSql = sSql & "," + m_strNullFunction + "(l.filename,' ') filename,content_folder_tbl.staginghost_domain_name, content_folder_tbl.productionhost_domain_name, content.published, content_folder_tbl.folder_name, content_folder_tbl.folderPath  "
            sSql = sSql & " ,csat.content_view_count, csat.content_rating_average, csat.content_rating_count "
            sSql = sSql & "FROM content_folder_tbl,content_edit, content "
            ' Left join so content without a library row still returns a row.
            sSql = sSql & " left join library l on ((l.content_id = content.content_id and l.content_language=content.content_language)) "
            ' Statistics are left-joined as well, so view and rating columns may be null and are
            ' read through the ReadDb helpers.
            sSql = sSql & " LEFT JOIN dbo.vw_BA_CONTENT_SUMMARY_ALL_TIME csat ON csat.content_id = content.content_id AND csat.language_id = content.content_language "
            ' With ContentLanguage set to -1 no language is pinned; the edit row only has to match
            ' the content row's own language. Otherwise both tables are filtered to the requested
            ' language.
            If (m_RequestInfo.ContentLanguage <> -1) Then
                sSql = sSql & "WHERE content_edit.content_id = @content_id AND content_edit.content_language=@content_language AND content.content_id =@content_id AND content.content_language=@content_language"
            Else
                sSql = sSql & "WHERE content_edit.content_id = @content_id AND content.content_id =@content_id AND content.content_language = content_edit.content_language"
            End If
            ' The folder table is joined in the WHERE clause, so a content row whose folder_id has
            ' no folder row returns no result.
            sSql = sSql & " AND (content_folder_tbl.folder_id = content.folder_id)"

            Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                    cn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()

                        ' The multi-site list is loaded only on staging because only the staging
                        ' link-rewrite branch below uses it.
                        If (m_RequestInfo.IsStaging) Then
                            multiSiteList = GetMultiSiteList()
                        End If

                        ' Only the first row is read and any further rows are ignored; with no
                        ' row, result stays empty and no metadata is attached.
                        If (dr.Read) Then
                            result.Add(System.Convert.ToInt64(dr("content_id")), "ContentID")
                            result.Add(EkFunctions.ReadDbString(dr("content_title")), "ContentTitle")
                            result.Add(EkFunctions.ReadDbString(dr("content_status")), "ContentStatus")
                            result.Add(CInt(dr("content_type")), "ContentType")
                            result.Add(CType(CInt(dr("content_subtype")), EkEnumeration.CMSContentSubtype), "ContentSubType")
                            result.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFname")
                            result.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLname")
                            ' The same editor name columns are stored under both the Editor and
                            ' LastEditor keys for callers expecting either.
                            result.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "LastEditorFname")
                            result.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "LastEditorLname")
                            result.Add(EkFunctions.ReadDbString(dr("last_edit_comment")), "Comment")
                            result.Add(EkFunctions.ReadDbDate(dr("last_edit_date")), "LastEditDate")
                            ' Display dates are formatted with the valid content language and the
                            ' user's time zone; the raw date is kept under LastEditDate.
                            result.Add(EkFunctions.FormatDisplayDate(result.Item("LastEditDate"), Me.GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            'For GetEditReport()
                            result.Add(result.Item("LastEditDate"), "DateModified")
                            result.Add(result.Item("DisplayLastEditDate"), "DisplayDateModified")
                            ' end --- For GetEditReport()

                            If (IsDBNull(dr("user_id"))) Then
                                ' A null user_id is stored as an empty string rather than a
                                ' number, so readers of UserID may get either type.
                                result.Add("", "UserID")
                            Else
                                result.Add(System.Convert.ToInt64(dr("user_id")), "UserID")
                            End If
                            result.Add(System.Convert.ToInt64(dr("folder_id")), "FolderID")
                            result.Add(dr.Item("folder_name").ToString(), "FolderName")
                            result.Add(dr.Item("FolderPath").ToString(), "FolderPath")
                            result.Add(EkFunctions.ReadDbDate(dr("go_live")), "GoLive")
                            result.Add(EkFunctions.FormatDisplayDate(result.Item("GoLive"), Me.GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayGoLive")
                            result.Add(EkFunctions.ReadDbDate(dr("end_date")), "EndDate")
                            If (IsDBNull(dr("end_date_action"))) Then
                                ' A null end_date_action defaults to 1L.
                                result.Add(1L, "EndDateAction")
                            Else
                                result.Add(CLng(dr("end_date_action")), "EndDateAction")
                            End If

                            result.Add(EkFunctions.FormatDisplayDate(result.Item("EndDate"), Me.GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayEndDate")
                            result.Add(EkFunctions.ReadDbDate(dr("date_created")), "DateCreated")
                            result.Add(CInt(dr("content_language")), "ContentLanguage")
                            result.Add(EkFunctions.ReadDbString(dr("image")), "Image")
                            ' On staging, HTML and teaser are passed through ReplaceLinks when the
                            ' subtype is not 1 and the type is 1 through 4. For example, type 2
                            ' with subtype 0 is rewritten, while type 5 or subtype 1 is stored
                            ' raw.
                            If (m_RequestInfo.IsStaging AndAlso result.Item("ContentSubType") <> 1 AndAlso (result.Item("ContentType") = 1 OrElse result.Item("ContentType") = 2 OrElse result.Item("ContentType") = 3 OrElse result.Item("ContentType") = 4)) Then
                                resultHTML = EkFunctions.ReadDbString(dr("content_html"))
                                resultTeaser = EkFunctions.ReadDbString(dr("content_teaser"))
                                ' The values stored are whatever resultHTML and resultTeaser hold
                                ' after ReplaceLinks runs.
                                Me.ReplaceLinks(resultHTML, resultTeaser, multiSiteList)
                                result.Add(resultHTML, "ContentHtml")
                                result.Add(resultTeaser, "ContentTeaser")
                            Else
                                result.Add(EkFunctions.ReadDbString(dr("content_html")), "ContentHtml")
                                result.Add(EkFunctions.ReadDbString(dr("content_teaser")), "ContentTeaser")
                            End If

                            result.Add(EkFunctions.ReadDbString(dr("content_text")), "ContentText")
                            result.Add(EkFunctions.ReadDbString(dr("manual_alias")), "ManualAlias")
                            result.Add(EkFunctions.ReadDbWholeNumber(dr("private_content")), "PrivateContent")
                            result.Add(EkFunctions.ReadDbLongNumber(dr("flag_def_id"), 0L), "FlagDefId")

                            Dim bAssetContent As Boolean = False
                            ' ReadAssetFields copies the asset columns (including AssetID and
                            ' AssetVersion, used below) into result and signals through
                            ' bAssetContent whether this is asset content.
                            Me.ReadAssetFields(dr, result, bAssetContent)
                            ' The asset service is queried only with a valid context. Non-asset
                            ' content gets only an empty Icon, with no FileExtension or MimeType
                            ' keys.
                            If EkFunctions.IsContextValid AndAlso bAssetContent Then
                                Dim asm As New AssetManagement.AssetManagementService()
                                Dim info As Jallavik.ASM.AssetConfig.AssetFileInformation = asm.GetFileInformation(result.Item("AssetVersion"))
                                result.Add(info.FileExtension, "FileExtension")
                                result.Add(info.MimeType, "MimeType")
                                result.Add(info.ImageUrl, "Icon")
                                ' The stored HTML is the starting point; for Media content the
                                ' unmodified HTML is also kept as MediaText before the asset
                                ' viewer markup is appended.
                                ContentStr = result.Item("ContentHtml")
                                If result.Item("ContentType") = Jallavik.Cms.Common.EkEnumeration.CMSContentType.Media Then
                                    result.Add(ContentStr, "MediaText")
                                End If
                                ' A failure fetching the viewer markup is only logged as a
                                ' warning, so ContentHtml keeps the stored HTML without the
                                ' snippet.
                                Try
                                    ContentStr += asm.GetViewUI(result.Item("AssetID"), Jallavik.ASM.AssetConfig.InstanceType.Library, result.Item("AssetVersion"), Jallavik.ASM.AssetConfig.UIType.LibraryUI)
                                Catch ex As Exception
                                    'don't fail if DMS errors retrieving UI
                                    EkException.WriteToEventLog("Error reading DMS UI Snippet in GetEditContent: " & ex.Message, EventLogEntryType.Warning)
                                End Try
                                ' Collection has no in-place update, so the key is removed and
                                ' re-added to replace the HTML.
                                result.Remove("ContentHtml")
                                result.Add(ContentStr, "ContentHtml")
                            Else
                                result.Add("", "Icon")
                            End If

                            ' XmlConfigID and TemplateID keys exist only when their columns are
                            ' non-null, so callers must check for the key before reading it.
                            If (Not dr.IsDBNull(dr.GetOrdinal("xml_config_id"))) Then
                                result.Add(System.Convert.ToInt64(dr("xml_config_id")), "XmlConfigID")
                            End If
                            If (Not dr.IsDBNull(dr.GetOrdinal("template_id"))) Then
                                result.Add(System.Convert.ToInt64(dr("template_id")), "TemplateID")
                            End If
                            ' Statistics from the left-joined view fall back to the ReadDb
                            ' helpers' defaults when no statistics row exists.
                            result.Add(EkFunctions.ReadDbWholeNumber(dr("content_view_count")), "ContentViewCount")
                            result.Add(EkFunctions.ReadDbWholeNumber(dr("content_rating_count")), "ContentRatingCount")
                            result.Add(EkFunctions.ReadDbDecimal(dr("content_rating_average")), "ContentRatingAverage")
                            result.Add(EkFunctions.ReadDbString(dr("filename")), "Quicklink")
                            result.Add(EkFunctions.ReadDbString(dr("staginghost_domain_name")), "StagingDomain")
                            result.Add(EkFunctions.ReadDbString(dr("productionhost_domain_name")), "ProductionDomain")
                            ' A null published flag defaults to 1.
                            result.Add(EkFunctions.ReadDbWholeNumber(dr("published"), 1), "Published")
                        End If

                        ' Metadata is fetched only when a row was found, and it is stored as a
                        ' nested Collection under ContentMetadata.
                        If (result.Count > 0) Then
                            ' Get the metadata
                            metadata = Me.GetEditMetadata(Id)
                            result.Add(metadata, "ContentMetadata")
                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Errors from the query or the asset lookup go to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
        Return (result)
    End Function

#End Region

#End Region

End Class
