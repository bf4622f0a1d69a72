' Handles the saved copies of content: it records a status change on content, finds the newest
' saved copy, reads a saved copy back, deletes saved copies, and inserts a new saved copy together
' with its metadata. Content moves between these methods as VB Collections keyed by names such as
' "ContentID", "ContentStatus" and "ContentHtml". SetContentState overlays update fields onto the
' current content and hands the merged collection to UpdateContent. InsertIntoSaveTbl writes a
' save row and then its metadata under the new save id, and GetSaveContentByID reads such a row
' and its metadata back into the same kind of collection. Exceptions go to
' EkException.ThrowException, except in DeleteSaveContent, which logs them and rethrows.
Imports Jallavik.Cms.Search
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms
Imports Jallavik.Cms.BusinessObjects.Content.EkContentCollection
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common.EkConstants
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.ContentApprovals
Imports Jallavik.Cms.ItemOrder
Imports Jallavik.Cms.Comments
Imports Jallavik.Cms.Content.EkImage
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Interfaces.Context
Imports System.Linq
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Meta
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Extensibility
Imports Jallavik.Cms.Settings
Imports Jallavik.ASM.AssetConfig
Imports Jallavik.Cms.API.Metadata
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Widget
Imports Jallavik.Cms.Metadata
Imports Jallavik.Cms.Events
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.DataIO.Settings
Imports Jallavik.Cms.Models.Redirect
Imports Jallavik.Cms.Languages.LanguageFallback
Imports Jallavik.Cms.Organization

Partial Public Class EkContentRW
    Inherits EkModuleRW
