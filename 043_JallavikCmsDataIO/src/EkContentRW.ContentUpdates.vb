' Saves edits to an existing content item and updates the records tied to it. UpdateContent reads
' field values from a keyed Collection and has GetContentSqlUpdate fill a hashtable with the
' content type and the text, HTML and teaser bodies. It then runs the cms_UpdateContent stored
' procedure, and after that updates metadata, private-content settings and taxonomy through calls
' that each open their own connection. The remaining members are smaller entry points that share
' the request context in m_RequestInfo: taxonomy, crawler indexing, the xml_index folder and the
' asset storage setting.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
    Inherits EkModuleRW


#Region "Private members"


#End Region


#Region "Public Methods [Update]"
    ' Update Existing Content
    ''' <summary>
    ''' Updates a specific content item
    ''' </summary>
    Public Function UpdateContent(ByVal ContObj As Collection) As Boolean
        Dim retData As Boolean
        Dim sql As Hashtable = Nothing
        Dim contType As Integer
        Dim html As String
        Dim teaser As String
        Dim content As String

        Dim EkSettings As New EkSiteRW(m_RequestInfo)
        Dim content_html As String = String.Empty
        Dim content_teaser As String = String.Empty
        Dim subtype As Integer = 0
        Dim privateContent As Integer = 0
        Dim searchable As Object = DBNull.Value

        Try


            ' When the language check fails, the method returns at once with retData still at its
            ' default, and nothing is written.
            If Not EnsureValidLanguage() Then
                Return retData
            End If

            ' Collection lookups by key throw when the key is absent, so ContObj must carry
            ' ContentSubType and the other keys read below. Any such failure lands in the Catch at
            ' the end.
            subtype = CInt(ContObj("ContentSubType"))

            sql = New Hashtable
            ' The hashtable passed in is filled in place. The lines after this read its
            ' content_type, content_text, content_html and content_teaser entries.
            GetContentSqlUpdate(ContObj, True, True, True, True, False, sql)
            contType = CInt(sql("content_type"))
            content = CStr(sql("content_text"))
            ' On a staging request, for content types 1 through 4 and any subtype other than 1,
            ' the HTML and teaser go through ReadDbString and RevertLinks with the site list
            ' first. Every other case stores the hashtable values unchanged.
            If m_RequestInfo.IsStaging AndAlso (contType = 1 OrElse contType = 2 OrElse contType = 3 OrElse contType = 4) AndAlso subtype <> 1 Then
                content_html = EkFunctions.ReadDbString(sql("content_html"))
                content_teaser = EkFunctions.ReadDbString(sql("content_teaser"))
                EkFunctions.RevertLinks(content_html, content_teaser, EkSettings.GetMultiSiteList(True))
                html = content_html
                teaser = content_teaser
            Else
                html = CStr(sql("content_html"))
                teaser = CStr(sql("content_teaser"))
            End If


            ' PrivateContentFlag takes precedence. PrivateContent is read only when that key is
            ' missing, so one of the two must be present.
            If EkFunctions.DoesKeyExist(ContObj, "PrivateContentFlag") Then
                privateContent = CInt(ContObj("PrivateContentFlag"))
            Else
                privateContent = CInt(ContObj("PrivateContent"))
            End If
            ' A missing IsSearchable key, or a value of -1 or lower, leaves searchable as DBNull.
            ' For example, IsSearchable = -1 sends NULL for @searchable, while 0 or 1 is passed
            ' through as given.
            If EkFunctions.DoesKeyExist(ContObj, "IsSearchable") Then
                If CInt(ContObj("IsSearchable")) > -1 Then
                    searchable = ContObj("IsSearchable")
                End If
            End If

            ' The connection opens before the command is built and is closed by the Using block
            ' before the follow-up updates run.
            Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                cn.Open()

                Using cmd As SqlCommand = cn.CreateCommand
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "cms_UpdateContent"

                    '' Add parameters
                    cmd.Parameters.Add("@content_title", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ContObj("ContentTitle")), -1, True)
                    cmd.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ContObj("EditorFname")), -1, True)
                    cmd.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ContObj("EditorLname")), -1, True)
                    cmd.Parameters.Add("@last_edit_comment", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ContObj("Comment")), -1, True)
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = EkFunctions.DBNullableString(CStr(ContObj("UserID")))
                    cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = ContObj("FolderID")
                    cmd.Parameters.Add("@go_live", SqlDbType.DateTime).Value = EkFunctions.DBNullableString(CStr(ContObj("GoLive")))
                    cmd.Parameters.Add("@end_date", SqlDbType.DateTime).Value = EkFunctions.DBNullableString(CStr(ContObj("EndDate")))
                    cmd.Parameters.Add("@end_date_action", SqlDbType.Int).Value = EkFunctions.DBNullableString(CStr(CType(ContObj("EndDateAction"), Long)))
                    cmd.Parameters.Add("@inherit_permissions", SqlDbType.Int).Value = ContObj("Inherited")
                    cmd.Parameters.Add("@inherit_permissions_from", SqlDbType.BigInt).Value = ContObj("InheritedFrom")
                    cmd.Parameters.Add("@content_status", SqlDbType.NVarChar).Value = ContObj("ContentStatus")
                    cmd.Parameters.Add("@private_content", SqlDbType.Int).Value = privateContent
                    cmd.Parameters.Add("@searchable", SqlDbType.Int).Value = searchable
                    cmd.Parameters.Add("@content_type", SqlDbType.Int).Value = contType
                    ' A size of -1 declares these parameters as nvarchar(max), so long bodies are
                    ' not cut to a fixed length.
                    cmd.Parameters.Add("@content_html", SqlDbType.NVarChar, -1).Value = html
                    cmd.Parameters.Add("@content_text", SqlDbType.NVarChar, -1).Value = content
                    cmd.Parameters.Add("@content_teaser", SqlDbType.NVarChar, -1).Value = teaser
                    cmd.Parameters.Add("@published", SqlDbType.Int).Value = ContObj("Published")
                    cmd.Parameters.Add("@inherit_xml", SqlDbType.Int).Value = ContObj("XmlInherited")
                    cmd.Parameters.Add("@inherit_xml_from", SqlDbType.BigInt).Value = ContObj("XmlInheritedFrom")
                    cmd.Parameters.Add("@alias_Id", SqlDbType.BigInt).Value = 0
                    cmd.Parameters.Add("@asset_id", SqlDbType.VarChar).Value = ContObj("AssetID")
                    cmd.Parameters.Add("@asset_version", SqlDbType.VarChar).Value = ContObj("AssetVersion")
                    cmd.Parameters.Add("@image", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ContObj("Image")), -1, True)
                    ' The key is the content ID together with the request's current content
                    ' language, so only that language version of the item is updated.
                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CType(ContObj("ContentID"), Long)
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = EkFunctions.DBNullableString(CStr(ContObj("LastEditDate")))
                    cmd.Parameters.Add("@externalcontenttypeid", SqlDbType.BigInt).Value = CType(ContObj("ExternalTypeId"), Long)

                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Metadata is updated only when the caller supplies a ContentMetadata sub-collection;
            ' otherwise the stored metadata is left alone.
            If EkFunctions.DoesKeyExist(ContObj, "ContentMetadata") Then
                UpdateContentMetadata(CType(ContObj("ContentMetadata"), Collection))
            End If
            ' Update Security Folder Permissions
            UpdatePrivate(CLng(ContObj("ContentID")))
            ' Taxonomy is refreshed with the folder ID from ContObj, using the request's
            ' ForceApplyDefaultTaxonomy setting through the two-argument overload.
            UpdateTaxonomyItem(Convert.ToInt64(ContObj("ContentID")), Convert.ToInt64(ContObj("FolderID")))
            retData = False
        Catch ex As Exception
            ' Every failure is rethrown as a plain Exception whose message has the item's
            ' ContentID appended, so the log shows which item failed.
            Throw (New Exception(ex.Message & "[EkContentRW>UpdateContent->ContentID=" & ContObj("ContentID") & " ]"))
        End Try

        Return retData

    End Function 'UpdateContent
#End Region

    ''' <summary>
    ''' Convenience overload that takes the force-default-taxonomy choice from the current request.
    ''' </summary>
    Public Sub UpdateTaxonomyItem(contentId As Long, folderId As Long)
        UpdateTaxonomyItem(contentId, folderId, m_RequestInfo.ForceApplyDefaultTaxonomy)
    End Sub

    ''' <summary>
    ''' Runs cms_updatetaxonomyitemforcontent for one item in the request's language, recording the
    ''' request's user ID. Errors are passed to EkException.ThrowException.
    ''' </summary>
    Public Sub UpdateTaxonomyItem(contentId As Long, folderId As Long, forceApplyDefaultTaxonomy As Boolean)
        Try
            Using DBConn As DbConnection = GetDBConnection()
                Using DBCommand As DbCommand = GetDBCommand(DBConn, "cms_updatetaxonomyitemforcontent")
                    DBCommand.Parameters.Add(SqlDbParameter.SqlInParameter("contentid", contentId, DbType.Int64, 8))
                    DBCommand.Parameters.Add(SqlDbParameter.SqlInParameter("folderid", folderId, DbType.Int64, 8))
                    DBCommand.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_RequestInfo.ContentLanguage, DbType.Int32, 4))
                    DBCommand.Parameters.Add(SqlDbParameter.SqlInParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8))
                    DBCommand.Parameters.Add(SqlDbParameter.SqlInParameter("forceApplyDefaultTaxonomy", forceApplyDefaultTaxonomy, DbType.Boolean, 1))

                    'Execute
                    DBConn.Open()
                    DBCommand.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Converts the collection to a ContentData object and hands it to the crawler returned by
    ''' ObjectFactory.GetCrawler. No database write happens here.
    ''' </summary>
    Public Sub UpdateSearchable(ByVal ContObj As Collection)
        Dim my_contentdata As ContentData
        my_contentdata = ConvertCollectionToContentData(ContObj)
        Jallavik.Cms.ObjectFactory.GetCrawler().UpdateContent(my_contentdata)
    End Sub


    ''' <summary>
    ''' Moves an item's xml_index rows to FolderId only when that differs from the folder currently
    ''' stored for the item. For example, if content 42 is stored in folder 5 and FolderId is 7, its
    ''' rows are set to 7; if FolderId is 5, nothing is written.
    ''' </summary>
    Private Sub UpdateXmlIndex(ByVal ContentId As Long, ByVal FolderId As Long)
        Dim sSql As String = ""
        Dim FID As Long = 0

        Try
            FID = GetJustFolderIdByContentId(ContentId)

            If FolderId <> FID Then
                sSql = "UPDATE xml_index "
                sSql = sSql & " SET folder_id = @folder_id "
                sSql = sSql & " WHERE ( content_id = @content_id) "

                ' A content language of -1 drops the language filter, so the item's rows in every
                ' language are moved. The @content_language parameter is still added but is not
                ' referenced in that case.
                If m_RequestInfo.ContentLanguage <> -1 Then
                    sSql = sSql & " AND ( content_language = @content_language) "
                End If

                Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlCommand(sSql, cn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                        cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentId
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                        cn.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the ConfigData of the first asset-management config whose ConfigType is 0. It
    ''' returns Nothing when the context check fails or no config has that type.
    ''' </summary>
    Public Function GetAssetStorageLocation() As String
        If EkFunctions.IsContextValid() Then
            Dim AssetManager As New AssetManagement.AssetManagementService()
            Dim Configs As Jallavik.ASM.AssetConfig.AssetManagementConfig() = AssetManager.GetConfigData()

            For Each Config As Jallavik.ASM.AssetConfig.AssetManagementConfig In Configs
                If Config.ConfigType = 0 Then
                    Return Config.ConfigData
                End If
            Next

        End If

        Return Nothing

    End Function
End Class 'EkContentRW
