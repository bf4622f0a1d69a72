' Creates a content item from a loosely keyed Collection and returns the new content id. When the
' call is not a batch process, it first creates, updates, copies or overwrites the item's asset
' through the asset management service and records the asset id and version back into the
' Collection. Media items then get generated XML stored as both their HTML and media text. Next,
' one of two paths runs: the `cms_AddContent` stored procedure inserts a new row, or, when
' `CopyReplace` is present, a direct UPDATE restamps existing rows for the overwritten asset. Both
' paths then assign flags and refresh the taxonomy entry, and only the insert path seeds default
' metadata values.
Imports Jallavik.Cms.Common
Imports System.Data
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO.EkDataReader
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Provider
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Workarea
Imports System.Data.SqlClient

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Version 2.0 methods"

    ''' <summary>
    ''' Works by reading and rewriting keys in `ContObj`, so the caller's Collection comes back
    ''' changed (for example `AssetID`, `AssetVersion`, `ContentHtml` and `MediaText`). Keys read
    ''' through `Item` without a `DoesKeyExist` check must be present, or Collection throws and the
    ''' catch block rethrows.
    ''' </summary>
    Public Function AddContentv2_0(ByVal ContObj As Collection) As Long
        Dim ContentId As Long
        Dim m As New Collection
        Dim MetadataTypeColl As New Collection
        Dim selectSQL As String = ""
        Dim IsSearchable As Integer
        Dim ContentStatus As String
        Dim MessageStatus As String
        ' Set by whichever asset branch runs. It is reused by the media step so the service is not
        ' asked for the asset's info a second time.
        Dim AssetDetails As Jallavik.ASM.AssetConfig.AssetData = Nothing
        ' May be replaced by the id that `CopyMultiple` returns, so later steps must use the value
        ' stored back into `ContObj`, not the caller's original id.
        Dim assetId As String 'New Asset Id
        Dim assetMgtSrvc As AssetManagement.AssetManagementService = Nothing
        Dim assetVersion As String
        Dim pathUri As String = ""

        Try
            ' default language and fallback
            With m_RequestInfo
                Dim langId As Integer
                ' A `LanguageID` that is present and parses as an integer overrides the request
                ' language before validation. A non-numeric value is ignored and the current
                ' request language stays.
                If (EkFunctions.DoesKeyExist(ContObj, "LanguageID") AndAlso Integer.TryParse(ContObj("LanguageID"), langId)) Then
                    .ContentLanguage = langId
                End If
                ' If the language is not valid, `Exit Function` returns the default Long value 0
                ' and writes nothing to the asset store or the database.
                If (Not EnsureValidLanguage()) Then
                    Exit Function
                End If


            End With
            ' A nonzero `ContentId` from the caller is kept. Zero asks the base class for an id
            ' from the `content` table. The stored procedure can still change the id later through
            ' its in/out parameter.
            If (CLng(ContObj("ContentId")) <> 0) Then
                ContentId = ContObj("ContentId")
            Else
                ContentId = MyBase.GetTableMaxID("content", 1)
            End If
            Dim orig_asset_filename As String
            If EkFunctions.DoesKeyExist(ContObj, "AssetFilename") Then
                orig_asset_filename = CType(ContObj.Item("AssetFilename"), String)
            Else
                orig_asset_filename = ""
            End If
            If EkFunctions.DoesKeyExist(ContObj, "AssetID") Then
                assetId = ContObj.Item("AssetID")
            Else
                assetId = ""
            End If
            If (Not EkFunctions.DoesKeyExist(ContObj, "BatchProcess")) OrElse (Not CType(ContObj.Item("BatchProcess"), Boolean)) Then
                If EkFunctions.DoesKeyExist(ContObj, "AssetVersion") Then
                    ContObj.Remove("AssetVersion")
                End If
                assetVersion = ""
                If (orig_asset_filename.Length > 0) Then
                    ' Runs only when a filename was given, so that `ContentType` is settled before
                    ' `GetAssetSupertypeInfo` reads it below.
                    DetermineAssetSupertype(ContObj)
                End If

                If EkFunctions.IsContextValid Then
                    assetMgtSrvc = New AssetManagement.AssetManagementService
                    Dim assetinfo As AssetInfoData() = GetAssetSupertypeInfo(ContObj.Item("ContentType"))
                    ' An asset step happens when either a filename or an asset id is non-blank.
                    ' Exactly one of four branches runs, chosen in this order: `CopyReplace`, then
                    ' `DMSCopyAsset`, then `DontCreateAsset`, then a plain create.
                    If (orig_asset_filename.Trim.Length > 0 Or assetId.Trim.Length > 0) Then
                        If EkFunctions.DoesKeyExist(ContObj, "CopyReplace") Then
                            assetMgtSrvc.CopyReplace(Me.MakeAssetMetaData(CType(assetinfo(0), AssetSuperTypeData).PluginType, orig_asset_filename, assetId, m_RequestInfo.ContentLanguage, ContObj.Item("FolderID")), ContObj.Item("OrigAssetID"), EkEnumeration.assetPublishStatus.Overwrites)
                            AssetDetails = assetMgtSrvc.GetInfo(ContObj.Item("OrigAssetID"))
                            assetVersion = AssetDetails.Version
                            Dim contentTeaser = EkFunctions.GetDbString(ContObj.Item("ContentTeaser"), -1, True)
                            SetDocumentMetaData(ContObj.Item("OrigAssetID"), assetVersion, contentTeaser, ContObj.Item("FolderID"))
                            If EkFunctions.DoesKeyExist(ContObj, "AssetID") Then
                                ContObj.Remove("AssetID")
                            End If
                            ContObj.Add(ContObj.Item("OrigAssetID"), "AssetID")
                        ElseIf EkFunctions.DoesKeyExist(ContObj, "DMSCopyAsset") Then
                            ' Copies a single asset through the multi-copy call. The copy's new id
                            ' and version replace `AssetID`, so the content row links to the copy
                            ' and not to the source asset.
                            Dim assetIds(0) As String
                            Dim outputStruct(1) As Jallavik.ASM.AssetConfig.CopyMultipleResult
                            assetIds(0) = assetId
                            outputStruct = assetMgtSrvc.CopyMultiple(assetIds, EkEnumeration.assetPublishStatus.Overwrites)
                            If outputStruct.Length <> 0 Then
                                assetId = outputStruct(0).AssetID
                                assetVersion = outputStruct(0).Version
                                ContObj.Remove("AssetID")
                                ContObj.Add(assetId, "AssetID")
                                AssetDetails = assetMgtSrvc.GetInfo(assetId)
                                Dim contentTeaser = EkFunctions.GetDbString(ContObj.Item("ContentTeaser"), -1, True)
                                SetDocumentMetaData(assetId, assetVersion, contentTeaser, ContObj.Item("FolderID"))
                            End If
                        ElseIf EkFunctions.DoesKeyExist(ContObj, "DontCreateAsset") Then
                            ' Updates the existing asset in place instead of creating a new one,
                            ' then reads back its current version.
                            assetMgtSrvc.Update(Me.MakeAssetMetaData(CType(assetinfo(0), AssetSuperTypeData).PluginType, orig_asset_filename, assetId, m_RequestInfo.ContentLanguage, ContObj.Item("FolderID")), EkEnumeration.assetPublishStatus.Overwrites)
                            AssetDetails = assetMgtSrvc.GetInfo(assetId)
                            assetVersion = AssetDetails.Version
                            Dim contentTeaser = EkFunctions.GetDbString(ContObj.Item("ContentTeaser"), -1, True)
                            SetDocumentMetaData(assetId, assetVersion, contentTeaser, ContObj.Item("FolderID"))
                        Else
                            Dim _assetInfoData = CType(assetinfo(0), AssetSuperTypeData)
                            ' The Multimedia plugin type is passed to `Create` as "Unknown". Only
                            ' the value sent for creation changes here.
                            If _assetInfoData.PluginType = "Multimedia" Then
                                _assetInfoData.PluginType = "Unknown"
                            End If
                            If (assetMgtSrvc.Create(Me.MakeAssetMetaData(_assetInfoData.PluginType, orig_asset_filename, assetId, m_RequestInfo.ContentLanguage, ContObj.Item("FolderID")), EkEnumeration.assetPublishStatus.Overwrites)) Then
                                AssetDetails = assetMgtSrvc.GetInfo(assetId)
                                assetVersion = AssetDetails.Version
                                Dim contentTeaser = EkFunctions.GetDbString(ContObj.Item("ContentTeaser"), -1, True)
                                SetDocumentMetaData(assetId, assetVersion, contentTeaser, ContObj.Item("FolderID"))
                            End If
                        End If
                        ContObj.Add(assetVersion, "AssetVersion")
                    End If
                End If
            End If
            'If Media content then assign media data to content and write a xml template
            If EkFunctions.IsContextValid Then
                ' Content type 104 is handled as media here, whether or not the asset block above
                ' ran. When it was skipped (for example in batch mode), the asset info is looked
                ' up by the `AssetID` already in the Collection.
                If ContObj.Item("ContentType") = 104 Then
                    Dim _assetInfoData As New Common.AssetData

                    Dim _config As Jallavik.ASM.AssetConfig.AssetManagementConfig()
                    Dim mediaxml As String = ""
                    assetMgtSrvc = New AssetManagement.AssetManagementService
                    If AssetDetails Is Nothing Then
                        AssetDetails = assetMgtSrvc.GetInfo(ContObj.Item("AssetID"))
                    End If
                    _config = assetMgtSrvc.GetConfigData()
                    ' Only `Server_URL` entries matter. If several exist, the last one wins. If
                    ' none exists, `pathUri` starts as "".
                    For x As Integer = 0 To _config.Length - 1
                        If _config(x).ConfigType = Jallavik.ASM.AssetConfig.ConfigType.Server_URL Then pathUri = _config(x).ConfigData
                    Next
                    ' The URL is built by plain concatenation. For example, a server URL "S/",
                    ' storage "store" and version "2" give "S/store/2". Any separator needed
                    ' between the server URL and the storage must already be in the config value.
                    pathUri = pathUri & AssetDetails.Storage & "/" & AssetDetails.Version
                    _assetInfoData.MimeType = ContObj.Item("MimeType")
                    _assetInfoData.Id = ContObj.Item("AssetID")
                    _assetInfoData.FileExtension = ContObj.Item("FileExtension")
                    If EkFunctions.DoesKeyExist(ContObj, "ContentHtml") Then
                        mediaxml = Me.CreateMediaXML(_assetInfoData, ContObj.Item("FolderID"), pathUri, ContObj.Item("ContentHtml"))
                        ContObj.Remove("ContentHtml")
                    Else
                        mediaxml = Me.CreateMediaXML(_assetInfoData, ContObj.Item("FolderID"), pathUri, String.Empty)
                    End If
                    If EkFunctions.DoesKeyExist(ContObj, "MediaText") Then
                        ContObj.Remove("MediaText")
                    End If
                    ' The same generated XML goes into both `MediaText` and `ContentHtml`, so
                    ' `GetContentFromCollection` later reads the media XML as the body.
                    ContObj.Add(mediaxml, "MediaText")
                    ContObj.Add(mediaxml, "ContentHtml")
                End If
            End If
            ' Any value that converts to True marks the row as searchable (1). Anything else gives
            ' 0.
            If ContObj.Item("IsSearchable") Then
                IsSearchable = 1
            Else
                IsSearchable = 0
            End If
            ContentStatus = "O"
            MessageStatus = "0"
            ' Only content type 7 is stored with status "A" and published 1. Every other type
            ' starts with status "O" and published 0.
            If 7 = Convert.ToInt32(ContObj.Item("ContentType")) Then
                ContentStatus = "A"
                MessageStatus = "1"
            End If
            Dim fields As Collection

            Dim content_type As Long

            Dim hComment As New Hashtable

            Dim flagDefinitionId As Long = 0
            ' A positive `FlagDefId` is later applied as an explicit flag definition. Zero or a
            ' missing key falls back to the one-argument flag assignment.
            If EkFunctions.DoesKeyExist(ContObj, "FlagDefId") Then
                flagDefinitionId = ContObj.Item("FlagDefId")
            End If
            If Not EkFunctions.DoesKeyExist(ContObj, "CopyReplace") Then
                Dim _contentHTML As String = ""
                Dim _contentText As String = ""

                ' Fills `content_type`, `_contentHTML` and `_contentText` from the Collection.
                ' These become the type, html and text parameters below, so it must run before the
                ' command is built.
                Me.GetContentFromCollection(ContObj, content_type, _contentHTML, _contentText, True)
                Using conn As DbConnection = GetDBConnection()
                    Using cmd As DbCommand = MyBase.GetInitializedDBCommand(conn)
                        conn.Open()

                        cmd.CommandText = "cms_AddContent"
                        cmd.CommandType = CommandType.StoredProcedure

                        cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("content_id", ContentId, DbType.Int64, 8))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("alias_id", 0, DbType.Int64, 8))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_title", EkFunctions.GetDbString(ContObj.Item("ContentTitle"), -1, True), DbType.String, 200))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("last_edit_fname", EkFunctions.GetDbString(ContObj.Item("EditorFname"), -1, True), DbType.String, 50))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("last_edit_lname", EkFunctions.GetDbString(ContObj.Item("EditorLname"), -1, True), DbType.String, 50))
                        ' The size is taken from the raw comment length, so `Comment` must be
                        ' present even when it is empty.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("last_edit_comment", EkFunctions.GetDbString(ContObj.Item("Comment"), -1, True), DbType.String, ContObj.Item("Comment").ToString().Length))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_status", ContentStatus, DbType.String, 1))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_language", m_RequestInfo.ContentLanguage, DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("folder_id", ContObj.Item("FolderID"), DbType.Int64, 8))
                        ' `go_live`, `end_date` and `end_date_action` start as Nothing and are
                        ' filled in below only when the Collection supplies usable values.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("go_live", Nothing, DbType.DateTime, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("end_date", Nothing, DbType.DateTime, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("end_date_action", Nothing, DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherit_permissions", 1, DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherit_permissions_from", ContObj.Item("InheritedFrom"), DbType.Int64, 8))

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("private_content", 0, DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("published", CInt(MessageStatus), DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("user_id", CLng(ContObj.Item("UserID")), DbType.Int64, 8))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_teaser", "", DbType.String, 16000))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_subtype", 0, DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherit_xml", 1, DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherit_xml_from", CLng(ContObj.Item("XmlInheritedFrom")), DbType.Int64, 8))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("searchable", IsSearchable, DbType.Int32, 4))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_html", _contentHTML, DbType.String, _contentHTML.Length))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_text", _contentText, DbType.String, _contentText.Length))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("content_type", content_type, DbType.Int64, 8))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("asset_id", Nothing, DbType.String, 50))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("asset_version", Nothing, DbType.String, 50))
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("image", EkFunctions.GetDbString(ContObj.Item("Image"), -1, True), DbType.String, 550))
                        If EkFunctions.DoesKeyExist(ContObj, "ExternalTypeId") Then
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("externalcontenttypeid", CLng(ContObj.Item("ExternalTypeId")), DbType.Int64, 8))
                        End If

                        ' A request language of -1 is stored as the site's default content
                        ' language.
                        If ((m_RequestInfo.ContentLanguage = -1)) Then
                            cmd.Parameters("content_language").Value = m_RequestInfo.DefaultContentLanguage
                        End If
                        ' Under Visual Basic comparison rules an empty value equals Nothing, so a
                        ' blank `GoLive` or `EndDate` leaves the parameter at its Nothing default.
                        If (ContObj.Item("GoLive") <> Nothing) Then
                            cmd.Parameters("go_live").Value = EkFunctions.ReadDbDate(ContObj.Item("GoLive"))
                        End If
                        If (ContObj.Item("EndDate") <> Nothing) Then
                            cmd.Parameters("end_date").Value = EkFunctions.ReadDbDate(ContObj.Item("EndDate"))
                        End If
                        If EkFunctions.DoesKeyExist(ContObj, "EndDateAction") Then
                            ' `Len` is used as a truth test, so the action is applied only when
                            ' its text is non-empty. It must then convert to a number.
                            If Len(ContObj.Item("EndDateAction")) Then
                                cmd.Parameters("end_date_action").Value = CType(ContObj.Item("EndDateAction"), Long)
                            End If
                        End If
                        If (EkFunctions.DoesKeyExist(ContObj, "Inherited")) Then
                            cmd.Parameters("inherit_permissions").Value = ContObj.Item("Inherited")
                        End If
                        If (EkFunctions.DoesKeyExist(ContObj, "PrivateContent")) Then
                            cmd.Parameters("private_content").Value = ContObj.Item("PrivateContent")
                        End If

                        If EkFunctions.DoesKeyExist(ContObj, "ContentTeaser") Then
                            cmd.Parameters("content_teaser").Value = ContObj.Item("ContentTeaser").ToString
                            ' The parameter size is widened to the teaser's actual length,
                            ' overriding the 16000 set above.
                            cmd.Parameters("content_teaser").Size = Len(ContObj.Item("ContentTeaser"))
                        End If

                        If EkFunctions.DoesKeyExist(ContObj, "ContentSubType") Then
                            cmd.Parameters("content_subtype").Value = CType(ContObj.Item("ContentSubType"), Integer)
                        End If
                        ' These read the asset id and version as rewritten by the asset branches,
                        ' not necessarily the values the caller passed.
                        If EkFunctions.DoesKeyExist(ContObj, "AssetID") Then
                            cmd.Parameters("asset_id").Value = ContObj.Item("AssetID")
                        End If
                        If EkFunctions.DoesKeyExist(ContObj, "AssetVersion") Then
                            cmd.Parameters("asset_version").Value = ContObj.Item("AssetVersion")
                        End If

                        cmd.ExecuteNonQuery()
                        ContentId = CType(cmd.Parameters("content_id").Value, Long)
                    End Using
                End Using
            Else
                selectSQL = "UPDATE content SET last_edit_fname = @last_edit_fname, last_edit_lname = @last_edit_lname, last_edit_date = @last_edit_date, asset_version = @asset_version where asset_id = @asset_id"
                ' This path opens its own SQL Server connection from the request's connection
                ' string rather than the base class connection.
                Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using dbCommand As New SqlCommand(selectSQL, dbConnection)
                        dbCommand.CommandType = CommandType.Text
                        dbCommand.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar).Value = ContObj.Item("EditorFname")
                        dbCommand.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar).Value = ContObj.Item("EditorLname")
                        dbCommand.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = DateTime.UtcNow
                        dbCommand.Parameters.Add("@asset_version", SqlDbType.VarChar, 50).Value = ContObj.Item("AssetVersion")
                        dbCommand.Parameters.Add("@asset_id", SqlDbType.VarChar, 50).Value = ContObj.Item("AssetID")
                        dbConnection.Open()
                        dbCommand.ExecuteNonQuery()
                    End Using
                End Using
            End If

            ' Runs for both the insert and the CopyReplace paths, using whatever `ContentId` is
            ' current at this point.
            If flagDefinitionId > 0 Then
                AssignFlagToContent(ContentId, flagDefinitionId)
            Else
                AssignFlagToContent(ContentId)
            End If

            ' Content type 3333 takes its metadata types from the catalog definition for the
            ' folder and `MultiXmlID`. All other types use the general list from
            ' `GetMetadataTypes`.
            If (ContObj.Item("ContentType") = 3333) Then
                MetadataTypeColl = GetCatalogMetadataTypes(CType(ContObj.Item("FolderID"), Long), CType(ContObj.Item("MultiXmlID"), Long), "id")
            Else
                MetadataTypeColl = GetMetadataTypes("id", 0)
            End If
            If Not EkFunctions.DoesKeyExist(ContObj, "CopyReplace") Then
                Dim lDefaultMetadataLanguageId As Integer
                Dim metadataList As New List(Of ContentMetaData)
                Dim currentMetadata As ContentMetaData

                ' The default metadata language comes from the first metadata type (Collections
                ' are 1-based) when it has a non-empty `MetaLanguage`. Otherwise the site default
                ' content language is used, and an empty list also takes this fallback.
                If ((MetadataTypeColl.Count > 0) AndAlso (MetadataTypeColl(1)("MetaLanguage").ToString() <> "")) Then
                    lDefaultMetadataLanguageId = CType(MetadataTypeColl(1)("MetaLanguage"), Integer)
                Else
                    lDefaultMetadataLanguageId = m_RequestInfo.DefaultContentLanguage
                End If

                ' Each metadata type becomes one entry holding its type id and default value, so
                ' new content starts with every type's default.
                For Each fields In MetadataTypeColl
                    m = fields

                    currentMetadata = New ContentMetaData
                    currentMetadata.Id = CType(m.Item("MetaTypeID"), Long)
                    currentMetadata.DefaultValue = CType(m.Item("MetaDefault"), String)
                    metadataList.Add(currentMetadata)
                Next


                ' All default values are written in one call, with the metadata destination passed
                ' as enum value 0.
                Me.AddContentMetadata(ContentId, lDefaultMetadataLanguageId, metadataList.ToArray, CType(0, EkEnumeration.MetaDestination))
            End If

            ' Runs on both paths, linking the content id to its folder's taxonomy after the row
            ' exists.
            Me.UpdateTaxonomyItem(ContentId, Convert.ToInt64(ContObj.Item("FolderID")))

            Return (ContentId)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[EkContentRW>AddContentv2_0->ContentID=" & ContentId & " ]"))
        Finally
            m = Nothing
            MetadataTypeColl = Nothing
        End Try
    End Function

#End Region
End Class