#Region "Members"
#End Region
#Region "Sets the content state."
    ''' <summary>
    ''' Builds the new state by loading the current content (or reusing BaseContent) and overlaying
    ''' selected keys from UpdateObj, then saves it through UpdateContent. When BaseContent is
    ''' Nothing, the loaded collection is written back to it, so the caller can pass it to later
    ''' calls. The method returns False on every path that reaches the end.
    ''' </summary>
    Public Function SetContentState(ByVal UpdateObj As Collection, Optional ByRef BaseContent As Collection = Nothing) As Boolean
        Dim vCont As New Collection

        Try
            ' The caller's collection is the object changed by the Remove/Add steps below, so the
            ' caller sees every overlay.
            If BaseContent IsNot Nothing Then
                vCont = BaseContent
            Else
                vCont = GetContentByID(CType(UpdateObj("ContentID"), Long), False, False, True)
                BaseContent = vCont
            End If

            Dim cStatus As String
            cStatus = Convert.ToString(UpdateObj("ContentStatus")).ToUpper()

            ' Asset handling runs only when MultiProcessed is False and the content has a
            ' non-blank AssetID. Status "O" checks the asset out; any other status goes to
            ' SetAssetState.
            If (MultiProcessed = False AndAlso EkFunctions.DoesKeyExist(vCont, "AssetID") AndAlso Convert.ToString(vCont("AssetID")).Trim().Length > 0) Then
                If (cStatus = "O") Then
                    Dim assetService As New AssetManagement.AssetManagementService
                    assetService.CheckOut(CType(vCont("AssetID"), String))
                Else
                    ' And does not short-circuit, so PublishPdfActive is read for every non-"O"
                    ' status and must exist in the content here. Example: status "a" with
                    ' PublishPdfActive True becomes "PDF" before SetAssetState.
                    If (cStatus = "A") And vCont("PublishPdfActive") Then
                        cStatus = "PDF"
                    End If

                    SetAssetState(CType(vCont("AssetID"), String), cStatus, CType(UpdateObj("ContentID"), Long), -1)
                End If
            End If

            ' Collection has no in-place update, so each override removes the key and adds it
            ' back. IsSearchable is replaced only when both collections carry it.
            If EkFunctions.DoesKeyExist(vCont, "IsSearchable") AndAlso EkFunctions.DoesKeyExist(UpdateObj, "IsSearchable") Then
                vCont.Remove("IsSearchable")
                vCont.Add(UpdateObj("IsSearchable"), "IsSearchable")
            End If

            ' Unlike the other overrides, there is no existence check, so the content collection
            ' must already hold ContentStatus or Remove throws.
            vCont.Remove("ContentStatus")
            vCont.Add(UpdateObj("ContentStatus"), "ContentStatus")

            ' The presence of IsDiscussionTopic alone forces Published to 1, whatever value the
            ' key holds.
            If EkFunctions.DoesKeyExist(UpdateObj, "IsDiscussionTopic") AndAlso EkFunctions.DoesKeyExist(vCont, "Published") Then
                vCont.Remove("Published")
                vCont.Add(1, "Published")
            End If

            ' The three editor keys are replaced together, so an update with a numeric UserID must
            ' also supply EditorFname and EditorLname.
            If (EkFunctions.IsNumeric(UpdateObj("UserID"))) Then
                vCont.Remove("UserID")
                vCont.Remove("EditorFname")
                vCont.Remove("EditorLname")
                vCont.Add(UpdateObj("UserID"), "UserID")
                vCont.Add(UpdateObj("EditorFname"), "EditorFname")
                vCont.Add(UpdateObj("EditorLname"), "EditorLname")
            End If

            ' For status "I", the LastEditDate comes from GetEditContent rather than from the base
            ' content, when that result has one.
            If cStatus = "I" Then
                Dim tCont As Collection = GetEditContent(CType(UpdateObj("ContentID"), Long))
                If EkFunctions.DoesKeyExist(tCont, "LastEditDate") Then
                    If EkFunctions.DoesKeyExist(vCont, "LastEditDate") Then
                        vCont.Remove("LastEditDate")
                    End If
                    vCont.Add(tCont("LastEditDate"), "LastEditDate")
                End If
                tCont = Nothing
            End If

            ' For asset content that has ContentHtml, types 104 and 1104 take MediaText as the
            ' HTML when it is non-empty, and every other asset type gets an empty ContentHtml.
            ' Example: type 104 with MediaText "" keeps its existing HTML. GetSaveContentByID
            ' stores MediaText for type 104 assets.
            If (EkFunctions.DoesKeyExist(vCont, "AssetID")) Then
                If Not (IsNothing(vCont("AssetID"))) AndAlso (vCont("AssetID") <> "") Then
                    If (EkFunctions.DoesKeyExist(vCont, "ContentHtml")) Then

                        If vCont("ContentType") = 104 OrElse vCont("ContentType") = 1104 Then

                            If EkFunctions.DoesKeyExist(vCont, "MediaText") AndAlso vCont("MediaText") <> "" Then
                                vCont.Remove("ContentHtml")
                                vCont.Add(vCont("MediaText"), "ContentHtml")
                            End If

                        Else

                            vCont.Remove("ContentHtml")
                            vCont.Add("", "ContentHtml")

                        End If

                    End If
                End If

            End If

            ' The merged collection is written only here; earlier steps change the collection in
            ' memory and touch the asset service.
            UpdateContent(vCont)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try


        Return False
    End Function
#End Region

