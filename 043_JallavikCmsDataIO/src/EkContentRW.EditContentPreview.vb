' Reads one content item into a Visual Basic Collection keyed by field names such as "ContentID"
' and "ContentHtml", for callers that show or edit that item. GetEditContentPreview reads the
' working copy from content_edit, joined with its content row, its folder and any library
' quicklink. GetChildContentByTitlev2_0 finds a content row by title inside one folder. Both
' methods check the request language first, run a parameterized query on
' m_RequestInfo.ConnectionString and copy only the first returned row. On a staging site they pass
' HTML and teaser through ReplaceLinks with the multi-site domain list. They then attach metadata,
' and the second method also attaches XML configuration.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Core
Imports Jallavik.Cms.Framework.Settings.DmsConfiguration
Imports Jallavik.Cms.Content
Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Output
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Data.SqlClient
Imports Jallavik.Cms.Framework.Settings.Display
Imports Jallavik.Cms.Interfaces.Permissions
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Public Interface"

    ''' <summary>
    ''' Returns the working-copy fields of content Id as a keyed Collection. The collection stays
    ''' empty, with no metadata attached, when the language check fails or no row matches.
    ''' Collection.Add raises on a duplicate key, so a key can be rewritten only by removing it
    ''' first, as the asset branch does for ContentHtml.
    ''' </summary>
    Public Function GetEditContentPreview(ByVal Id As Int64) As Collection
        Dim sqlStmt As String
        Dim collContentData As New Collection
        Dim collMeta As New Collection
        ' Collects the asset HTML with the asset view snippet appended. It replaces ContentHtml
        ' only on the asset path.
        Dim strAsmData As String = ""
        Dim contentHtmlBefore As String = String.Empty
        Dim contentTeaserBefore As String = String.Empty
        Dim siteDomains As List(Of FolderDomainData) = Nothing

