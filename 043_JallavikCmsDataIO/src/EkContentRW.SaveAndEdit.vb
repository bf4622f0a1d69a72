' Saves edits to a content item by merging the caller's field values into the stored edit record,
' staging any linked asset, writing the edit row and a save-table row, and raising before/after
' update events around that work. SaveEditContent drives the flow: it loads current state with
' GetEditContent, swaps in the editable keys from the caller's collection, then calls
' UpdateEditContent (stored procedure plus metadata) followed by InsertIntoSaveTbl.
' UpdateSaveContent rewrites an existing save row, and two smaller routines each run one stored
' procedure. Each method hands its exceptions to EkException.ThrowException.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' ContObj is both input and output: the before and after event handlers may change title and
    ''' teaser, and those changes are written back into the same Collection, so the caller sees
    ''' them. The return statement yields False on every path that reaches it, so the result carries
    ''' no success information.
    ''' </summary>
    Public Function SaveEditContent(ByVal ContObj As Collection) As Boolean
        Dim EditContObj As New Collection

        Try

            ' ContentID must be present and convertible to Long; a missing key makes
            ' Collection.Item throw, which ends the save before any event fires.
            EditContObj = GetEditContent(CType(ContObj.Item("ContentID"), Long))

            ' Read once, before the loaded record is changed, so the same type decides both the
            ' before and the after blog-post events.
            Dim contentType = CType(EditContObj("ContentType"), Integer)

            '10 Get Events related to the Updating a Content
            Dim contentDataEditing As ContentData = ConvertCollectionToContentData(ContObj)
            ' Handlers receive a ContentData built from the caller's collection; whatever they
            ' change is copied back into ContObj by the next call.
            Me.OnBeforeUpdateContent(contentDataEditing)

            'note, this code perform the actual update in the collection to content data
            PopulateExistingCollectionFromContentData(ContObj, contentDataEditing)

            If contentType = 1 Then 'this is a blog post
                Me.OnBeforeUpdateBlogPost(contentDataEditing)
            End If

            'end 10
            ContObj.Remove("ContentTeaser")
            ContObj.Remove("ContentTitle")
            ContObj.Add(contentDataEditing.Teaser, "ContentTeaser")
            ContObj.Add(contentDataEditing.Title, "ContentTitle")
            ' Every editable field is stripped from the loaded record so the caller's values can
            ' be added back; Add with an existing key throws, so removal must come first. Each of
            ' these Removes also requires the loaded record to contain that key.
            EditContObj.Remove("ContentHtml")
            EditContObj.Remove("ContentTeaser")
            EditContObj.Remove("ContentText")
            EditContObj.Remove("ContentTitle")
            EditContObj.Remove("Comment")
            EditContObj.Remove("EditorFname")
            EditContObj.Remove("EditorLname")
            EditContObj.Remove("LastEditDate")
            EditContObj.Remove("FolderID")
            EditContObj.Remove("UserID")
            EditContObj.Remove("GoLive")
            EditContObj.Remove("EndDate")
            EditContObj.Remove("EndDateAction")
            EditContObj.Remove("ContentLanguage")
            EditContObj.Remove("ContentMetadata")
            EditContObj.Remove("Image")
            ' MediaText is cleared from the loaded record only for content type 104; for other
            ' types the loaded record keeps whatever it had for that key.
            If (EditContObj.Item("ContentType") = 104) Then
                EditContObj.Remove("MediaText")
            End If

            ' ContentHtml, ContentText, Comment, editor names, LastEditDate, FolderID, UserID,
            ' GoLive, EndDate, EndDateAction and ContentLanguage are required in ContObj, since
            ' Item throws on a missing key. Teaser, MediaText, metadata and image are copied only
            ' when present; the teaser check always passes here because the key was re-added
            ' above.
            EditContObj.Add(ContObj.Item("ContentHtml"), "ContentHtml")
            If EkFunctions.DoesKeyExist(ContObj, "ContentTeaser") = True Then
                EditContObj.Add(ContObj.Item("ContentTeaser"), "ContentTeaser")
            End If
            If EkFunctions.DoesKeyExist(ContObj, "MediaText") = True Then
                EditContObj.Add(ContObj.Item("MediaText"), "MediaText")
            End If
            EditContObj.Add(ContObj.Item("ContentText"), "ContentText")
            EditContObj.Add(ContObj.Item("ContentTitle"), "ContentTitle")
            EditContObj.Add(ContObj.Item("Comment"), "Comment")
            EditContObj.Add(ContObj.Item("EditorFname"), "EditorFname")
            EditContObj.Add(ContObj.Item("EditorLname"), "EditorLname")
            EditContObj.Add(ContObj.Item("LastEditDate"), "LastEditDate")
            EditContObj.Add(ContObj.Item("FolderID"), "FolderID")
            EditContObj.Add(ContObj.Item("UserID"), "UserID")
            EditContObj.Add(ContObj.Item("GoLive"), "GoLive")
            EditContObj.Add(ContObj.Item("EndDate"), "EndDate")
            EditContObj.Add(ContObj.Item("EndDateAction"), "EndDateAction")
            EditContObj.Add(ContObj.Item("ContentLanguage"), "ContentLanguage")
            If (EkFunctions.DoesKeyExist(ContObj, "ContentMetadata") = True) Then
                EditContObj.Add(ContObj.Item("ContentMetadata"), "ContentMetadata")
            End If
            If (EkFunctions.DoesKeyExist(ContObj, "Image") = True) Then
                EditContObj.Add(ContObj.Item("Image"), "Image")
            End If

            Dim idx As Integer = 0
            Dim s As String = ""
            ' For each asset key, the loaded value is replaced with the caller's value, or with an
            ' empty string when the caller has none, so afterwards every asset key exists exactly
            ' once in the edit record.
            For idx = 0 To Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys.Length - 1
                s = Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys(idx)
                If EkFunctions.DoesKeyExist(EditContObj, s) = True Then
                    EditContObj.Remove(s)
                End If
                If EkFunctions.DoesKeyExist(ContObj, s) = True Then
                    EditContObj.Add(ContObj.Item(s), s)
                Else
                    EditContObj.Add("", s)
                End If
            Next
            ' These reads rely on AssetFilename and AssetID being present in the edit record; Item
            ' throws otherwise.
            Dim AssetFileName As String = EditContObj.Item("AssetFilename")
            Dim AssetID As String = EditContObj.Item("AssetID")
            ' Any loaded version is dropped and only set again from the asset service below, so
            ' when there is no asset or the service reports no version, the record carries no
            ' AssetVersion and UpdateEditContent sends no @asset_version.
            If EkFunctions.DoesKeyExist(EditContObj, "AssetVersion") Then
                'if exists, we get from gimme
                EditContObj.Remove("AssetVersion")
            End If
            ' VB Or evaluates both sides, so both values are trimmed; a Nothing value would throw
            ' here. Example: AssetFilename "" and AssetID "a1" gives 0 > 0 Or 2 > 0, which is
            ' True, so the asset branch runs.
            If (AssetFileName.Trim.Length > 0 Or AssetID.Trim.Length > 0) Then
                Dim AssetMngtService As New AssetManagement.AssetManagementService
                Dim SiteRW As New EkSiteRW(m_RequestInfo)
                Dim aics2 As Jallavik.ASM.AssetConfig.AssetData
                ' Only the first entry of the returned array is used, cast to AssetSuperTypeData
                ' for its PluginType, so the array must be non-empty when a full update is made.
                Dim assetInfo As Jallavik.Cms.AssetInfoData() = SiteRW.GetAssetMgtInfo(False, EditContObj.Item("ContentType"))
                ' Three cases: FileChanged present and False only moves the existing revision to
                ' Staged; FileChanged True sends full asset metadata; FileChanged absent sends
                ' full metadata but ignores any error from the update.
                If EkFunctions.DoesKeyExist(ContObj, "FileChanged") Then
                    If (ContObj.Item("FileChanged") = False) Then
                        AssetMngtService.UpdateAssetRevision(AssetID, Jallavik.ASM.AssetConfig.AssetStatus.Staged, False)
                    Else
                        AssetMngtService.Update(Me.MakeAssetMetaData(CType(assetInfo(0), AssetSuperTypeData).PluginType, AssetFileName, AssetID, m_RequestInfo.ContentLanguage, CType(ContObj.Item("FolderID"), Long)), Jallavik.ASM.AssetConfig.AssetStatus.Staged)
                    End If
                Else
                    Try
                        AssetMngtService.Update(Me.MakeAssetMetaData(CType(assetInfo(0), AssetSuperTypeData).PluginType, AssetFileName, AssetID, m_RequestInfo.ContentLanguage, CType(ContObj.Item("FolderID"), Long)), Jallavik.ASM.AssetConfig.AssetStatus.Staged)
                    Catch
                    End Try
                End If
                ' Info is read back after the update so the version stored with the content
                ' matches what the asset service now holds; an empty version skips both the
                ' document metadata and the AssetVersion key.
                aics2 = AssetMngtService.GetInfo(AssetID)

                If Len(aics2.Version) > 0 Then
                    Me.SetDocumentMetaData(AssetID, aics2.Version, EkFunctions.GetDbString(ContObj.Item("ContentTeaser"), -1, True), ContObj.Item("FolderID"))
                    EditContObj.Add(aics2.Version, "AssetVersion")
                End If

            End If


            ' The edit row is written while ContentStatus still holds the loaded status; only
            ' afterwards is the status replaced with SaveContentStatus, so the save-table row gets
            ' the save status. Remove requires ContentStatus to be in the loaded record.
            UpdateEditContent(EditContObj)
            EditContObj.Remove("ContentStatus")
            EditContObj.Add(ContObj.Item("SaveContentStatus"), "ContentStatus")
            ' The return value of InsertIntoSaveTbl leads to no action.
            If (InsertIntoSaveTbl(EditContObj) <> 0) Then

            End If

            ' Rebuilt from ContObj, which by now holds the teaser and title chosen by the
            ' before-update handlers, so after-update handlers see the saved values and their
            ' changes are copied back for the caller.
            Dim contentDataEdited As ContentData = ConvertCollectionToContentData(ContObj)
            Me.OnAfterUpdateContent(contentDataEdited)

            'note, this code perform the actual update in the collection to content data
            PopulateExistingCollectionFromContentData(ContObj, contentDataEdited)

            If contentType = 1 Then 'this is a blog post
                Me.OnAfterUpdateBlogPost(contentDataEdited)
            End If

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            EditContObj = Nothing
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Writes the caller's values onto an existing save-table row chosen by SaveID through
    ''' cms_UpdateSaveContent. FolderID and SaveID must be present and convertible to Long. Returns
    ''' False whenever it returns normally.
    ''' </summary>
    Public Function UpdateSaveContent(ByVal ContObj As Collection) As Boolean
        Dim contentId As Long
        Dim retVal As Boolean

        Try

            contentId = CType(ContObj.Item("ContentID"), Long)
            Dim DataHash As New Hashtable
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_UpdateSaveContent", connection)

                    command.CommandType = CommandType.StoredProcedure

                    ' Parameter sizes bound the values: title is NVarChar 200, status is a single
                    ' character, and editor names are 50 each.
                    command.Parameters.Add("@content_title", SqlDbType.NVarChar, 200).Value = EkFunctions.GetDbString(ContObj.Item("ContentTitle"), -1, True)
                    command.Parameters.Add("@content_status", SqlDbType.NVarChar, 1).Value = EkFunctions.GetDbString(ContObj.Item("ContentStatus"), -1, True)
                    command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(ContObj.Item("EditorFname"), -1, True)
                    command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(ContObj.Item("EditorLname"), -1, True)
                    command.Parameters.Add("@last_edit_comment", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(ContObj.Item("Comment"), -1, True)
                    command.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj.Item("LastEditDate"))
                    ' GetContentSqlUpdate fills DataHash; only the html, text and teaser keys it
                    ' produced become parameters, with size -1 meaning nvarchar(max). Keys it did
                    ' not produce are simply not sent.
                    GetContentSqlUpdate(ContObj, False, True, True, True, False, DataHash)

                    If EkFunctions.DoesKeyExist(DataHash, "content_html") Then
                        command.Parameters.Add("@content_html", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(DataHash("content_html"), -1, False)
                    End If

                    If EkFunctions.DoesKeyExist(DataHash, "content_text") Then
                        command.Parameters.Add("@content_text", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(DataHash("content_text"), -1, False)
                    End If

                    If EkFunctions.DoesKeyExist(DataHash, "content_teaser") Then
                        command.Parameters.Add("@content_teaser", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(DataHash("content_teaser"), -1, False)
                    End If

                    ' A DBNull UserID falls back to the user of the current request.
                    If (IsDBNull(CType(ContObj.Item("UserID"), Object))) Then
                        command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = m_RequestInfo.UserId
                    Else
                        command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CType(ContObj.Item("UserID"), Long)
                    End If
                    ' VB compares an Object to Nothing as an empty value, so both Nothing and ""
                    ' skip the parameter. Example: GoLive "" sends no @go_live, while "2/1/2020"
                    ' is converted and sent.
                    If (ContObj.Item("GoLive") <> Nothing) Then
                        command.Parameters.Add("@go_live", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj.Item("GoLive"))
                    End If
                    If (ContObj.Item("EndDate") <> Nothing) Then
                        command.Parameters.Add("@end_date", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj.Item("EndDate"))
                    End If

                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "AssetID") Then
                        command.Parameters.Add("@asset_id", SqlDbType.NVarChar, 255).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(ContObj.Item("AssetID"), -1, True)
                    End If
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "AssetVersion") Then
                        command.Parameters.Add("@asset_version", SqlDbType.NVarChar, 255).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(ContObj.Item("AssetVersion"), -1, True)
                    End If

                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CType(ContObj.Item("FolderID"), Long)
                    command.Parameters.Add("@image", SqlDbType.NVarChar, 550).Value = EkFunctions.GetDbString(ContObj.Item("Image"), -1, True)
                    command.Parameters.Add("@save_id", SqlDbType.BigInt).Value = CType(ContObj.Item("SaveID"), Long)
                    connection.Open()
                    command.ExecuteNonQuery()

                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Runs sync_updatecontentasenumerable for one content id and language; it sends no other
    ''' parameters and returns no result.
    ''' </summary>
    Public Sub UpdateContentAsSyncEnumerable(ByVal contentId As Long, ByVal contentLanguage As Integer)
        Try
            Using connection As DbConnection = GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(connection, "sync_updatecontentasenumerable")
                    With dbCommand.Parameters
                        .Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("content_id", contentId, DbType.Int64, 8))
                        .Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("content_language", contentLanguage, DbType.Int32, 4))
                    End With
                    connection.Open()
                    dbCommand.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateContentDates(ByVal contentId As Long, ByVal createdDate As DateTime, ByVal modifiedDate As DateTime, ByVal languageId As Integer)
        Try
            Using connection As DbConnection = GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(connection, "cms_UpdateContentDates")
                    With dbCommand.Parameters
                        ' DateTime.MinValue means not supplied, and that parameter is left out.
                        ' Example: createdDate MinValue and modifiedDate set sends only
                        ' @modifieddate plus the id and language.
                        If createdDate > DateTime.MinValue Then
                            .Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@datecreated", createdDate, DbType.DateTime, 8))
                        End If
                        If modifiedDate > DateTime.MinValue Then
                            .Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@modifieddate", modifiedDate, DbType.DateTime, 8))
                        End If
                        .Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@contentId", contentId, DbType.Int64, 8))
                        .Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@content_language", languageId, DbType.Int32, 4))
                    End With
                    connection.Open()
                    dbCommand.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the merged edit record through cms_UpdateEditContent and then updates metadata when
    ''' the ContentMetadata key exists. Returns the metadata result, or False when there is no
    ''' metadata key. SaveEditContent calls it with the record it assembled.
    ''' </summary>
    Public Function UpdateEditContent(ByVal ContObj As Collection) As Boolean
        Dim ContentID As Long
        Dim retVal As Boolean = False

        Try

            ContentID = CType(ContObj.Item("ContentID"), Long)
            Dim DataHash As New Hashtable
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_UpdateEditContent", connection)

                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@content_title", SqlDbType.NVarChar, 200).Value = EkFunctions.GetDbString(ContObj.Item("ContentTitle"), -1, True)
                    command.Parameters.Add("@content_status", SqlDbType.NVarChar, 1).Value = EkFunctions.GetDbString(ContObj.Item("ContentStatus"), -1, True)
                    command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(ContObj.Item("EditorFname"), -1, True)
                    command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(ContObj.Item("EditorLname"), -1, True)
                    command.Parameters.Add("@last_edit_comment", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(ContObj.Item("Comment"), -1, True)
                    command.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj.Item("LastEditDate"))
                    GetContentSqlUpdate(ContObj, False, True, True, True, False, DataHash)

                    If EkFunctions.DoesKeyExist(DataHash, "content_html") Then
                        command.Parameters.Add("@content_html", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(DataHash("content_html"), -1, False)
                    End If

                    If EkFunctions.DoesKeyExist(DataHash, "content_text") Then
                        command.Parameters.Add("@content_text", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(DataHash("content_text"), -1, False)
                    End If

                    If EkFunctions.DoesKeyExist(DataHash, "content_teaser") Then
                        command.Parameters.Add("@content_teaser", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(DataHash("content_teaser"), -1, False)
                    End If

                    If (IsDBNull(CType(ContObj.Item("UserID"), Object))) Then
                        command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = m_RequestInfo.UserId
                    Else
                        command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CType(ContObj.Item("UserID"), Long)
                    End If
                    If (ContObj.Item("GoLive") <> Nothing) Then
                        command.Parameters.Add("@go_live", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj.Item("GoLive"))
                    End If
                    If (ContObj.Item("EndDate") <> Nothing) Then
                        command.Parameters.Add("@end_date", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj.Item("EndDate"))
                    End If
                    ' Len of Nothing or "" is 0, so an empty EndDateAction sends no parameter; any
                    ' other value is converted to Long and sent as Int.
                    If (Len(ContObj.Item("EndDateAction")) <> 0) Then
                        command.Parameters.Add("@end_date_action", SqlDbType.Int).Value = CType(ContObj.Item("EndDateAction"), Long)
                    End If
                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CType(ContObj.Item("FolderID"), Long)
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "AssetID") Then
                        command.Parameters.Add("@asset_id", SqlDbType.NVarChar, 255).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(ContObj.Item("AssetID"), -1, True)
                    End If
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "AssetVersion") Then
                        command.Parameters.Add("@asset_version", SqlDbType.NVarChar, 255).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(ContObj.Item("AssetVersion"), -1, True)
                    End If

                    ' Xml config and template ids are optional and sent only when their keys are
                    ' present.
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "XmlConfigID") Then
                        command.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = CType(ContObj.Item("XmlConfigID"), Long)
                    End If

                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "TemplateID") Then
                        command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = CType(ContObj.Item("TemplateID"), Long)
                    End If

                    command.Parameters.Add("@image", SqlDbType.NVarChar, 550).Value = EkFunctions.GetDbString(ContObj.Item("Image"), -1, True)
                    command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                    ' The language is passed through GetValidLanguage before it is sent, rather
                    ' than sent as given.
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(CInt(ContObj.Item("ContentLanguage")))
                    connection.Open()
                    command.ExecuteNonQuery()

                End Using
            End Using
            ' Metadata is written in a separate call after the stored procedure has already run
            ' and the connection is closed.
            If EkFunctions.DoesKeyExist(ContObj, "ContentMetadata") Then
                retVal = UpdateEditMetadata(CType(ContObj.Item("ContentMetadata"), Collection))
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return retVal
    End Function

End Class