#Region "Gets the max save_id for the content ID passed in."
    ''' <summary>
    ''' Returns the highest save_id for the content. It returns 0 when EnsureValidLanguage fails or
    ''' when no save rows match, because MAX then yields NULL and maxID keeps its initial 0.
    ''' Example: saves 3 and 7 give 7.
    ''' </summary>
    Public Function GetMaxSaveId(ByVal ContID As Long) As Long
        Dim maxID As Long = 0

        Try


            Dim sqlStmt As String

            If Not (EnsureValidLanguage()) Then
                Return 0
            End If

            sqlStmt = "SELECT MAX(save_id) AS maxID FROM save_tbl WHERE content_id = @content_id"
            ' A ContentLanguage of -1 leaves out the language filter, so saves in all languages
            ' count. The @content_language parameter is still added below, but the SQL text then
            ' does not refer to it.
            If (m_RequestInfo.ContentLanguage <> -1) Then
                sqlStmt += " AND content_language=@content_language"
            End If
            Using m_conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using m_cmd As SqlCommand = New SqlCommand(sqlStmt, m_conn)

                    m_cmd.CommandType = CommandType.Text

                    m_cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContID
                    m_cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                    m_conn.Open()

                    ' MAX without GROUP BY returns exactly one row, so the loop body runs once.
                    Using m_rdr As SqlDataReader = m_cmd.ExecuteReader()
                        maxID = 0
                        While m_rdr.Read()
                            If Not IsDBNull(m_rdr("maxID")) Then maxID = m_rdr("maxID")
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (maxID)
    End Function
#End Region

#Region "Retrieves content from the save table by save_id."
    ''' <summary>
    ''' Reads one save_tbl row, joined to its content row for type and subtype, into a keyed
    ''' Collection that also holds display dates and metadata. If no row matches, it returns an
    ''' empty collection.
    ''' </summary>
    Public Function GetSaveContentByID(ByVal SaveID As Long) As Collection
        Dim retObj As New Collection
        Dim metaObj As New Collection
        Dim strSql As String
        Dim html As String = ""
        Dim i As Integer
        Dim stagingHtml As String = String.Empty
        Dim customField As String = String.Empty
        Dim msList As List(Of FolderDomainData) = Nothing

        Try
            ' The date columns are read back below as last_edit_date_date, go_live_date and
            ' end_date_date, so the GetDateRequest expressions must produce those column names.
            strSql = "SELECT s.content_id, s.content_title, s.content_status, " _
                    & Common.EkFunctions.GetDateRequest("s.last_edit_date", "", m_RequestInfo.ProviderInvariantName) & ", s.content_language, s.last_edit_comment, s.folder_id, s.last_edit_lname,s.last_edit_fname, s.user_id, " _
                    & Common.EkFunctions.GetDateRequest("s.go_live", "", m_RequestInfo.ProviderInvariantName) & ", " _
                    & Common.EkFunctions.GetDateRequest("s.end_date", "", m_RequestInfo.ProviderInvariantName) & ", "
            strSql &= "s.end_date_action, s.manual_alias, s.image, s.content_html, "
            strSql &= "s.content_text, "
            strSql &= "s.content_teaser ,c.content_type,c.content_subtype,s.asset_id,s.asset_version, s.xml_config_id, s.template_id "
            ' The join also matches content_language, so type and subtype come from the content
            ' row in the same language as the save.
            strSql &= " FROM save_tbl s ,content c  WHERE save_id = @save_id AND s.content_id=c.content_id AND s.content_language=c.content_language"
            Using m_conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using m_cmd As SqlCommand = New SqlCommand(strSql, m_conn)
                    m_cmd.CommandType = CommandType.Text
                    m_cmd.Parameters.Add("@save_id", SqlDbType.BigInt).Value = SaveID
                    m_conn.Open()
                    Using m_rdr As SqlDataReader = m_cmd.ExecuteReader()
                        ' The multi-site list is fetched once, before reading, and only in
                        ' staging, where ReplaceLinks needs it.
                        If m_RequestInfo.IsStaging Then
                            msList = GetMultiSiteList()
                        End If
                        ' Collection keys must be unique, so a second matching row would make the
                        ' first Add throw. The method relies on save_id matching a single row.
                        Do While m_rdr.Read()
                            retObj.Add(Convert.ToInt64(m_rdr("content_id")), "ContentID")
                            retObj.Add(CType(m_rdr("content_type"), Integer), "ContentType")
                            retObj.Add(CType(m_rdr("content_subtype"), Integer), "ContentSubType")
                            retObj.Add(EkFunctions.ReadDbString(m_rdr("content_title")), "ContentTitle")
                            retObj.Add(EkFunctions.ReadDbString(m_rdr("content_status")), "ContentStatus")
                            retObj.Add(Common.EkFunctions.FormatDBDate(m_rdr("last_edit_date_date")), "LastEditDate")
                            ' The display form is built from the stored date, using the valid
                            ' content language and the requesting user's time zone.
                            retObj.Add(Common.EkFunctions.FormatDisplayDate(retObj("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            retObj.Add(CType(m_rdr("content_language"), Integer), "ContentLanguage")
                            retObj.Add(EkFunctions.ReadDbString(m_rdr("last_edit_comment")), "Comment")
                            retObj.Add(Convert.ToInt64(m_rdr("folder_id")), "FolderID")
                            retObj.Add(EkFunctions.ReadDbString(m_rdr("last_edit_lname")), "EditorLname")
                            retObj.Add(EkFunctions.ReadDbString(m_rdr("last_edit_fname")), "EditorFname")
                            ' A NULL user_id becomes an empty string instead of a number.
                            If IsDBNull(m_rdr("user_id")) Then
                                retObj.Add("", "UserID")
                            Else
                                retObj.Add(Convert.ToInt64(m_rdr("user_id")), "UserID")
                            End If
                            retObj.Add(EkFunctions.FormatDBDate(m_rdr("go_live_date")), "GoLive")
                            retObj.Add(EkFunctions.FormatDisplayDate(retObj("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")
                            ' A NULL end_date_action defaults to 1.
                            If IsDBNull(m_rdr("end_date_action")) Then
                                retObj.Add(1L, "EndDateAction")
                            Else
                                retObj.Add(CLng(m_rdr("end_date_action")), "EndDateAction")
                            End If
                            retObj.Add(m_rdr("manual_alias"), "ManualAlias")
                            retObj.Add(EkFunctions.FormatDBDate(m_rdr("end_date_date")), "EndDate")
                            retObj.Add(Common.EkFunctions.FormatDisplayDate(retObj("EndDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate")
                            retObj.Add(EkFunctions.ReadDbString(m_rdr("image")), "Image")
                            ' In staging, the HTML and teaser of content types 1 to 4 whose
                            ' subtype is not 1 go through ReplaceLinks with the multi-site list
                            ' before they are stored. All other rows store the raw columns.
                            If (m_RequestInfo.IsStaging AndAlso (retObj("ContentSubType") <> 1) AndAlso (retObj("ContentType") = 1 OrElse retObj("ContentType") = 2 OrElse retObj("ContentType") = 3 OrElse retObj("ContentType") = 4)) Then
                                stagingHtml = EkFunctions.ReadDbString(m_rdr("content_html"))
                                customField = EkFunctions.ReadDbString(m_rdr("content_teaser"))
                                ReplaceLinks(stagingHtml, customField, msList)
                                retObj.Add(stagingHtml, "ContentHtml")
                                retObj.Add(customField, "ContentTeaser")
                            Else
                                retObj.Add(EkFunctions.ReadDbString(m_rdr("content_html")), "ContentHtml")
                                retObj.Add(EkFunctions.ReadDbString(m_rdr("content_teaser")), "ContentTeaser")
                            End If
                            retObj.Add(EkFunctions.ReadDbString(m_rdr("content_text")), "ContentText")

                            ' XML config and template keys are added only for non-NULL columns, so
                            ' readers must check that the key exists.
                            If Not m_rdr.IsDBNull(m_rdr.GetOrdinal("xml_config_id")) Then
                                retObj.Add(Convert.ToInt64(m_rdr("xml_config_id")), "XmlConfidID")
                            End If
                            If Not m_rdr.IsDBNull(m_rdr.GetOrdinal("template_id")) Then
                                retObj.Add(Convert.ToInt64(m_rdr("template_id")), "TemplateID")
                            End If

                            ' ReadAssetFields adds the asset keys and sets handleAsAsset. When it
                            ' is True, the row's HTML is kept as MediaText for type 104, and the
                            ' asset service's full view markup for the stored AssetVersion is
                            ' appended to ContentHtml.
                            Dim handleAsAsset As Boolean = False
                            ReadAssetFields(m_rdr, retObj, handleAsAsset)
                            If (handleAsAsset) Then
                                html = CStr(retObj("ContentHtml"))
                                If (retObj("ContentType") = 104) Then
                                    retObj.Add(html, "MediaText")
                                End If
                                Dim m_AssetService As New AssetManagement.AssetManagementService
                                html &= m_AssetService.GetViewUI(CStr(retObj("AssetID")), InstanceType.Version, CStr(retObj("AssetVersion")), UIType.Full)
                                retObj.Remove("ContentHtml")
                                retObj.Add(html, "ContentHtml")
                            End If

                            ' Metadata is loaded by save id. Each metadata item collection,
                            ' indexed from 1, also gets this content's ID.
                            metaObj = GetSaveContentMetadata(SaveID)
                            For i = 1 To metaObj.Count
                                metaObj(i).Add(retObj("ContentID"), "ContentID")
                            Next
                            retObj.Add(metaObj, "ContentMetadata")
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (retObj)
    End Function
#End Region

#Region "Deletes saved data for a content."
    ''' <summary>
    ''' Runs the cms_Content_DeleteSave procedure for the content in the request's current language.
    ''' Given a transaction, it uses that transaction's connection and enlists in it. Otherwise it
    ''' opens its own connection from the request's connection string. It returns False when the
    ''' call completes.
    ''' </summary>
    Public Function DeleteSaveContent(ByVal ContID As Long, Optional ByVal txn As IDbTransaction = Nothing) As Boolean
        Dim local As Boolean = txn Is Nothing
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim cmd As System.Data.Common.DbCommand = Nothing
        Try
            cmd = Provider.CreateCommand()
            cmd.CommandText = "cms_Content_DeleteSave"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Clear()
            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("contentid", ContID, DbType.Int64, 8))
            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_RequestInfo.ContentLanguage, DbType.Int32, 4))
            If local Then
                cn = Provider.CreateConnection()
                cn.ConnectionString = m_RequestInfo.ConnectionString
                cmd.Connection = cn
                cn.Open()
            Else
                cmd.Connection = txn.Connection
                cmd.Transaction = txn
            End If
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' The exception is logged and then rethrown with Throw, which keeps the original stack
            ' trace for the caller.
            EkException.LogException(ex)
            Throw
        Finally
            ' Only a connection this method created is disposed; a transaction's connection stays
            ' open for its owner.
            If local AndAlso cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then
                cn.Dispose()
            End If
        End Try
        Return False

    End Function
#End Region

#Region "Inserts into save table and returns the save_id as an Integer."
    ''' <summary>
    ''' Inserts a save row under the id from GetTableMaxID and returns that id. The same id keys the
    ''' metadata written afterwards. ContentID, ContentTitle, ContentStatus, LastEditDate,
    ''' ContentLanguage, Comment, FolderID, EditorFname, EditorLname, UserID, GoLive, EndDate,
    ''' EndDateAction and Image are read without existence checks, so each must be present.
    ''' </summary>
    Public Function InsertIntoSaveTbl(ByVal ContObj As Collection) As Long
        Dim saveid As Long = 0
        Dim cmData As Collection = New Collection

        Try
            saveid = MyBase.GetTableMaxID("save_tbl", 1)
            ' Is a strong alias specified?
            EkFunctions.DoesKeyExist(ContObj, "ManualAlias")

            Using m_conn As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using m_cmd As SqlCommand = New SqlCommand("cms_InsertIntoSaveTbl", m_conn)
                    m_cmd.CommandType = CommandType.StoredProcedure
                    m_cmd.Parameters.Add("@save_id", System.Data.SqlDbType.BigInt).Value = saveid
                    m_cmd.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = CType(ContObj("ContentID"), Long)
                    m_cmd.Parameters.Add("@content_title", System.Data.SqlDbType.NVarChar, 200).Value = EkFunctions.GetDbString(CType(ContObj("ContentTitle"), String), -1, True)
                    ' The status is sent as a single character, matching the one-letter codes that
                    ' SetContentState compares.
                    m_cmd.Parameters.Add("@content_status", System.Data.SqlDbType.NVarChar, 1).Value = ContObj("ContentStatus")

                    m_cmd.Parameters.Add("@last_edit_date", System.Data.SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj("LastEditDate"))
                    m_cmd.Parameters.Add("@content_language", System.Data.SqlDbType.Int).Value = CType(ContObj("ContentLanguage"), Integer)
                    m_cmd.Parameters.Add("@last_edit_comment", System.Data.SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CType(ContObj("Comment"), String), -1, True)
                    m_cmd.Parameters.Add("@folder_id", System.Data.SqlDbType.BigInt).Value = CType(ContObj("FolderID"), Long)
                    m_cmd.Parameters.Add("@last_edit_fname", System.Data.SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CType(ContObj("EditorFname"), String), -1, True)
                    m_cmd.Parameters.Add("@last_edit_lname", System.Data.SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CType(ContObj("EditorLname"), String), -1, True)
                    m_cmd.Parameters.Add("@user_id", System.Data.SqlDbType.BigInt).Value = CType(ContObj("UserID"), Long)

                    ' The Object is compared with Nothing by VB's default-value rules, so both
                    ' Nothing and an empty string leave out @go_live. The same holds for @end_date
                    ' below.
                    If (ContObj("GoLive") <> Nothing) Then
                        m_cmd.Parameters.Add("@go_live", System.Data.SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj("GoLive"))
                    End If

                    If (ContObj("EndDate") <> Nothing) Then
                        m_cmd.Parameters.Add("@end_date", System.Data.SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj("EndDate"))
                    End If

                    ' Len used as a condition is True for any non-zero length. Example: "2" has
                    ' length 1 and is sent as 2, while an empty value leaves out @end_date_action.
                    If Len(ContObj("EndDateAction")) Then
                        m_cmd.Parameters.Add("@end_date_action", System.Data.SqlDbType.Int).Value = CType(ContObj("EndDateAction"), Integer)
                    End If

                    ' GetContentSqlInsertValues fills ht, and the HTML and text are taken from ht
                    ' rather than straight from ContObj.
                    Dim ht As New Hashtable
                    GetContentSqlInsertValues(ContObj, False, False, ht)
                    m_cmd.Parameters.Add("@content_html", System.Data.SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(CType(ht("content_html"), String), -1, False)
                    m_cmd.Parameters.Add("@content_text", System.Data.SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(CType(ht("content_text"), String), -1, False)
                    ' Optional keys become parameters only when present, so the procedure gets
                    ' nothing for absent ones.
                    If EkFunctions.DoesKeyExist(ContObj, "ContentTeaser") Then
                        m_cmd.Parameters.Add("@content_teaser", System.Data.SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(CType(ContObj("ContentTeaser"), String), -1, False)
                    End If

                    If EkFunctions.DoesKeyExist(ContObj, "AssetID") Then
                        m_cmd.Parameters.Add("@asset_id", System.Data.SqlDbType.NVarChar, 255).Value = ContObj("AssetID")
                    End If

                    If EkFunctions.DoesKeyExist(ContObj, "AssetVersion") Then
                        m_cmd.Parameters.Add("@asset_version", System.Data.SqlDbType.NVarChar, 255).Value = ContObj("AssetVersion")
                    End If

                    If EkFunctions.DoesKeyExist(ContObj, "XmlConfigID") Then
                        m_cmd.Parameters.Add("@xml_config_id", System.Data.SqlDbType.BigInt).Value = CType(ContObj("XmlConfigID"), Long)
                    End If

                    If EkFunctions.DoesKeyExist(ContObj, "TemplateID") Then
                        m_cmd.Parameters.Add("@template_id", System.Data.SqlDbType.BigInt).Value = CType(ContObj("TemplateID"), Long)
                    End If

                    m_cmd.Parameters.Add("@image", System.Data.SqlDbType.NVarChar, 550).Value = EkFunctions.GetDbString(CType(ContObj("Image"), String), -1, True)

                    m_conn.Open()
                    m_cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Metadata is written only after the row insert, against the new saveid with the Save
            ' destination. Each item must be a collection with MetaTypeID and MetaText, which
            ' become the entry's Id and DefaultValue.
            If EkFunctions.DoesKeyExist(ContObj, "ContentMetadata") Then
                Dim ll As List(Of Jallavik.Cms.ContentMetaData) = New List(Of Jallavik.Cms.ContentMetaData)
                Dim eo As Jallavik.Cms.ContentMetaData
                For Each cmData In ContObj("ContentMetadata")
                    eo = New Jallavik.Cms.ContentMetaData
                    eo.Id = CLng(cmData("MetaTypeID"))
                    eo.DefaultValue = EkFunctions.GetDbString(CType(cmData("MetaText"), String), -1, True)
                    ll.Add(eo)
                Next
                AddContentMetadata(saveid, 0, ll.ToArray, EkEnumeration.MetaDestination.Save)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cmData = Nothing
        End Try
        ' This is the id that GetSaveContentByID and GetSaveContentMetadata take to read the copy
        ' back.
        Return (saveid)
    End Function

#End Region

End Class
