' Reads content records from the CMS database for the current request's language and returns them
' either as keyed collections or as single values. GetContentByID runs a stored procedure and
' copies the single row into a VB Collection under fixed keys. It then adds asset file details and
' viewer markup, the folder's PDF publishing flag from GetPdfHtmlActiveInfoByFolderId, the
' effective approval method and, on request, metadata and XML configuration. Each GetJust function
' runs one parameterized text query and returns a scalar. Every method reads m_RequestInfo, and
' all but GetPdfHtmlActiveInfoByFolderId return an empty or zero result when EnsureValidLanguage
' fails.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataAccess
Imports Jallavik.Cms.Extensions.DynamicParameters
Imports Jallavik.Cms.Instrumentation
Imports AssetManagement
Imports Jallavik.ASM.AssetConfig
Imports System.Web

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Consts = Jallavik.Cms.CommonApi.ContentApi.Consts

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"
    ''' <summary>
    ''' Holds the per-request settings that every method here reads: content and default language,
    ''' connection string, staging and work-area flags, and the user time zone. These methods read
    ''' it but never assign it, so it has to be populated before any of them is called.
    ''' </summary>
    Private m_RequestInfo As Jallavik.Cms.Common.EkRequestInformation

#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns a Collection keyed by names such as "ContentID", "ContentHtml" and "ApprovalMethod".
    ''' If the procedure returns no row, the collection stays empty and none of the later enrichment
    ''' runs, so callers can test Count to detect a missing item.
    ''' </summary>
    Public Function GetContentByID(ByVal Id As Long, ByVal GetMetadata As Boolean, ByVal GetXmlData As Boolean, Optional ByVal GetHtmlData As Boolean = True) As Collection
        Dim content As New Collection
        Dim dr As DbDataReader = Nothing
        Dim xmlData As Collection
        Dim metadata As New Collection
        Dim xmlConfig As Collection = Nothing
        Dim domainCollection As New Collection
        Dim xmlId As Long
        Dim configType As Integer
        Dim DMSCol As AssetManagementService = Nothing
        Dim assetContentType As Integer = 0
        Dim assetContentSubType As Integer = 0
        Dim multisiteList As List(Of FolderDomainData) = Nothing
        Try
            ' An invalid language returns the empty collection before any connection is opened.
            If Not (EnsureValidLanguage()) Then
                Return (content)
            End If
            Using connection As DbConnection = Me.GetDBConnection
                Using cmd As DbCommand = MyBase.GetInitializedDBCommand(connection)

                    connection.Open()
                    cmd.CommandText = "cms_GetContentByID"
                    cmd.CommandType = CommandType.StoredProcedure

                    ' The procedure receives both the preferred and the default language; the
                    ' language of the row actually read is stored separately under
                    ' "ContentLanguage".
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@ContentId", Id, DbType.Int64, 8))
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@PreferredLanguageId", m_RequestInfo.ContentLanguage, DbType.Int32, 4))
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@DefaultLanguageId", m_RequestInfo.DefaultContentLanguage, DbType.Int32, 4))

                    dr = cmd.ExecuteReader
                    ' Only the first row is consumed, and any further rows are ignored.
                    Dim readResult As Boolean = dr.Read

                    ' The multisite list is loaded only in staging mode, where ReplaceLinks uses
                    ' it below; otherwise it stays Nothing. It is loaded even when no row was
                    ' read.
                    If (m_RequestInfo.IsStaging) Then
                        multisiteList = Me.GetMultiSiteList
                    End If

                    If (readResult) Then
                        content.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                        content.Add(CInt(dr("content_language")), "ContentLanguage")
                        content.Add(EkFunctions.ReadDbString(dr("content_title")), "ContentTitle")
                        content.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFname")
                        content.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLname")
                        content.Add(EkFunctions.ReadDbString(dr("last_edit_comment")), "Comment")
                        content.Add(EkFunctions.ReadDbDate(dr("last_edit_date_date")), "LastEditDate")
                        ' Display dates are derived from the raw value that was just added,
                        ' formatted for the validated content language and the user's time zone.
                        content.Add(EkFunctions.FormatDisplayDate(content("LastEditDate"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                        content.Add(EkFunctions.ReadDbDate(dr("date_created_date")), "DateCreated")
                        content.Add(EkFunctions.FormatDisplayDate(content("DateCreated"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                        ' A null user_id is stored as an empty string rather than a number, so the
                        ' "UserID" entry can hold either type.
                        If IsDBNull(dr("user_id")) Then
                            content.Add("", "UserID")
                        Else
                            content.Add(Convert.ToInt64(dr("user_id")), "UserID")
                        End If
                        content.Add(Convert.ToInt64(dr("folder_id")), "FolderID")
                        content.Add(dr("folder_name").ToString(), "FolderName")
                        content.Add(EkFunctions.ReadDbString(dr("FolderPath")), "FolderPath")
                        content.Add(CInt(dr("inherit_permissions")), "Inherited")
                        content.Add(Convert.ToInt64(dr("inherit_permissions_from")), "InheritedFrom")
                        content.Add(EkFunctions.ReadDbString(dr("content_status")), "ContentStatus")
                        content.Add(EkFunctions.ReadDbWholeNumber(dr("private_content")), "PrivateContentFlag")
                        content.Add(EkFunctions.ReadDbWholeNumber(dr("private")), "PrivateContent")
                        content.Add(EkFunctions.ReadDbLongNumber(dr("flag_def_id"), 0), "FlagDefId")
                        content.Add(EkFunctions.ReadDbString(dr("published")), "Published")
                        content.Add(CInt(dr("folder_private_content")), "FolderPrivateContent")
                        ' Null approval methods default to 0. The effective "ApprovalMethod" is
                        ' picked between these two values after the row is read.
                        If IsDBNull(dr("content_approval_method")) Then
                            content.Add(0, "ContentApprovalMethod")
                        Else
                            content.Add(CInt(dr("content_approval_method")), "ContentApprovalMethod")
                        End If
                        If IsDBNull(dr("folder_approval_method")) Then
                            content.Add(0, "FolderApprovalMethod")
                        Else
                            content.Add(CInt(dr("folder_approval_method")), "FolderApprovalMethod")
                        End If
                        ' Type and subtype are kept in locals because they decide whether the
                        ' staging link rewrite runs further down.
                        assetContentType = CInt(dr("content_type"))
                        assetContentSubType = CInt(dr("content_subtype"))
                        content.Add(assetContentType, "ContentType")
                        content.Add(CType(assetContentSubType, EkEnumeration.CMSContentSubtype), "ContentSubType")

                        content.Add(EkFunctions.ReadDbLongNumber(dr("externalcontenttypeid"), 0), "ExternalTypeId")

                        If IsDBNull(dr("searchable")) Then
                            content.Add(0, "IsSearchable")
                        Else
                            content.Add(CInt(dr("searchable")), "IsSearchable")
                        End If
                        content.Add(CInt(dr("inherit_xml")), "XmlInherited")
                        content.Add(Convert.ToInt64(dr("inherit_xml_from")), "XmlInheritedFrom")
                        content.Add(EkFunctions.ReadDbLongNumber(dr("template_id"), 0), "MultiTemplateID")
                        content.Add(EkFunctions.ReadDbLongNumber(dr("xml_config_id"), 0), "MultiXmlID")
                        ' GoLive and EndDate are stored as Nothing when the column is null, and
                        ' that Nothing is still passed to the display formatter.
                        If Not IsDBNull(dr("go_live")) Then
                            content.Add(Convert.ToDateTime(dr("go_live")), "GoLive")
                        Else
                            content.Add(Nothing, "GoLive")
                        End If
                        content.Add(EkFunctions.FormatDisplayDate(content("GoLive"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")
                        If Not IsDBNull(dr("end_date")) Then
                            content.Add(Convert.ToDateTime(dr("end_date")), "EndDate")
                        Else
                            content.Add(Nothing, "EndDate")
                        End If
                        ' A null end_date_action defaults to 1, stored as a Long so both branches
                        ' add the same type.
                        If IsDBNull(dr("end_date_action")) Then
                            content.Add(1L, "EndDateAction")
                        Else
                            content.Add(CLng(dr("end_date_action")), "EndDateAction")
                        End If
                        content.Add(EkFunctions.FormatDisplayDate(content("EndDate"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate")

                        content.Add(EkFunctions.ReadDbString(dr("content_text")), "ContentText")
                        ' The alias keys are always added with placeholder values, so callers can
                        ' read them without first checking that they exist.
                        content.Add(0, "ManualAliasID")
                        content.Add(String.Empty, "ManualAlias")
                        content.Add(EkFunctions.ReadDbString(dr("filename")), "Quicklink")
                        content.Add(IIf(EkFunctions.ReadDbWholeNumber(dr("lock_content_link")) > 0, True, False), "LockedContentLink")
                        content.Add(EkFunctions.ReadDbString(dr("staginghost_domain_name")), "StagingDomain")
                        content.Add(EkFunctions.ReadDbString(dr("productionhost_domain_name")), "ProductionDomain")
                        ' In staging mode, for content types 1 through 4 with a subtype other than
                        ' 1, the HTML and teaser pass through ReplaceLinks with the multisite list
                        ' before being stored. In every other case they are stored as read.
                        If m_RequestInfo.IsStaging AndAlso (assetContentType = 1 OrElse assetContentType = 2 OrElse assetContentType = 3 OrElse assetContentType = 4) AndAlso assetContentSubType <> 1 Then
                            Dim html = EkFunctions.ReadDbString(dr("content_html"))
                            Dim teaser = EkFunctions.ReadDbString(dr("content_teaser"))
                            ReplaceLinks(html, teaser, multisiteList)
                            content.Add(html, "ContentHtml")
                            content.Add(teaser, "ContentTeaser")
                        Else
                            content.Add(EkFunctions.ReadDbString(dr("content_html")), "ContentHtml")
                            content.Add(EkFunctions.ReadDbString(dr("content_teaser")), "ContentTeaser")
                        End If
                        content.Add(EkFunctions.ReadDbString(dr("image")), "Image")
                        ' These four keys are added only when their column is non-null, so callers
                        ' must check for them first. "MultiTemplateID" and "MultiXmlID" above hold
                        ' the same ids with a default of 0 instead.
                        If Not (dr.IsDBNull(dr.GetOrdinal("xml_config_id"))) Then
                            content.Add(Convert.ToInt64(dr("xml_config_id")), "XmlConfigID")
                        End If
                        If Not (dr.IsDBNull(dr.GetOrdinal("template_id"))) Then
                            content.Add(Convert.ToInt64(dr("template_id")), "TemplateID")
                        End If
                        If Not (dr.IsDBNull(dr.GetOrdinal("user_name"))) Then
                            content.Add(dr("user_name"), "UserName")
                        End If
                        If Not (dr.IsDBNull(dr.GetOrdinal("user_domain"))) Then
                            content.Add(dr("user_domain"), "Domain")
                        End If
                        ' ReadAssetFields fills the asset keys and reports through
                        ' isAssetContentType whether the content is an asset. Content that is not
                        ' an asset gets an empty file extension and MIME type.
                        Dim isAssetContentType As Boolean = False
                        ReadAssetFields(dr, content, isAssetContentType)
                        If Not isAssetContentType Then
                            content.Add("", "FileExtension")
                            content.Add("", "MimeType")
                        ElseIf EkFunctions.IsContextValid() Then 'Need Request Cache
                            ' The asset service is created on first use and shared with the
                            ' viewer-markup step below. The Finally block drops it.
                            If IsNothing(DMSCol) Then DMSCol = New AssetManagementService()

                            Dim result As AssetFileInformation

                            result = DMSCol.GetFileInformation(content("AssetVersion"))
                            content.Add(result.FileExtension, "FileExtension")
                            content.Add(result.MimeType, "MimeType")
                        End If
                        Dim content_html As String = content.Item("ContentHtml")
                        ' For content type 104, the HTML as read, before any viewer markup is
                        ' appended, is also stored under "MediaText".
                        If content.Item("ContentType") = 104 Then
                            content.Add(content_html, "MediaText")
                        End If

                        If EkFunctions.IsContextValid() Then 'Need Request Cache
                            If isAssetContentType Then
                                If IsNothing(DMSCol) Then DMSCol = New AssetManagementService()
                                content_html = content.Item("ContentHtml")
                                Try
                                    ' A published asset outside work-area mode gets the static
                                    ' published viewer. Otherwise the preview of the exact history
                                    ' version is tried, and if that throws, the static published
                                    ' view is used instead. And does not short-circuit, so both
                                    ' operands are always evaluated.
                                    If EkAssetMgtData.IsPublishedFromCollection(content) And m_RequestInfo.WorkAreaOperationMode = False Then
                                        content_html = content_html & DMSCol.GetViewUI(content("AssetID"), InstanceType.PUBLISHED, String.Empty, UIType.STATIC)
                                    Else
                                        Try
                                            content_html = content_html & DMSCol.GetViewUI(content("AssetID"), InstanceType.HISTORY, content("AssetVersion"), UIType.PREVIEW)
                                        Catch historyException As Exception
                                            content_html = content_html & DMSCol.GetViewUI(content("AssetID"), InstanceType.PUBLISHED, String.Empty, UIType.STATIC)
                                        End Try
                                    End If
                                    ' A Collection item cannot be replaced in place, so the key is
                                    ' removed and then re-added with the markup appended.
                                    content.Remove("ContentHtml")
                                    content.Add(content_html, "ContentHtml")
                                Catch ex As Exception
                                    ' Any failure while building the viewer markup is only logged
                                    ' as a warning. The original "ContentHtml" stays in place and
                                    ' the content is still returned.
                                    EkException.WriteToEventLog("Error getting DMS UI snippet in GetContentByID: " & ex.Message, EventLogEntryType.Warning)
                                End Try
                            End If
                        End If
                    End If


                    ' This runs only when a row was read, because "FolderID" exists only then. The
                    ' PDF flag comes from the per-request cache when one is available.
                    If Not (IsNothing(content)) AndAlso EkFunctions.DoesKeyExist(content, "FolderID") Then
                        Dim ActiveInfo As Hashtable = Me.GetPdfHtmlActiveInfoByFolderId(content("FolderID"))
                        content.Add(ActiveInfo("PublishPdfActive"), "PublishPdfActive")
                        ActiveInfo = Nothing
                    End If

                    If content.Count <> 0 Then
                        ' If an advanced workflow instance is active, escalated and publishable,
                        ' ApprovalMethod is forced to 0. Otherwise it takes the folder's value
                        ' when Inherited is 1 and the content's own value in any other case. For
                        ' example, Inherited 1, FolderApprovalMethod 2 and ContentApprovalMethod 0
                        ' give 2. Because And does not short-circuit, both workflow checks always
                        ' run.
                        If (Me.IsAdvancedWorkflowInstanceActiveandEscalated(Id, m_RequestInfo.ContentLanguage, False) And Me.IsAdvancedWorkflowInstancePublishable(Id, m_RequestInfo.ContentLanguage)) Then
                            content.Add(0, "ApprovalMethod")
                        Else
                            If content.Item("Inherited") = 1 Then
                                content.Add(content.Item("FolderApprovalMethod"), "ApprovalMethod")
                            Else
                                content.Add(content.Item("ContentApprovalMethod"), "ApprovalMethod")
                            End If
                        End If
                    End If


                    ' get metadata

                    If content.Count > 0 Then
                        If GetMetadata Then
                            ' Metadata is fetched by a separate call only when requested, and it
                            ' is nested as a Collection under "ContentMetadata".
                            metadata = GetContentMetadata(Id)
                            content.Add(metadata, "ContentMetadata")
                        End If

                        ' Get XML data
                        If (GetXmlData) Then
                            ' A multi-template XML configuration is preferred. Only when none
                            ' comes back is the configuration loaded from the inherited source
                            ' (config type 1) or from the content itself (config type 2).
                            GetContentMultiTemplate(Id, xmlConfig, xmlData)
                            If (xmlConfig Is Nothing) Then
                                ' XmlInherited holds the inherit_xml integer, so any non-zero
                                ' value is treated as True here.
                                If (content.Item("XmlInherited")) Then
                                    'Use linked XML
                                    xmlId = content.Item("XmlInheritedFrom")
                                    configType = 1
                                Else
                                    'Use own XML
                                    xmlId = Id
                                    configType = 2
                                End If
                                xmlConfig = pGetXmlConfiguration(xmlId, configType)
                            End If
                            content.Add(xmlConfig, "XmlConfiguration")
                        End If
                    End If

                End Using
            End Using

        Catch ex As Exception
            ' Errors are handed to EkException.ThrowException. The Finally block still runs,
            ' closing the reader and dropping the asset service.
            EkException.ThrowException(ex)
        Finally
            ' The reader is declared outside the Using blocks, so it is closed here rather than
            ' disposed with the command.
            MyBase.CloseReader(dr)
            DMSCol = Nothing
        End Try
        Return content

    End Function

    ''' <summary>
    ''' Returns a Hashtable whose only key is "PublishPdfActive". The result is cached per request
    ''' under a folder-specific key, so repeated calls for the same folder within one request skip
    ''' both the site check and the query.
    ''' </summary>
    Public Function GetPdfHtmlActiveInfoByFolderId(ByVal Id As Long) As System.Collections.Hashtable

        Dim htResults As Hashtable = Nothing
        Dim blnInherited As Boolean = False
        Try
            If EkFunctions.IsContextValid() Then
                htResults = Cache.RequestCache(Of Hashtable).[Get]("urn:EkContentRW:GetPdfHtmlActiveInfoByFolderId:" & Id.ToString)

                If htResults IsNot Nothing Then
                    Return htResults
                End If
            End If

            ' When the site does not support PDF publishing, no query runs and the flag stays
            ' False.
            Dim site As New EkSiteRW(m_RequestInfo)
            If site.CanPublishPdfSupported Then
                ' The settings style_sheet value is split on commas. With at least two entries, a
                ' last entry equal to "pubpdfon", compared case-insensitively, sets the starting
                ' value of the flag. For example, "a.css,PubPdfOn" gives True, while a value with
                ' a single entry never does.
                Dim styleSheets As String() = Convert.ToString(MyBase.ExecSQLReturnValue("select style_sheet from settings", Nothing)).Split(",")
                If (styleSheets.Length >= 2) Then
                    Dim pdfstyleSheets As String = ""
                    pdfstyleSheets = styleSheets(styleSheets.Length - 1).ToLowerInvariant()
                    If (pdfstyleSheets = "pubpdfon") Then
                        blnInherited = True
                    End If
                End If

                'Get the Pdf option for the Parent Folder
                Dim sql As String = "select inherit_meta,inherit_meta_from from content_folder_tbl where folder_id=@folder_id"

                Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlCommand(sql, conn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = Id
                        conn.Open()
                        Using ds As SqlDataReader = cmd.ExecuteReader()
                            ' When the folder row exists, its inherit_meta bit replaces the
                            ' starting value, and a null inherit_meta forces False. When no row
                            ' exists, the value derived from the style sheet is kept.
                            If ds.HasRows Then
                                ds.Read()
                                If IsDBNull(ds("inherit_meta")) Then
                                    blnInherited = False
                                Else
                                    blnInherited = EkFunctions.GetBit(ds("inherit_meta"), 1)
                                End If
                                If Not IsDBNull(ds("inherit_meta_from")) Then
                                    EkFunctions.GetBit(ds("inherit_meta_from"), 1)
                                End If
                            End If
                        End Using
                    End Using
                End Using
            End If

            ' The result is built and cached only after every step above has succeeded.
            htResults = New Hashtable
            htResults.Add("PublishPdfActive", blnInherited)

            If EkFunctions.IsContextValid() Then
                Cache.RequestCache(Of Hashtable).Insert("urn:EkContentRW:GetPdfHtmlActiveInfoByFolderId:" & Id.ToString, htResults)
            End If

        Catch ex As Exception
            ' On any error, a result is still returned carrying whatever flag value had been
            ' reached so far. This result is not cached, so a later call in the same request tries
            ' again.
            htResults = New Hashtable
            htResults.Add("PublishPdfActive", blnInherited)
        End Try
        Return htResults

    End Function

    ''' <summary>
    ''' A language of -99 means none was passed, so the request's content language is used. A
    ''' language of -1 from either source skips the query and returns an empty string. For example,
    ''' a call with Id 5 and no language, while the request language is 2, reads the teaser of
    ''' content 5 in language 2.
    ''' </summary>
    Function GetJustTeaserByContentId(ByVal Id As Long, Optional ByVal intContentLanguage As Int32 = -99) As String
        Dim strSQL As String = ""
        Dim retValue As String = ""

        If Not (EnsureValidLanguage()) Then
            Return (retValue)
        End If

        strSQL = "SELECT content.content_teaser FROM content WHERE (content.content_id = @content_id AND content.content_language=@content_language)"

        If (intContentLanguage = -99) Then
            If m_RequestInfo.ContentLanguage <> -1 Then
                Using conn As New SqlConnection(m_RequestInfo.ConnectionString)

                    Using cmd As New SqlCommand(strSQL, conn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        conn.Open()
                        ' Convert.ToString turns both a missing row and a null teaser into an
                        ' empty string.
                        retValue = Convert.ToString(cmd.ExecuteScalar)
                    End Using
                End Using
            End If
        ElseIf intContentLanguage <> -1 Then
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)

                Using cmd As New SqlCommand(strSQL, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = intContentLanguage
                    conn.Open()
                    retValue = Convert.ToString(cmd.ExecuteScalar)
                End Using
            End Using
        End If


        Return (retValue)
    End Function

    ''' <summary>
    ''' Returns the value of one metadata type for the content in the request's language. It returns
    ''' an empty string when the language is invalid or -1, or when no value is found.
    ''' </summary>
    Function GetJustMetaDataByContIdMetaId(ByVal ContId As Long, ByVal MetaId As Long) As String
        Dim strSQL As String = ""
        Dim retValue As String = ""

        If Not (EnsureValidLanguage()) Then
            Return (retValue)
        End If


        strSQL = "SELECT content_meta_tbl.meta_value FROM content_meta_tbl "
        ' The WHERE clause is built only when the query is going to run. With language -1, no
        ' query is executed.
        If m_RequestInfo.ContentLanguage <> -1 Then
            strSQL = strSQL & "WHERE (content_meta_tbl.content_id = @content_id"
            strSQL = strSQL & " AND content_meta_tbl.content_language=@content_language"
            strSQL = strSQL & " AND content_meta_tbl.meta_type_id=@meta_type_id) "

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)

                Using cmd As New SqlCommand(strSQL, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContId
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = MetaId
                    conn.Open()
                    retValue = Convert.ToString(cmd.ExecuteScalar)
                End Using
            End Using
        End If

        Return (retValue)
    End Function

    ''' <summary>
    ''' Returns the folder id of the content in the request's language. It returns 0 when the
    ''' language is invalid or -1, or when no content row matches.
    ''' </summary>
    Function GetJustFolderIdByContentId(ByVal Id As Long) As Long
        Dim strSQL As String = ""
        Dim retValue As Long = 0

        If Not (EnsureValidLanguage()) Then
            Return (retValue)
        End If

        strSQL = "SELECT content.folder_id FROM content "

        If m_RequestInfo.ContentLanguage <> -1 Then
            strSQL = strSQL & "WHERE (content.content_id = @content_id AND content.content_language=@content_language) "

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)

                Using cmd As New SqlCommand(strSQL, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    conn.Open()
                    ' ExecuteScalar yields Nothing when no row matches, and Convert.ToInt64 turns
                    ' that into 0.
                    retValue = Convert.ToInt64(cmd.ExecuteScalar)
                End Using
            End Using
        End If


        Return (retValue)
    End Function

#End Region

#Region "Private Methods"
#End Region

End Class