#Region "Content Info"

        Try
            ' An invalid request language short-circuits before any connection is opened, and the
            ' caller gets an empty collection.
            If Not EnsureValidLanguage() Then
                Return collContentData
            End If
            ' Uses comma joins between folder, edit and content tables. The folder condition is
            ' appended last. The function named by m_strNullFunction turns a missing library
            ' filename into a single space.
            sqlStmt = "SELECT content.private_content,content_edit.content_id, content_edit.content_title, content_edit.content_status,content.content_type,content.content_subtype,content.flag_def_id, content_edit.last_edit_fname, content_edit.last_edit_lname, content_edit.last_edit_comment, content_edit.last_edit_date, content_edit.user_id, content_edit.folder_id, content_edit.go_live, content_edit.end_date, content_edit.end_date_action, content.date_created, content_edit.content_language, content_edit.image, "
            sqlStmt = sqlStmt & "content_edit.content_teaser, "
            sqlStmt = sqlStmt & "content_edit.content_html, "
            sqlStmt = sqlStmt & "content_edit.content_text, content_edit.manual_alias,content_edit.asset_id,content_edit.asset_version, content_edit.xml_config_id, content_edit.template_id "
            sqlStmt = sqlStmt & "," & m_strNullFunction & "(l.filename,' ') filename,content_folder_tbl.staginghost_domain_name, content_folder_tbl.productionhost_domain_name, content.published "
            sqlStmt = sqlStmt & "FROM content_folder_tbl,content_edit, content "
            ' The library join matches on both content id and content language. If several library
            ' rows match, only the first joined row is read below.
            sqlStmt = sqlStmt & " left join library l on ((l.content_id = content.content_id and l.content_language=content.content_language)) "

            ' With ContentLanguage -1 there is no language filter. The edit and content rows only
            ' have to share a language, so an item stored in several languages returns several
            ' rows and only the first is used.
            If m_RequestInfo.ContentLanguage <> -1 Then
                sqlStmt = sqlStmt & "WHERE content_edit.content_id = @content_id AND content_edit.content_language=@content_language AND content.content_id =@content_id AND content.content_language=@content_language"
            Else
                sqlStmt = sqlStmt & "WHERE content_edit.content_id = @content_id AND content.content_id =@content_id AND content.content_language = content_edit.content_language"
            End If
            sqlStmt = sqlStmt & " AND (content_folder_tbl.folder_id = content.folder_id)"
            Using connSql As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using commandSql As New SqlClient.SqlCommand(sqlStmt, connSql)
                    commandSql.CommandType = CommandType.Text
                    commandSql.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    ' This parameter is always added, but only the language-specific WHERE text
                    ' refers to it.
                    commandSql.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connSql.Open()

                    Using dr As SqlClient.SqlDataReader = commandSql.ExecuteReader
                        With dr
                            ' The domain list is loaded once, before reading, and only on staging.
                            ' Otherwise it stays Nothing, and it is only used under the same
                            ' IsStaging test.
                            If m_RequestInfo.IsStaging Then
                                siteDomains = GetMultiSiteList()
                            End If
                            ' Only the first row is copied. Any further rows are ignored.
                            If .Read Then
                                collContentData.Add(Convert.ToInt64(.Item("content_id")), "ContentID", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("content_title")), "ContentTitle", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("content_status")), "ContentStatus", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("content_type")), "ContentType", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("content_subtype")), "ContentSubType", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_fname")), "EditorFname", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_lname")), "EditorLname", Nothing, Nothing)
                                ' The last-edit names are stored again under a second pair of
                                ' keys, so callers using either the Editor or LastEditor keys see
                                ' the same values.
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_fname")), "LastEditorFname", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_lname")), "LastEditorLname", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_comment")), "Comment", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbDate(.Item("last_edit_date")), "LastEditDate", Nothing, Nothing)
                                ' Formats the already stored LastEditDate for display, using the
                                ' validated content language and the user's time zone. The display
                                ' value is derived from the stored value, not read from the row
                                ' again.
                                collContentData.Add(EkFunctions.FormatDisplayDate(collContentData("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate", Nothing, Nothing)
                                ' DateModified and DisplayDateModified are copies of the last-edit
                                ' values, not separate columns.
                                collContentData.Add(collContentData("LastEditDate"), "DateModified", Nothing, Nothing)
                                collContentData.Add(collContentData("DisplayLastEditDate"), "DisplayDateModified", Nothing, Nothing)
                                ' A null user_id is stored as an empty String, otherwise as Int64.
                                ' The UserID value therefore has a different type depending on the
                                ' row.
                                If (IsDBNull(.Item("user_id"))) Then
                                    collContentData.Add("", "UserID", Nothing, Nothing)
                                Else
                                    collContentData.Add(Convert.ToInt64(.Item("user_id")), "UserID", Nothing, Nothing)
                                End If
                                collContentData.Add(Convert.ToInt64(.Item("folder_id")), "FolderID", Nothing, Nothing)
                                ' GoLive and EndDate go through FormatDBDate, while the created
                                ' and last-edit dates use ReadDbDate.
                                collContentData.Add(EkFunctions.FormatDBDate(.Item("go_live")), "GoLive", Nothing, Nothing)
                                collContentData.Add(EkFunctions.FormatDisplayDate(collContentData("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive", Nothing, Nothing)
                                collContentData.Add(EkFunctions.FormatDBDate(.Item("end_date")), "EndDate", Nothing, Nothing)
                                ' A null end_date_action is stored as 1L, so EndDateAction is
                                ' always a Long.
                                If (IsDBNull(.Item("end_date_action"))) Then
                                    collContentData.Add(1L, "EndDateAction", Nothing, Nothing)
                                Else
                                    collContentData.Add(CLng(.Item("end_date_action")), "EndDateAction", Nothing, Nothing)
                                End If
                                collContentData.Add(EkFunctions.FormatDisplayDate(collContentData("EndDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbDate(.Item("date_created")), "DateCreated", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("content_language")), "ContentLanguage", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("image")), "Image", Nothing, Nothing)
                                'Open the linked content on staging site
                                If (m_RequestInfo.IsStaging AndAlso collContentData("ContentSubType") <> 1 AndAlso (collContentData("ContentType") = 1 OrElse collContentData("ContentType") = 2 OrElse collContentData("ContentType") = 3 OrElse collContentData("ContentType") = 4)) Then
                                    contentHtmlBefore = EkFunctions.ReadDbString(.Item("content_html"))
                                    contentTeaserBefore = EkFunctions.ReadDbString(.Item("content_teaser"))
                                    ReplaceLinks(contentHtmlBefore, contentTeaserBefore, siteDomains)
                                    collContentData.Add(contentHtmlBefore, "ContentHtml", Nothing, Nothing)
                                    collContentData.Add(contentTeaserBefore, "ContentTeaser", Nothing, Nothing)
                                Else
                                    collContentData.Add(EkFunctions.ReadDbString(.Item("content_html")), "ContentHtml", Nothing, Nothing)
                                    collContentData.Add(EkFunctions.ReadDbString(.Item("content_teaser")), "ContentTeaser", Nothing, Nothing)
                                End If

                                collContentData.Add(EkFunctions.ReadDbString(.Item("content_text")), "ContentText", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("manual_alias")), "ManualAlias", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbWholeNumber(.Item("private_content")), "PrivateContent", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbLongNumber(.Item("flag_def_id"), 0), "FlagDefId", Nothing, Nothing)

                                ' Populate Collection with asset data
                                Dim IsAssetDBNotNull As Boolean = False
                                ' ReadAssetFields adds the asset keys to the collection and sets
                                ' IsAssetDBNotNull. It must run before the block below, which
                                ' reads the AssetVersion and AssetID keys.
                                ReadAssetFields(dr, collContentData, IsAssetDBNotNull)

                                ' Asset details are looked up only with a valid context and asset
                                ' data present. Otherwise only an empty Icon is added, so
                                ' FileExtension and MimeType exist only on the asset path.
                                If (EkFunctions.IsContextValid() AndAlso (IsAssetDBNotNull <> False)) Then
                                    Dim amService As New AssetManagement.AssetManagementService()
                                    Dim assetInfo As Jallavik.ASM.AssetConfig.AssetFileInformation = amService.GetFileInformation(CStr(collContentData("AssetVersion")))
                                    collContentData.Add(assetInfo.FileExtension, "FileExtension", Nothing, Nothing)
                                    collContentData.Add(assetInfo.MimeType, "MimeType", Nothing, Nothing)
                                    collContentData.Add(assetInfo.ImageUrl, "Icon", Nothing, Nothing)
                                    ' Starts from ContentHtml as already stored, which on staging
                                    ' is the link-rewritten text.
                                    strAsmData = CStr(collContentData("ContentHtml"))

                                    ' For content type 104 the HTML is kept as MediaText before
                                    ' the view snippet is appended.
                                    If (collContentData("ContentType") = 104) Then
                                        collContentData.Add(strAsmData, "MediaText", Nothing, Nothing)
                                    End If

                                    ' If the view snippet cannot be fetched, a warning is logged
                                    ' and ContentHtml keeps the HTML without the snippet. The rest
                                    ' of the read continues.
                                    Try
                                        strAsmData = strAsmData & amService.GetViewUI(CStr(collContentData("AssetID")), Jallavik.ASM.AssetConfig.InstanceType.VERSION, CStr(collContentData("AssetVersion")), CType(1, Jallavik.ASM.AssetConfig.UIType))
                                    Catch ex As Exception
                                        EkException.WriteToEventLog("Error reading DMS UI Snippet in GetEditContent: " & ex.Message, EventLogEntryType.Warning)
                                    End Try

                                    ' The old entry is removed because Add with an existing key
                                    ' would raise. The new ContentHtml moves to the end of the
                                    ' collection's order.
                                    collContentData.Remove("ContentHtml")
                                    collContentData.Add(strAsmData, "ContentHtml", Nothing, Nothing)
                                Else
                                    collContentData.Add("", "Icon", Nothing, Nothing)
                                End If

                                ' XmlConfigID and TemplateID are added only when their columns are
                                ' not null. Callers must test for the key before reading it.
                                If Not .IsDBNull(.GetOrdinal("xml_config_id")) Then
                                    collContentData.Add(Convert.ToInt64(.Item("xml_config_id")), "XmlConfigID", Nothing, Nothing)
                                End If

                                If Not .IsDBNull(.GetOrdinal("template_id")) Then
                                    collContentData.Add(Convert.ToInt64(.Item("template_id")), "TemplateID", Nothing, Nothing)
                                End If
                                ' Quicklink is the library filename, or the single space produced
                                ' by the null function when no library row joined.
                                collContentData.Add(EkFunctions.ReadDbString(.Item("filename")), "Quicklink", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("staginghost_domain_name")), "StagingDomain", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("productionhost_domain_name")), "ProductionDomain", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbWholeNumber(.Item("published"), 1), "Published", Nothing, Nothing)
                            End If
                        End With

                        ' A non-empty collection means a row was read. Only then is the edit
                        ' version's metadata attached, as a nested Collection.
                        If collContentData.Count > 0 Then
                            collMeta = GetEditMetadata(Id)
                            collContentData.Add(collMeta, "ContentMetadata", Nothing, Nothing)
                        End If
                    End Using
                End Using
            End Using

#End Region

        Catch ex As Exception
            ' Every failure, including query and conversion errors, goes to
            ' EkException.ThrowException. The partly filled collection is returned only if that
            ' call returns.
            EkException.ThrowException(ex)
        End Try

        Return collContentData
    End Function



    ''' <summary>
    ''' This fetches all of the active content of the specified title in the specified folder 
    ''' </summary>
    ''' <param name="Title">is the content title to look for</param>
    ''' <param name="FolderID">is the folder ID to look in</param>
    ''' <returns>collection of content data.</returns>
    ''' <remarks></remarks>
    Public Function GetChildContentByTitlev2_0(ByVal Title As String, ByVal FolderID As Int64) As Collection

        ' Keys here differ from GetEditContentPreview's keys. Examples are ContentUserID and
        ' ContentFolderID instead of UserID and FolderID, so callers cannot treat the two results
        ' alike.
        Dim collContentData As New Collection
        Dim collContentMeta As New Collection
        Dim collXmlConfig As New Collection
        Dim sqlStmt As String
        Dim contentHtmlBefore As String = String.Empty
        Dim contentTeaserBefore As String = String.Empty
        Dim siteDomains As List(Of FolderDomainData) = Nothing
        Dim xmlConfigId As Long

        Dim xmlSource As Integer
        Try
            ' Same language gate as the preview method: an invalid language returns an empty
            ' collection without querying.
            If Not EnsureValidLanguage() Then
                Return collContentData
            End If
            ' Both dates are selected through GetDateRequest for the provider. The reader later
            ' looks up date_created_date and last_edit_date_date, which are the column names these
            ' expressions must yield.
            sqlStmt = "SELECT  content_id,content_type,content_subtype,content_title, content_status, content_language, " & EkFunctions.GetDateRequest("date_created", "", m_RequestInfo.ProviderInvariantName) & ", last_edit_lname, last_edit_fname, last_edit_comment, " & EkFunctions.GetDateRequest("last_edit_date", "", m_RequestInfo.ProviderInvariantName) & ", user_id, folder_id, inherit_permissions, inherit_permissions_from, private_content "
            sqlStmt = sqlStmt & ", inherit_xml, inherit_xml_from, image "
            sqlStmt = sqlStmt & ",content_teaser, "
            sqlStmt = sqlStmt & "content_html, "
            sqlStmt = sqlStmt & "content_text, alias_id "
            ' The parenthesis opened here is closed in both branches of the language test. A
            ' change to either branch must keep the closing ")".
            sqlStmt = sqlStmt & "FROM content WHERE (content_title=@content_title And folder_id = @folder_id"
            If m_RequestInfo.ContentLanguage <> -1 Then
                sqlStmt = sqlStmt & " AND content_language=@PreferredLanguageId)"
            Else
                sqlStmt = sqlStmt & ")"
            End If
            ' Rows of content_type 7 and 3 are excluded, with both values passed as parameters.
            sqlStmt = sqlStmt & " AND (NOT (content_type=@content_type)) AND (NOT (content_type=@archcontent_type)) "

            Using connSql As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using commandSql As New SqlClient.SqlCommand(sqlStmt, connSql)
                    commandSql.CommandType = CommandType.Text
                    ' The title is prepared through EkFunctions.GetDbString before it is bound as
                    ' NVarChar.
                    commandSql.Parameters.Add("@content_title", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(Title, -1, True)
                    commandSql.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                    commandSql.Parameters.Add("@content_type", SqlDbType.Int).Value = 7
                    commandSql.Parameters.Add("@archcontent_type", SqlDbType.Int).Value = 3
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        ' The language parameter is added only when the SQL text refers to it,
                        ' matching the test above.
                        commandSql.Parameters.Add(SqlDbParameter.SqlInParameter("@PreferredLanguageId", m_RequestInfo.ContentLanguage, DbType.Int32, 4))
                    End If
                    connSql.Open()
                    Using readerSql As SqlClient.SqlDataReader = commandSql.ExecuteReader
                        With readerSql
                            If m_RequestInfo.IsStaging Then ' If a Staging Site
                                siteDomains = GetMultiSiteList()
                            End If
                            ' If several active items share the title in the folder, only the
                            ' first row read is copied.
                            If .Read Then ' First Content Data
                                collContentData.Add(Convert.ToInt64(.Item("content_id")), "ContentID", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("content_title")), "ContentTitle", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("content_status")), "ContentStatus", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("content_language")), "ContentLanguage", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbDate(.Item("date_created_date")), "DateCreated", Nothing, Nothing)
                                collContentData.Add(EkFunctions.FormatDisplayDate(collContentData("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_lname")), "EditorLname", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_fname")), "EditorFname", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("last_edit_comment")), "Comment", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbDate(.Item("last_edit_date_date")), "LastEditDate", Nothing, Nothing)
                                collContentData.Add(EkFunctions.FormatDisplayDate(collContentData("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate", Nothing, Nothing)
                                ' As in the preview method, a null user_id becomes an empty String
                                ' rather than a number.
                                If (IsDBNull(.Item("user_id"))) Then
                                    collContentData.Add("", "ContentUserID", Nothing, Nothing)
                                Else
                                    collContentData.Add(Convert.ToInt64(.Item("user_id")), "ContentUserID", Nothing, Nothing)
                                End If
                                collContentData.Add(Convert.ToInt64(.Item("folder_id")), "ContentFolderID", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("inherit_permissions")), "Inherited", Nothing, Nothing)
                                collContentData.Add(Convert.ToInt64(.Item("inherit_permissions_from")), "InheritedFrom", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("private_content")), "PrivateContent", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("inherit_xml")), "XmlInherited", Nothing, Nothing)
                                collContentData.Add(Convert.ToInt64(.Item("inherit_xml_from")), "XmlInheritedFrom", Nothing, Nothing)
                                collContentData.Add(EkFunctions.ReadDbString(.Item("image")), "Image", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("content_type")), "ContentType", Nothing, Nothing)
                                collContentData.Add(CInt(.Item("content_subtype")), "ContentSubType", Nothing, Nothing)
                                'Open the linked content on staging site
                                If (m_RequestInfo.IsStaging AndAlso collContentData("ContentSubType") <> 1 AndAlso (collContentData("ContentType") = 1 OrElse collContentData("ContentType") = 2 OrElse collContentData("ContentType") = 3 OrElse collContentData("ContentType") = 4)) Then
                                    contentHtmlBefore = EkFunctions.ReadDbString(.Item("content_html"))
                                    contentTeaserBefore = EkFunctions.ReadDbString(.Item("content_teaser"))
                                    ReplaceLinks(contentHtmlBefore, contentTeaserBefore, siteDomains)
                                    collContentData.Add(contentHtmlBefore, "ContentHtml", Nothing, Nothing)
                                    collContentData.Add(contentTeaserBefore, "ContentTeaser", Nothing, Nothing)
                                Else
                                    collContentData.Add(EkFunctions.ReadDbString(.Item("content_html")), "ContentHtml", Nothing, Nothing)
                                    collContentData.Add(EkFunctions.ReadDbString(.Item("content_teaser")), "ContentTeaser", Nothing, Nothing)
                                End If

                                collContentData.Add(EkFunctions.ReadDbString(.Item("content_text")), "ContentText", Nothing, Nothing)
                                ' Only the alias id is read. ManualAlias is always stored as
                                ' String.Empty by this method.
                                collContentData.Add(EkFunctions.ReadDbLongNumber(.Item("alias_id"), 0), "ManualAliasID", Nothing, Nothing)
                                collContentData.Add(String.Empty, "ManualAlias", Nothing, Nothing)
                            End If
                        End With
                        ' Metadata comes from GetContentMetadata for the found ContentID. This is
                        ' a different source from the GetEditMetadata call in the preview method.
                        If collContentData.Count > 0 Then ' Now Content MetaData
                            collContentMeta = GetContentMetadata(CLng(collContentData("ContentID")))
                            collContentData.Add(collContentMeta, "ContentMetadata", Nothing, Nothing)
                            ' XmlInherited is an Integer used as a Boolean, so any nonzero value
                            ' counts as inherited. For example, XmlInherited 1 with
                            ' XmlInheritedFrom 42 calls pGetXmlConfiguration(42, 1). XmlInherited
                            ' 0 with ContentID 105 calls pGetXmlConfiguration(105, 2).
                            If collContentData("XmlInherited") Then
                                xmlConfigId = CLng(collContentData("XmlInheritedFrom"))
                                xmlSource = 1
                            Else
                                xmlConfigId = CLng(collContentData("ContentID"))
                                xmlSource = 2
                            End If
                            collXmlConfig = pGetXmlConfiguration(xmlConfigId, xmlSource)
                            collContentData.Add(collXmlConfig, "XmlConfiguration", Nothing, Nothing)
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' When no row matched, the result is an empty collection with no metadata or
        ' XmlConfiguration keys.
        Return collContentData
    End Function
#End Region

End Class
