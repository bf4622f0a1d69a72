' Publishing and pending-state logic for content that has a live record and a staged edit record,
' each handled as a keyed Collection. PublishContent loads both, runs before-publish hooks on the
' staged data, merges staged fields into the live collection, writes it with UpdateContent, queues
' distribution work, records history, deletes the staged and saved records and then runs
' after-publish hooks; catalog entries get extra publish, unarchive and index steps.
' SetContentPending, SetSaveContentState and SetEditContentState rewrite status and editor fields
' on the live, saved or staged collection and write it back. The remaining methods each run one
' parameterized SQL statement. Keys are changed by Remove then Add because a VB Collection throws
' on adding a duplicate key and on removing a missing one.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports Jallavik.ASM.AssetConfig
Imports Jallavik.Cms
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Storage

Partial Public Class EkContentRW
    Inherits Jallavik.Cms.DataIO.EkModuleRW

    ''' <summary>
    ''' Read once at the start of PublishContent as the publishing user's id, which is appended to
    ''' the approver list stored with the history record.
    ''' </summary>
    Private m_iCallerId As Long

#Region "Publish"

    ''' <summary>
    '''  Publish Content that is previously checked into StagingServer 
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <param name="OriginalFolderID">Not tested.</param>
    ''' <param name="ContObj">Publish a previously checked out content.</param>
    ''' <remarks>C#:  PublishContent(long Id) to call without the faulted optional parameters.</remarks>
    Public Function PublishContent(ByVal Id As Long, Optional ByVal OriginalFolderID As Long = -1, Optional ByRef ContObj As Collection = Nothing) As Boolean
        Dim ContentObj03 As Collection = New Collection()
        Dim ContentObj02 As Collection = New Collection()
        Dim ApprovalUserList0 As String
        ' get the user id of the user who publishes the content
        Dim UserId1 As Long = m_iCallerId
        Try
            ' If Content Id passed then use the same else use Selected Id
            If Not IsNothing(ContObj) Then
                ContentObj02 = ContObj
            Else
                ContentObj02 = GetContentByID(Id, True, True, True)
                ContObj = ContentObj02
            End If

            'Get data from staging table
            ContentObj03 = GetEditContent(Id)

            Dim ecmData1 As Jallavik.Cms.ContentData = ConvertCollectionToContentData(ContentObj03)

            'get the folder
            Dim folderType As Integer = CInt(GetFolderType(CType(ContentObj02("FolderID"), Long)))
            ' Only the listed folder type values and blog folders get a before-publish hook. Any
            ' other folder type publishes without one.
            Select Case folderType
                Case Jallavik.Cms.Common.EkEnumeration.FolderType.Content, 2, 5, 6, 7, 8
                    OnBeforePublishContent(ecmData1)
                Case Jallavik.Cms.Common.EkEnumeration.FolderType.Blog
                    OnBeforePublishBlogPost(ecmData1)
            End Select

            ' Html and Title are re-added from ecmData1 after the hook has run, so the values it
            ' carries then are the ones copied into the live record below.
            PopulateExistingCollectionFromContentData(ContentObj03, ecmData1)
            ContentObj03.Remove("ContentHtml")
            ContentObj03.Remove("ContentTitle")

            ContentObj03.Add(ecmData1.Html, "ContentHtml")
            ContentObj03.Add(ecmData1.Title, "ContentTitle")

            ' The live HTML is kept before its key is removed. It is restored at the asset branch
            ' below for staged types 104 and 1104.
            Dim contentHtml0 As String = CType(ContentObj02("ContentHtml"), String)


            ' These Removes are unguarded, so the live collection must contain every one of these
            ' keys or Remove throws. The guarded keys below are optional.
            ContentObj02.Remove("ContentHtml")
            ContentObj02.Remove("ContentText")
            ContentObj02.Remove("ContentTitle")
            ContentObj02.Remove("Comment")
            ContentObj02.Remove("EditorFname")
            ContentObj02.Remove("EditorLname")
            ContentObj02.Remove("LastEditDate")
            ContentObj02.Remove("FolderID")
            ContentObj02.Remove("UserID")
            ContentObj02.Remove("GoLive")
            ContentObj02.Remove("EndDate")
            ContentObj02.Remove("ContentLanguage")
            ContentObj02.Remove("EndDateAction")
            ContentObj02.Remove("Published")
            ContentObj02.Remove("ContentMetadata")
            ContentObj02.Remove("ContentTeaser")
            ContentObj02.Remove("ManualAlias")

            ContentObj02.Remove("Image")
            'COMMERCE ADDED
            If (EkFunctions.DoesKeyExist(ContentObj02, "XmlConfigID")) Then
                ContentObj02.Remove("XmlConfigID")
            End If
            If (EkFunctions.DoesKeyExist(ContentObj02, "TemplateID")) Then
                ContentObj02.Remove("TemplateID")
            End If
            If (EkFunctions.DoesKeyExist(ContentObj02, "MediaText")) Then
                ContentObj02.Remove("MediaText")
            End If
            ContentObj02.Add(ContentObj03("ManualAlias"), "ManualAlias")

            ' Live type 104 takes both ContentHtml and MediaText from the staged MediaText.
            ' Otherwise, a staged record with a non-empty AssetID and a ContentHtml key either
            ' keeps the old live HTML (staged types 104 and 1104) or has its staged HTML blanked.
            ' Example: staged AssetID set and type 0 gives live ContentHtml "". With no AssetID,
            ' the staged HTML is copied unchanged.
            If ContentObj02("ContentType") = 104 Then
                ContentObj02.Add(ContentObj03("MediaText"), "ContentHtml")
                ContentObj02.Add(ContentObj03("MediaText"), "MediaText")
            Else
                If EkFunctions.DoesKeyExist(ContentObj03, "AssetID") Then
                    If Not IsNothing(ContentObj03("AssetID")) AndAlso ContentObj03("AssetID") <> "" AndAlso EkFunctions.DoesKeyExist(ContentObj03, "ContentHtml") Then
                        If ContentObj03("ContentType") = 104 OrElse ContentObj03("ContentType") = 1104 Then
                            ContentObj02.Add(contentHtml0, "ContentHtml")
                            If EkFunctions.DoesKeyExist(ContentObj03, "MediaText") AndAlso ContentObj03("MediaText") <> "" Then
                                ContentObj03.Remove("ContentHtml")
                                ContentObj03.Add(ContentObj03("MediaText"), "ContentHtml")
                            End If
                        Else
                            ContentObj03.Remove("ContentHtml")
                            ContentObj03.Add("", "ContentHtml")
                        End If
                    End If
                End If
                ' Only fills ContentHtml when the asset branch above did not already add it, which
                ' avoids a duplicate-key exception.
                If Not EkFunctions.DoesKeyExist(ContentObj02, "ContentHtml") Then
                    ContentObj02.Add(ContentObj03("ContentHtml"), "ContentHtml")
                End If
            End If

            ContentObj02.Add(ContentObj03("ContentText"), "ContentText")
            ContentObj02.Add(ContentObj03("ContentTitle"), "ContentTitle")
            ContentObj02.Add(ContentObj03("Comment"), "Comment")
            ContentObj02.Add(ContentObj03("EditorFname"), "EditorFname")
            ContentObj02.Add(ContentObj03("EditorLname"), "EditorLname")
            ContentObj02.Add(ContentObj03("LastEditDate"), "LastEditDate")
            ContentObj02.Add(ContentObj03("FolderID"), "FolderID")
            ContentObj02.Add(ContentObj03("UserID"), "UserID")
            ContentObj02.Add(ContentObj03("GoLive"), "GoLive")
            ContentObj02.Add(ContentObj03("EndDate"), "EndDate")
            ContentObj02.Add(ContentObj03("EndDateAction"), "EndDateAction")
            ContentObj02.Add(ContentObj03("ContentLanguage"), "ContentLanguage")
            ' The status is forced to "A" here, so sContentStatus below always starts as "A".
            ContentObj02.Remove("ContentStatus")
            ContentObj02.Add("A", "ContentStatus")

            ' Update Published field of the content
            ContentObj02.Add(1, "Published")
            ContentObj02.Add(ContentObj03("ContentMetadata"), "ContentMetadata")
            ContentObj02.Add(ContentObj03("ContentTeaser"), "ContentTeaser")
            ContentObj02.Add(ContentObj03("Image"), "Image")
            ContentObj02.Add(1, "PerformAction")
            Dim contentType As Integer = CType(ContentObj02("ContentType"), Long)
            ' Archive types whose EndDate is still ahead of the current UTC time are switched back
            ' to their non-archive type. The local contentType keeps the switched value for the
            ' form-title check further down.
            If EkConstants.IsArchiveContentType(contentType) AndAlso DateTime.UtcNow < ContentObj02("EndDate") Then
                ContentObj02.Remove("ContentType")
                contentType = EkConstants.MakeNonArchiveContentType(contentType)
                ContentObj02.Add(contentType, "ContentType")
            End If

            Dim iLoop0 As Integer = 0
            Dim sAsset As String = ""
            ' Every key in m_AssetInfoKeys ends up present in ContentObj02, holding the staged
            ' value or "" when the staged record lacks that key.
            For iLoop0 = 0 To EkConstants.m_AssetInfoKeys.Length - 1
                sAsset = EkConstants.m_AssetInfoKeys(iLoop0)
                If EkFunctions.DoesKeyExist(ContentObj02, sAsset) Then
                    ContentObj02.Remove(sAsset)
                End If
                If EkFunctions.DoesKeyExist(ContentObj03, sAsset) Then
                    ContentObj02.Add(ContentObj03(sAsset), sAsset)
                Else
                    ContentObj02.Add("", sAsset)
                End If
            Next

            Dim sAssetId As String = ContentObj02("AssetID")
            If Len(sAssetId) > 0 Then
                Dim sContentStatus As String = ContentObj02("ContentStatus")
                ' Status becomes "PDF" only when PublishPdfActive is true and the first supertype
                ' entry for this content type has the capability "pubpdf". That status is passed
                ' to SetAssetState.
                If ("A" = sContentStatus) And (ContentObj02("PublishPdfActive")) AndAlso (GetAssetSupertypeInfo(ContentObj02("ContentType"))(0).Capabilities.ToLowerInvariant() = "pubpdf") Then
                    sContentStatus = "PDF"
                End If
                SetAssetState(sAssetId, sContentStatus, Id, OriginalFolderID)
                ' Thumbnails are made only for image extensions. The file extension is trimmed and
                ' prefixed with "." before the IsImage check.
                If EkFunctions.DoesKeyExist(ContentObj02, "FileExtension") AndAlso EkFunctions.IsImage("." & ContentObj02("FileExtension").ToString().Trim()) Then
                    ' content directory
                    Dim directoryPath As String = m_RequestInfo.PhysicalSitePath.TrimEnd(New Char() {"\"c}) & "\" &
                                            m_RequestInfo.AssetPath.Replace("/", "\").TrimStart(New Char() {"\"c}).TrimEnd(New Char() {"\"c}) & "\"
                    Dim iPvtContentFlag As Integer = 0

                    ' For private content the whole path is lower-cased and "assets" is replaced
                    ' with "privateassets", so any other "assets" text in the path is replaced
                    ' too.
                    If EkFunctions.DoesKeyExist(ContentObj02, "PrivateContent") AndAlso Int32.TryParse(ContentObj02("PrivateContent").ToString(), iPvtContentFlag) AndAlso iPvtContentFlag = 1 Then
                        directoryPath = directoryPath.ToLowerInvariant().Replace("assets", "privateassets")
                    End If
                    If Directory.Exists(directoryPath) AndAlso EkFunctions.DoesKeyExist(ContentObj02, "FolderID") Then
                        ' Leading zeros and edge backslashes are stripped and slashes are turned
                        ' into backslashes. Example: a returned "0/12/34/" becomes "12\34\",
                        ' giving a directory ending in "0\12\34\". A value that reduces to empty
                        ' adds nothing after "0\".
                        Dim strFolderIdPath As String = GetFolderIdPath(CType(ContentObj02("FolderID"), Long)).TrimStart(New [Char]() {"0"c}).Replace("/", "\").TrimEnd(New Char() {"\"c}).TrimStart(New Char() {"\"c})
                        If strFolderIdPath.Trim().Length > 0 Then
                            strFolderIdPath += "\"
                        End If
                        directoryPath = directoryPath & "0\" & strFolderIdPath

                        If EkFunctions.DoesKeyExist(ContentObj02, "AssetID") Then
                            Dim thumbnailName As String = ContentObj02("AssetID").ToString() & "." & ContentObj02("FileExtension").ToString().Trim()
                            Dim imageFullPath As String = directoryPath & "\" & thumbnailName
                            Dim thumbnailFullPath As String = EkFunctions.GetThumbnailForContent(imageFullPath)
                            ' The existence check uses directoryPath & thumbnailName with no extra
                            ' separator, while imageFullPath inserts one. A 125 by 125 thumbnail
                            ' is created only when the check passes.
                            If StorageClient.Context.File.Exists(directoryPath & thumbnailName) Then
                                StorageClient.Context.File.CreateThumbnail(imageFullPath, thumbnailFullPath, 125, 125)
                            End If
                        End If
                    End If
                End If
                ' These flags are read when the distribution action is chosen. ForcePdfSnippet
                ' replaces the default action with dist_to_pdf.
                If sContentStatus = "PDF" Then
                    ContentObj02.Add(True, "ForcePdfSnippet")
                End If
                If sContentStatus = "HTML" Then
                    ContentObj02.Add(True, "ForceHtmlSnippet")
                End If
            End If

            'COMMERCE ADDED
            If (EkFunctions.DoesKeyExist(ContentObj03, "XmlConfigID")) Then
                ContentObj02.Add(ContentObj03("XmlConfigID"), "XmlConfigID")
            End If

            If (EkFunctions.DoesKeyExist(ContentObj03, "TemplateID")) Then
                ContentObj02.Add(ContentObj03("TemplateID"), "TemplateID")
            End If

            ' Writes the merged live record. All later steps, including history and deletion of
            ' the staged data, run only after this succeeds.
            UpdateContent(ContentObj02)

            ' sync form title with content title
            If contentType = 2 Then
                UpdateFormTitle(Id, CType(ContentObj02("ContentTitle"), String))
            End If
            ApprovalUserList0 = getApproversList(Id)

            ' get the person who reviewed the content
            If Len(ApprovalUserList0) Then
                ApprovalUserList0 &= "," & UserId1
            Else
                ApprovalUserList0 = UserId1
            End If

            ' if the user does not have access rights to publish,
            ' set the status to Pending Publish
            ' otherwise, Publish the content

            Dim actionList As ActionToPerform = Nothing
            Dim endDate As DateTime
            Dim lastEditDate As DateTime
            ' The default action combines distribute and publish flags. Only the PDF flag replaces
            ' it.
            actionList = ActionToPerform.distribute Or ActionToPerform.publish

            If EkFunctions.DoesKeyExist(ContentObj02, "ForcePdfSnippet") AndAlso ContentObj02("ForcePdfSnippet") = True Then
                actionList = ActionToPerform.dist_to_pdf
            End If

            ' Type 3333 is never queued here; it goes through the catalog branch further down.
            ' Type 1111 uses tran_publish with FolderID temporarily set to 0 for the
            ' AddWorkToService call, then restored, so the history record keeps the real folder.
            If actionList <> Nothing AndAlso Not ContentObj02("ContentType") = "3333" Then
                If ContentObj02("ContentType") = "1111" Then
                    actionList = ActionToPerform.tran_publish
                    'For a Synonym sync
                    Dim iFolderID As Long = ContentObj02("FolderID")
                    ContentObj02.Remove("FolderID")
                    ContentObj02.Add(0, "FolderID")
                    AddWorkToService(ContentObj02, actionList)
                    ContentObj02.Remove("FolderID")
                    ContentObj02.Add(iFolderID, "FolderID")
                ElseIf ContentObj02("EndDate") Is Nothing OrElse ContentObj02("LastEditDate") Is Nothing OrElse (DateTime.TryParse(ContentObj02("EndDate").ToString(), endDate) AndAlso DateTime.TryParse(ContentObj02("LastEditDate").ToString(), lastEditDate) AndAlso DateTime.Compare(endDate, lastEditDate) >= 0) Then
                    AddWorkToService(ContentObj02, actionList)
                End If
            End If


            ' delete approval status
            DeleteApprovalStatus(Id)
            ' Approvers is added only after the approval status is deleted and is stored with the
            ' history record.
            ContentObj02.Add(ApprovalUserList0, "Approvers")
            ' delete edit content from stageServer  tables
            InsertIntoHistoryTbl(ContentObj02)

            ' These form-validation and staged-data deletions run only after the merge and history
            ' insert, because the staged values were already copied into ContentObj02.
            DeleteFormValidation(Id)
            PublishFormValidation(Id)
            DeleteEditFrmValidation(Id)

            DeleteSaveContent(Id, Nothing)

            DeleteEditContent(Id)

            AssignFlagToContent(Id)
            'ADDED FOR COMMERCE
            If ContentObj02("ContentType") = "3333" Then
                'publish the entry on product publish/approve
                Dim catalogEntry As ICatalogEntry = ObjectFactory.GetCatalogEntry(m_RequestInfo)
                Dim oTran As IDbTransaction = Nothing
                ' The entry and its prices are published only when the entry's status language
                ' matches the content language being published.
                If catalogEntry.GetEntryStatus(Id, Nothing).StatusLanguage = ContentObj02("ContentLanguage") Then
                    PublishEntry(Id, CType(ContentObj02("UserID"), Long), CType(ContentObj02("Comment"), String), oTran)
                    'publish the entry price if product is published 
                    ObjectFactory.GetPricing(m_RequestInfo).PublishEntryPrices(Id)
                End If

                ' A non-archived entry with no EndDate, or with an EndDate still after the current
                ' UTC time, gets its discontinued flag cleared. The entry is re-indexed in every
                ' case.
                If (Not catalogEntry.IsEntryArchived(Id, oTran)) Then
                    Dim archiveEndDate As DateTime
                    If ContentObj02("EndDate") Is Nothing OrElse (DateTime.TryParse(ContentObj02("EndDate").ToString(), archiveEndDate) AndAlso (System.DateTime.Compare(System.DateTime.UtcNow, archiveEndDate) < 0)) Then
                        UnArchiveProduct(Id)
                    End If
                End If
                catalogEntry.IndexEntry(Id, oTran)
            End If

            ' After-publish hooks receive data rebuilt from the merged live collection, not the
            ' staged data given to the before hooks.
            ecmData1 = ConvertCollectionToContentData(ContentObj02)
            Select Case folderType
                Case Jallavik.Cms.Common.EkEnumeration.FolderType.Content, 2, 5, 6, 7, 8
                    OnAfterPublishContent(ecmData1)
                Case Jallavik.Cms.Common.EkEnumeration.FolderType.Blog
                    OnAfterPublishBlogPost(ecmData1)
            End Select
        Catch ex As Exception
            ' Any failure in the steps above goes to EkException.ThrowException, so steps already
            ' written, such as UpdateContent, stay applied.
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' UnArchives product as part of publish.
    ''' </summary>
    ''' <param name="contentId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UnArchiveProduct(ByVal contentId As Long) As Boolean
        ' Clears the discontinued flag for one catalog entry with a single parameterized update.
        ' Throw rethrows and keeps the original stack trace.
        Try
            Using connection As DbConnection = GetDBConnection()
                Using command As DbCommand = MyBase.GetInitializedDBCommand(connection)
                    command.CommandType = CommandType.[Text]
                    command.CommandText = "update catalog_entry_tbl set discontinued = 0 where entry_id = @entry_id"
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("entry_id", contentId, System.Data.DbType.Int64, 8))
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Inserts a processed row for this content and the request's content language only when no row
    ''' exists for that pair. An existing row is left unchanged, so repeated calls add at most one
    ''' row.
    ''' </summary>
    Public Sub UpdateAsSubscriptionNotified(ByVal contentId As Long)
        Try
            Using connection As DbConnection = GetDBConnection()
                Using command As DbCommand = MyBase.GetInitializedDBCommand(connection)
                    command.CommandText = "if(not(exists(select 1 from sync_notification_data where object_id =@content_id and language_id=@language_id))) " &
                    "begin insert into sync_notification_data(object_id ,language_id ,processed )values(@content_id,@language_id,1) " &
                    "end"
                    command.CommandType = CommandType.[Text]
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("content_id", contentId, System.Data.DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("language_id", m_RequestInfo.ContentLanguage, System.Data.DbType.Int32, 4))
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' gets the parent of a folder
    ''' </summary>
    ''' <param name="FolderId"></param>
    ''' <returns></returns>
    ''' <remarks>added for forum module</remarks>
    Public Function GetParentFolderRecursive(ByVal FolderId As Long) As String
        ' Calls the database function dbo.GetParentFolderRecursive and converts the scalar result
        ' with ReadDbString. On any error it logs the message and returns Nothing instead of
        ' throwing, so callers must handle Nothing.
        Dim ParentFolder As String = String.Empty
        Try
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)

                Using Command As New SqlCommand("SELECT dbo.GetParentFolderRecursive(@folder_id)", connection)
                    Command.CommandType = CommandType.Text
                    Command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                    connection.Open()

                    ParentFolder = EkFunctions.ReadDbString(Command.ExecuteScalar())
                End Using
            End Using
            Return ParentFolder
        Catch ex As Exception
            EkException.LogException(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Return the pending status of the content to edit
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <param name="PendingStatus">Used to specify the content status, P = pending publish , D = pending delete</param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function SetContentPending(ByVal Id As Long, ByVal PendingStatus As String) As Boolean
        Dim UpdateContObj As New Collection
        Dim EditContObj As New Collection
        Try
            Dim statusString As String
            ' Matching is case-insensitive on the words "delete" and "publish". Any other value,
            ' including the single letters "D" and "P", throws ArgumentException, which is then
            ' passed to EkException.ThrowException.
            Select Case LCase(PendingStatus)
                Case "delete"
                    statusString = "D"
                Case "publish"
                    statusString = "P"
                Case Else
                    Throw New ArgumentException(String.Format("Invalid pending status: {0}", PendingStatus), "PendingStatus")

            End Select

            UpdateContObj = GetContentByID(Id, False, False, True)

            EditContObj = GetEditContent(Id)

            UpdateContObj.Remove("ContentStatus")
            UpdateContObj.Remove("GoLive")
            UpdateContObj.Remove("EndDate")
            ' GoLive and EndDate always come from the staged record, whichever status is set.
            UpdateContObj.Add(EditContObj("GoLive"), "GoLive")
            UpdateContObj.Add(EditContObj("EndDate"), "EndDate")
            UpdateContObj.Add(statusString, "ContentStatus")
            ' A pending publish changes only status and dates. A pending delete also copies the
            ' staged HTML, text, title, comment and teaser into the live record, with HTML blanked
            ' for staged records that have a non-empty AssetID.
            If statusString.ToLowerInvariant() <> "p" Then
                UpdateContObj.Remove("ContentHtml")
                UpdateContObj.Remove("ContentText")
                UpdateContObj.Remove("ContentTitle")
                UpdateContObj.Remove("Comment")
                UpdateContObj.Remove("ContentTeaser")

                If EkFunctions.DoesKeyExist(EditContObj, "AssetID") Then
                    If IsNothing(EditContObj("AssetID")) = False AndAlso EditContObj("AssetID") <> "" Then
                        If EkFunctions.DoesKeyExist(EditContObj, "ContentHtml") Then
                            EditContObj.Remove("ContentHtml")
                            EditContObj.Add("", "ContentHtml")
                        End If
                    End If
                End If
                UpdateContObj.Add(EditContObj("ContentHtml"), "ContentHtml")
                UpdateContObj.Add(EditContObj("ContentText"), "ContentText")
                UpdateContObj.Add(EditContObj("ContentTitle"), "ContentTitle")
                UpdateContObj.Add(EditContObj("Comment"), "Comment")
                UpdateContObj.Add(EditContObj("ContentTeaser"), "ContentTeaser")

                ' XmlConfigID and TemplateID are replaced only when the staged record has them;
                ' otherwise the live values stay.
                If EditContObj.Contains("XmlConfigID") Then
                    If (UpdateContObj.Contains("XmlConfigID")) Then
                        UpdateContObj.Remove("XmlConfigID")
                    End If
                    UpdateContObj.Add(EditContObj("XmlConfigID"), "XmlConfigID")
                End If

                If EditContObj.Contains("TemplateID") Then
                    If (UpdateContObj.Contains("TemplateID")) Then
                        UpdateContObj.Remove("TemplateID")
                    End If
                    UpdateContObj.Add(EditContObj("TemplateID"), "TemplateID")
                End If

            End If
            UpdateContent(UpdateContObj)

            UpdateContentAsSyncEnumerable(Id, m_RequestInfo.ContentLanguage)

        Catch ex As System.Exception
            EkException.ThrowException(ex)
        Finally
            UpdateContObj = Nothing
            EditContObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Set the save content state 
    ''' </summary>
    ''' <param name="UpdateObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function SetSaveContentState(ByVal UpdateObj As Collection) As Boolean

        Dim SaveObj As New Collection
        Dim SaveId As Long
        Try

            ' Works on the saved version with the highest save id for the content. SaveID is added
            ' with a bare Add, so the loaded collection must not already have that key.
            SaveId = GetMaxSaveId(UpdateObj("ContentID"))
            SaveObj = GetSaveContentByID(SaveId)
            SaveObj.Add(SaveId, "SaveID")

            ' Update content state in Content/CheckOut Table
            'Update previous content status
            SaveObj.Remove("ContentStatus")
            SaveObj.Add(UpdateObj("ContentStatus"), "ContentStatus")

            ' Editor fields are replaced only when UserID is numeric. Otherwise the saved version
            ' keeps its previous editor and only the status changes.
            If (EkFunctions.IsNumeric(UpdateObj("UserID"))) Then
                SaveObj.Remove("UserID")
                SaveObj.Remove("EditorFname")
                SaveObj.Remove("EditorLname")
                SaveObj.Add(UpdateObj("UserID"), "UserID")
                SaveObj.Add(UpdateObj("EditorFname"), "EditorFname")
                SaveObj.Add(UpdateObj("EditorLname"), "EditorLname")
            End If

            UpdateSaveContent(SaveObj)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

            SaveObj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Set Edit content state
    ''' </summary>
    ''' <param name="UpdateObj"></param>
    ''' <param name="EditContent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function SetEditContentState(ByVal UpdateObj As Collection, Optional ByRef EditContent As Collection = Nothing) As Boolean
        Dim EditContObj As New Collection
        Try
            ' Uses the caller's staged collection when given. Otherwise it loads the staged record
            ' and hands it back through the ByRef parameter so the caller can reuse it.
            If Not (EditContent Is Nothing) Then
                EditContObj = EditContent
            Else
                EditContObj = GetEditContent(UpdateObj("ContentID"))
                EditContent = EditContObj
            End If

            EditContObj.Remove("ContentStatus")
            EditContObj.Add(UpdateObj("ContentStatus"), "ContentStatus")
            If (EkFunctions.IsNumeric(UpdateObj("UserID"))) Then
                EditContObj.Remove("UserID")
                EditContObj.Remove("EditorFname")
                EditContObj.Remove("EditorLname")
                EditContObj.Add(UpdateObj("UserID"), "UserID")
                EditContObj.Add(UpdateObj("EditorFname"), "EditorFname")
                EditContObj.Add(UpdateObj("EditorLname"), "EditorLname")
            End If


            ' LastEditDate is replaced only when the update value is non-empty, and it is
            ' normalized through ReadDbDate first.
            If Len(UpdateObj("LastEditDate")) Then
                EditContObj.Remove("LastEditDate")
                EditContObj.Add(EkFunctions.ReadDbDate(UpdateObj("LastEditDate")), "LastEditDate")
            End If

            ' For staged records with a non-empty AssetID and a ContentHtml key, ContentHtml
            ' becomes MediaText for type 104 and "" for other types before the staged record is
            ' written.
            If EkFunctions.DoesKeyExist(EditContObj, "AssetID") Then
                If IsNothing(EditContObj("AssetID")) = False AndAlso EditContObj("AssetID") <> "" Then
                    If EkFunctions.DoesKeyExist(EditContObj, "ContentHtml") Then
                        If (EditContObj("ContentType") = 104) Then
                            EditContObj.Remove("ContentHtml")
                            EditContObj.Add(EditContObj("MediaText"), "ContentHtml")
                        Else
                            EditContObj.Remove("ContentHtml")
                            EditContObj.Add("", "ContentHtml")
                        End If
                    End If
                End If
            End If
            Me.UpdateEditContent(EditContObj)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' The function returns False on every path that returns normally.
        Return False
    End Function 'SetEditContentState

#End Region

End Class
