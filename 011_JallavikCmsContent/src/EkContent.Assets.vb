#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports System.configuration
Imports System.Data.SqlClient
Imports System.EventArgs
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Xml
Imports System.IO

Imports Jallavik.Cms
Imports Jallavik.Cms.API.Organization.Sync
Imports Jallavik.Cms.Workarea.Upload
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Content.Eventing.EventLog
Imports Jallavik.Cms.Content.Eventing
Imports Jallavik.Cms.Content.Eventing.Models
Imports Jallavik.Cms.Content.Eventing.Handlers
Imports Jallavik.Cms.Extensibility.CustomFields

#End Region 'Imports

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ' Stores the CMS user information for the API call:


    Public Function LoadContentListByIds(ByRef req As ContentRequest, Optional ByVal host As String = "") As ContentBase()
        ' Loads content lists and filters them by publishing dates, and manages assets: asset
        ' types and settings, permission checks, uploading asset files and creating or editing the
        ' content that holds them. The data-access methods each build a new EkContentRW or
        ' EkSiteRW from the shared m_RequestInfo and pass errors to EkException.ThrowException.
        ' AddAsset checks the stream, extension, language and folder, assigns a new GUID asset id
        ' and a unique title, and writes the stream to storage. It then calls pAddAsset, which
        ' packs everything into a keyed Collection for AddMultiContent. EditAsset keeps the
        ' existing asset id, uploads only when a new stream is given, and passes the result to
        ' pEditAsset. pAddAsset also sets m_RequestInfo.ContentLanguage, so later calls on the
        ' same object run in the asset's language.
        Dim Contents As New List(Of ContentBase)
        Dim rContents As ContentBase()
        Dim cnt As Integer = 0
        Dim cRW As EkContentRW = Nothing
        Dim i As Integer = 0
        Dim checklive As Boolean = False
        Dim strids As String = ""
        Dim aBCollection As Collection = Nothing
        Dim tmpCollection As Collection = Nothing
        Dim bValid As Boolean = True


        Try
            ' One reader serves both the list query and the per-item GetContentByID refresh below,
            ' so every lookup uses the same request context.
            cRW = New EkContentRW(m_RequestInfo)
            rContents = cRW.LoadContentListByIds(req)

            If (Not (rContents Is Nothing)) Then
                ' Each returned item is judged on its own; only items whose bValid stays True are
                ' added to the result, in their original order.
                For i = 0 To (rContents.Length - 1)
                    ' Both values are reset for every item so a rejection or link from the
                    ' previous item cannot carry over.
                    bValid = True
                    strids = ""
                    ' Only status "P" or "D" triggers the go-live check; any other status keeps
                    ' bValid True unless the end-date check below drops it.
                    If (rContents(i).ContentStatus = "P" Or rContents(i).ContentStatus = "D") Then
                        checklive = (pCheckGoLive(rContents(i).ContentStatus, rContents(i).Id, rContents(i).GoLiveDate) <> 0)

                        ' Preview mode flips the rule. For example, a "P" item with checklive
                        ' False is kept in preview mode, but outside preview it is dropped unless
                        ' the IsPublished branch below restores it.
                        If (m_RequestInfo.PreviewMode) Then
                            bValid = (Not (checklive))
                        Else
                            bValid = checklive
                        End If
                        ' When go-live applies to a non-"D" item, editor names and title are
                        ' reloaded from GetContentByID, overwriting the listed values, and the
                        ' item is kept even in preview mode.
                        If (checklive = True And rContents(i).ContentStatus <> "D") Then
                            tmpCollection = cRW.GetContentByID(rContents(i).Id, False, False, True)
                            rContents(i).LastEditorLname = tmpCollection("EditorLName")
                            rContents(i).LastEditorFname = tmpCollection("EditorFName")
                            rContents(i).Title = tmpCollection("ContentTitle")
                            bValid = True
                        ElseIf (checklive = True And rContents(i).ContentStatus = "D") Then
                            bValid = False
                        ElseIf (rContents(i).IsPublished = True) Then
                            bValid = True
                        End If
                    End If

                    ' Validate the end date:
                    aBCollection = New Collection
                    ' A new Collection is built per item because Collection.Add throws on a
                    ' duplicate key; these keys are what pCheckEndDate_action reads.
                    aBCollection.Add(rContents(i).Id, "ContentId", Nothing, Nothing)
                    aBCollection.Add(rContents(i).Language, "ContentLanguage", Nothing, Nothing)
                    aBCollection.Add(rContents(i).ProductionDomain, "ProductionDomain", Nothing, Nothing)
                    aBCollection.Add(rContents(i).StagingDomain, "StagingDomain", Nothing, Nothing)
                    aBCollection.Add(rContents(i).FolderId, "FolderId", Nothing, Nothing)
                    aBCollection.Add(rContents(i).ContentType, "ContentType", Nothing, Nothing)
                    aBCollection.Add(rContents(i).ContentSubType, "ContentSubType", Nothing, Nothing)
                    aBCollection.Add(rContents(i).EndDate, "EndDate", Nothing, Nothing)
                    aBCollection.Add(rContents(i).EndDateAction, "EndDateAction", Nothing, Nothing)
                    aBCollection.Add(rContents(i).ContentStatus, "ContentStatus", Nothing, Nothing)
                    If bValid Then
                        ' AndAlso means the end-date action is only evaluated when pCheckEndDate
                        ' returns nonzero; both must hold for the item to be dropped.
                        If (pCheckEndDate(rContents(i).ContentStatus, rContents(i).Id, rContents(i).EndDate) <> 0 AndAlso pCheckEndDate_action(aBCollection, False)) Then
                            bValid = False
                        End If
                    End If

                    ' Quick links that already contain an absolute http or https scheme, in any
                    ' letter case, are left untouched.
                    If (rContents(i).QuickLink <> "") Then
                        If (rContents(i).QuickLink.ToLower.Trim.IndexOf("http://") = -1) And (rContents(i).QuickLink.ToLower.Trim.IndexOf("https://") = -1) Then
                            ' This is a relative URL and will be expanded with the URL of the Web-site:
                            rContents(i).QuickLink = GetQuicklink(rContents(i).QuickLink, rContents(i).Id, rContents(i).Language, rContents(i).ContentType, m_RequestInfo.HostUrl, rContents(i).StagingDomain, rContents(i).ProductionDomain, rContents(i).IsPrivate)
                        End If
                    End If
                    ' strids is reused as the link target, so the anchor uses the expanded quick
                    ' link when one was built.
                    strids = rContents(i).QuickLink
                    ' The anchor is built for every item, including ones dropped below, and uses
                    ' the title that may have been refreshed above.
                    rContents(i).HyperLink = "<a href=" & """" & strids & """" & ">" & rContents(i).Title & "</a>"

                    ' cnt tracks the number of kept items alongside the list.
                    If bValid = True Then
                        Contents.Add(rContents(i))
                        cnt = cnt + 1
                    End If
                Next
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' When the reader returns Nothing, the loop is skipped and an empty array is returned
        ' rather than Nothing.
        Return Contents.ToArray()

    End Function

    Private Function FixContentTeaser(ByVal Teaser As String) As String
        ' Only teasers longer than five characters that start with "<?xml" in any case are
        ' changed; a bare "<?xml" of exactly five characters is returned as is.
        If Teaser.Length > 5 AndAlso Teaser.Substring(0, 5).ToLower() = "<?xml" Then
            ' The replacements match exact, case-sensitive strings, so a declaration or DOCTYPE
            ' written any other way stays in the teaser.
            Teaser = Teaser.Replace("<?xml version=""1.0""?>", "").Replace("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN""", "").Replace("""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">", "")
        End If
        Return Teaser
    End Function

    ''' <summary>
    ''' There are two modes of content API operation. 
    ''' 1 = "Administrator" - where the user does not have to be logged in and the API acts on behalf 
    '''       of the content administrator
    ''' 2 = "CmsUser" - where the user must be logged in and the API acts according to the CMS-privileges 
    '''       of this CMS-user.
    ''' </summary>
    Public Property UserOperationMode() As Integer
        Get
            Return m_intUserOperationMode
        End Get
        Set(Value As Integer)
            m_intUserOperationMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the reader; the initial empty string is returned only if
    ''' ThrowException returns instead of throwing.
    ''' </summary>
    Public Function GetMyAssetMgtID() As String
        Dim ret As String = ""
        Try
            Dim ContRw As New EkContentRW(m_RequestInfo)
            ret = ContRw.GetMyAssetMgtID()
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Gets all the asset types
    ''' </summary>
    ''' <returns>List of assets</returns>
    Public Function GetAssetMgtInfo() As AssetInfoData()
        Try
            Dim SiteRWObj As New Jallavik.Cms.DataIO.EkSiteRW(m_RequestInfo)
            Dim assetData As AssetInfoData()
            ' Asks the site reader with the fixed arguments True and -1; the array is returned
            ' unchanged.
            assetData = SiteRWObj.GetAssetMgtInfo(True, -1)
            Return assetData
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gets an asset based on its file name
    ''' </summary>
    ''' <param name="fileName">The file name of the asset</param>
    ''' <returns>Asset</returns>
    Public Function GetAssetDataBasedOnFileName(ByVal fileName As String, ByVal folderID As Long, Optional ByVal taxonomyID As Long = -1) As ASM.AssetConfig.AssetData
        Try
            Dim contentRW As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' Delegates the lookup by name, folder and taxonomy; a taxonomy id of -1 is the
            ' default when the caller gives none.
            Return contentRW.GetAssetDataBasedOnFileName(fileName, folderID, taxonomyID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks whether an asset exists based on its file name without the extension
    ''' </summary>
    ''' <param name="fileName">The file name of the asset</param>
    ''' <returns>True if the asset exists</returns>
    Public Function GetAssetDataExistsBasedOnFileNameWithoutExt(ByVal fileName As String, ByVal folderID As Long, Optional ByVal taxonomyID As Long = -1) As Boolean
        Try
            Dim contentRW As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' getUniqueAssetTitle calls this in a loop, so each call opens a new reader and runs a
            ' new lookup.
            Return contentRW.GetAssetDataBasedOnFileNameWithoutExt(fileName, folderID, taxonomyID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Gets the asset management configurations
    ''' </summary>
    ''' <returns>asset management configurations</returns>
    Public Function GetAssetMgtConfigInfo() As AssetConfigInfo()
        ' Check whether the current user is a member of the 25=Administrators role, which has this permission:
        Dim adminsRole As Boolean = IsARoleMember(25, Me.m_RequestInfo.UserId, False)
        Try
            Dim SiteRWObj As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Dim assetData As AssetConfigInfo()

            ' Access is granted to either the IsAdmin permission or membership in role 25. The
            ' role lookup runs before the Try, so a failure there is not routed through
            ' ThrowException.
            If (Not IsAllowed(0, 0, "users", "IsAdmin", 0) AndAlso Not adminsRole) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            assetData = SiteRWObj.GetAssetMgtConfigInfo()
            Return assetData
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the asset management configurations
    ''' </summary>
    ''' <param name="asset_config">The asset management configurations</param>
    ''' <returns>True if succeeded, otherwise false</returns>
    Public Function SetAssetMgtConfigInfo(ByVal asset_config As AssetConfigInfo()) As Boolean
        Try
            ' Saving needs the IsAdmin permission itself; role 25 membership, which is enough for
            ' reading the settings above, is not checked here.
            If (Not IsAllowed(0, 0, "users", "IsAdmin", 0)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Dim SiteRWObj As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Return SiteRWObj.SetAssetMgtConfigInfo(asset_config)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets all the asset super types
    ''' </summary>
    ''' <returns>List of asset super types</returns>
    Public Function GetAssetSuperTypes() As AssetInfoData()
        Try
            ' pAddAsset uses this list to choose the content type of a new asset.
            Dim SiteRWObj As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Dim assetData As AssetInfoData()
            assetData = SiteRWObj.GetAssetSuperTypes()
            Return assetData
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets the view url of an asset based on its content type
    ''' </summary>
    ''' <param name="ContentType">The content type of the asset</param>
    ''' <param name="assetID">The id of the asset</param>
    ''' <returns>The view url of the asset</returns>
    Public Function GetViewUrl(ByVal ContentType As Integer, ByVal assetID As String) As String
        Try
            Dim contentRW As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' The content type decides which view URL the reader builds for the asset id.
            Return contentRW.GetViewUrl(ContentType, assetID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets the editing ui of an asset base on its types
    ''' </summary>
    ''' <param name="AssetId">The id of the asset to be edited</param>
    ''' <param name="ContentType">The content type of the asset</param>
    ''' <returns>Script of the asset</returns>
    Public Function GetEditSnippet(ByVal AssetId As String, ByVal ContentType As Integer) As String
        Try
            Dim contentRW As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' Any logged-in user may get the edit UI; the reader is created before the check but
            ' is not used when the check fails.
            If (Not IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Return contentRW.GetEditUI(ContentType, AssetId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uploads the asset file to storage and adds it as content
    ''' </summary>
    ''' <param name="inputStream">The file stream of the asset</param>
    ''' <param name="assetdata">The data of the asset</param>
    ''' <returns>The id of the new content</returns>
    Public Function AddAsset(ByVal inputStream As System.IO.Stream, ByVal assetdata As AssetUpdateData, Optional ByVal isSearchable As Boolean = True) As Long
        ' The language reader is created outside the Try, so a failure in its constructor skips
        ' the oversize-error mapping below.
        Dim languageRW As New Jallavik.Cms.DataIO.EkLanguageRW(m_RequestInfo)
        Try
            ' The checks run in this order: stream and file name, extension, language, then
            ' folder. The first one that fails decides the error message.
            If (inputStream IsNot Nothing AndAlso assetdata.FileName IsNot Nothing AndAlso assetdata.FileName.Length > 0) Then
                If (Not IsValidFileType(Path.GetExtension(assetdata.FileName))) Then
                    Throw New Exception(GetMessage("invalid file type"))
                End If
                If (languageRW.GetLanguageDataByID(assetdata.LanguageId) Is Nothing) Then
                    Throw New Exception(GetMessage("invalid language id"))
                End If
                If (GetFolderById(assetdata.FolderId) IsNot Nothing) Then
                    ' Clearing Err stops a stale error number from triggering the oversize message
                    ' in the Catch block.
                    Err.Clear()
                    ' A new GUID becomes the asset id; it goes into the storage path here and into
                    ' the AssetIds entry in pAddAsset.
                    assetdata.AssetId = Guid.NewGuid().ToString()
                    ' "-1" is turned into the taxonomy id -1 by CLng inside getUniqueAssetTitle,
                    ' and numbering starts at 1.
                    assetdata.Title = getUniqueAssetTitle(assetdata.Title, assetdata.FolderId, "-1", 1)
                    Dim webSharePath As String = Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.WebSharePath
                    ' A relative share path is placed under the application's physical path. Parts
                    ' are joined without a separator, so the share path must end with one to form
                    ' a folder path.
                    If (Not Path.IsPathRooted(webSharePath)) Then
                        webSharePath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() & webSharePath
                    End If
                    ' The stored name is the file name followed directly by the asset id. For
                    ' example, "C:\site\assets\" plus "report.pdf" plus the GUID gives
                    ' "C:\site\assets\report.pdf" followed by the GUID.
                    Dim filePath As String = webSharePath & Path.GetFileName(assetdata.FileName) & assetdata.AssetId
                    ' The file is written to storage before the content item is created.
                    Jallavik.Storage.StorageClient.Context.File.UploadStream(inputStream, filePath)
                    Return pAddAsset(assetdata, isSearchable)
                Else
                    Throw New Exception(GetMessage("invalid folder id"))
                End If
            Else
                Throw New Exception(GetMessage("invalid file/filestream"))
            End If
        Catch ex As Exception
            ' Error number -2147467259 is turned into the upload-size message. Any other failure
            ' is rethrown as a new Exception that carries only the original message.
            If (Err.Number <> 0 AndAlso -2147467259 = Err.Number) Then
                Throw New Exception("Error: The file being uploaded is larger than what is allowed in the IIS. " & "Please change the ASPMaxRequestEntityAllowed to a larger number in the metabase.xml file (usually located in c:\windows\system32\inetsrv). " & vbCrLf & "<br/>")
            End If
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gets a title that no other asset in the folder has, by appending a version number
    ''' </summary>
    Public Function getUniqueAssetTitle(ByVal title As String, ByVal folder As Long, ByVal taxIds As String, ByVal nextVersion As Integer) As String
        ' The loop repeats until no asset in the folder has the title. For example, if "Report"
        ' and "Report(1)" both exist, "Report" becomes "Report(1)" and then "Report(2)", which is
        ' returned.
        While GetAssetDataExistsBasedOnFileNameWithoutExt(title, folder, CLng(taxIds))
            If nextVersion = 1 Then
                title = title & "(1)"
            Else
                ' Replace changes every "(n-1)" in the title, not just the suffix added by this
                ' loop.
                title = title.Replace("(" & (nextVersion - 1).ToString() & ")", "(" & nextVersion.ToString() & ")")
            End If
            nextVersion = nextVersion + 1
        End While
        Return title
    End Function

    ''' <summary>
    ''' Checks whether the file extension is one of the configured file types
    ''' </summary>
    Public Function IsValidFileType(ByVal extension As String) As Boolean
        Dim fileTypeList As List(Of String)
        Dim fileTypes As String
        Dim isValid As Boolean
        Try
            ' Asterisks are stripped from the configured list, so "*.pdf,*.doc" becomes
            ' ".pdf,.doc". Any error reading the setting is reported as a CmsException.
            fileTypes = Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.FileTypes.Replace("*", "")
        Catch ex As Exception
            Throw New CmsException("FileTypes could not be retrieved.")
        End Try
        fileTypeList = New List(Of String)(fileTypes.ToString().Split(New Char() {","c}))
        isValid = False
        ' Path.GetExtension keeps the leading dot, so ".PDF" lowercases to ".pdf" and matches the
        ' entry ".pdf".
        extension = extension.ToLower()
        For Each fileType As String In fileTypeList
            ' Entries are trimmed and lowercased, so spaces after commas and upper-case configured
            ' types still match.
            If fileType.Trim().ToString().ToLower() = extension Then
                isValid = True
                Exit For
            End If
        Next
        Return isValid
    End Function

    Private Function pAddAsset(ByVal assetdata As AssetUpdateData, Optional ByVal isSearchable As Boolean = True) As Long
        Dim contentId As Long = 0
        Dim fileNames As String()
        Dim assetIds As String()
        Dim mimeTypes As String()
        Dim extensions As String()
        Dim i As Integer = 0
        Dim assetType As Integer = 0
        Dim assetInfo As Jallavik.Cms.Common.AssetData()
        Dim responses As ContentResponseData()
        Dim metadataCollection As New Collection
        Dim contentCollection As New Collection
        Dim mode As String = "publish"
        Dim goLive As String = ""
        Dim endDate As String = ""
        Dim metaItem As String() = New String(3) {}
        Dim errorCode As Integer
        Dim subscriptions As New Collection
        Dim subscriptionProps As New SubscriptionPropertiesData
        Try
            ' Each array holds exactly one element, and i stays 0 until the metadata loop, so
            ' index 0 describes the uploaded file.
            fileNames = New String() {Path.GetFileName(assetdata.FileName)}
            assetIds = New String() {assetdata.AssetId}
            mimeTypes = New String() {Jallavik.ASM.AssetConfig.ConfigManager.GetMimeTypeForExt(Jallavik.ASM.AssetConfig.ConfigManager.GetExtensionFromName(assetdata.FileName))}
            extensions = New String() {Path.GetExtension(assetdata.FileName)}
            ' This changes the shared request context, so later calls through this object also use
            ' the asset's language.
            If assetdata.LanguageId <> m_RequestInfo.ContentLanguage Then
                m_RequestInfo.ContentLanguage = assetdata.LanguageId
            End If
            contentCollection.Add(assetdata.LanguageId, "ContentLanguage", Nothing, Nothing)

            If assetdata.TaxonomyTreeIds IsNot Nothing Then
                Dim taxonomyIds As String = assetdata.TaxonomyTreeIds
                ' A trailing comma is removed after trimming. For example, "12,34, " becomes
                ' "12,34".
                If taxonomyIds.Trim().EndsWith(",") Then
                    taxonomyIds = taxonomyIds.Trim().Substring(0, taxonomyIds.Trim().Length - 1)
                End If
                contentCollection.Add(taxonomyIds, "Taxonomy", Nothing, Nothing)
            Else
                contentCollection.Add("", "Taxonomy", Nothing, Nothing)
            End If

            ' The upper bound is fileNames.Length - 1, which is 0, so the array has one slot.
            assetInfo = New Jallavik.Cms.Common.AssetData(fileNames.Length - 1) {}
            assetType = 0
            Dim superTypes As AssetInfoData() = GetAssetSuperTypes()
            If superTypes IsNot Nothing Then
                For j As Integer = 0 To superTypes.Length - 1
                    ' The chosen type is the last super type in the list with TypeId from 100 to
                    ' 1099 and PluginType "*". If none matches, assetType stays 0.
                    If (100 <= CType(superTypes(j), AssetSuperTypeData).TypeId And CType(superTypes(j), AssetSuperTypeData).TypeId <= 1099) AndAlso "*" = CType(superTypes(j), AssetSuperTypeData).PluginType Then
                        assetType = CType(superTypes(j), AssetSuperTypeData).TypeId
                    End If
                Next
            End If

            ' Or does not short-circuit, and fileNames always has one element here, so this block
            ' always fills assetInfo(0).
            If Path.GetFileName(assetdata.FileName) <> "" Or fileNames.Length > 0 Then
                assetInfo(i) = New Jallavik.Cms.Common.AssetData()
                assetInfo(i).Id = assetIds(i)
                assetInfo(i).FileName = fileNames(i)
                ' The MIME type is cleared when the extension has no configured MIME type.
                If Jallavik.ASM.AssetConfig.ConfigManager.GetMimeTypeForExt(Path.GetExtension(assetdata.FileName)) = "" Then
                    assetInfo(i).MimeType = ""
                Else
                    assetInfo(i).MimeType = mimeTypes(i)
                End If
                assetInfo(i).FileExtension = extensions(i)
                assetInfo(i).Type = assetType
                assetInfo(i).Language = assetdata.LanguageId
            End If

            ' AddMultiContent reads these named keys; the values, including the single-element
            ' AssetIds array, go in unchanged.
            contentCollection.Add(assetIds, "AssetIds", Nothing, Nothing)
            contentCollection.Add(mode, "Mode", Nothing, Nothing)
            contentCollection.Add(True, "BatchProcess", Nothing, Nothing)
            contentCollection.Add(assetInfo, "AssetInfo", Nothing, Nothing)
            contentCollection.Add(assetdata.ExternalTypeId, "ExternalTypeId", Nothing, Nothing)
            contentCollection.Add(assetdata.FolderId, "FolderID", Nothing, Nothing)
            contentCollection.Add(assetdata.Teaser, "ContentTeaser", Nothing, Nothing)
            contentCollection.Add(assetdata.Comment, "Comment", Nothing, Nothing)
            contentCollection.Add(assetdata.Title, "ContentTitle", Nothing, Nothing)
            contentCollection.Add("", "Image", Nothing, Nothing)
            contentCollection.Add(Nothing, "LockedContentLink", Nothing, Nothing)
            contentCollection.Add(assetdata.ContentId, "ContentID", Nothing, Nothing)
            contentCollection.Add(assetType, "ContentType", Nothing, Nothing)

            If assetdata.MetaData IsNot Nothing AndAlso assetdata.MetaData.Length > 0 Then
                For i = 0 To assetdata.MetaData.Length - 1
                    ' Slot 0 is left unset; slot 1 holds the metadata type id, slot 2 is empty and
                    ' slot 3 holds the text.
                    metaItem(1) = CStr(assetdata.MetaData(i).TypeId)
                    metaItem(2) = ""
                    metaItem(3) = assetdata.MetaData(i).Text
                    ' A new array is created after each Add because the Collection keeps the
                    ' reference; reusing one array would make every entry show the last item's
                    ' values.
                    metadataCollection.Add(metaItem, CStr(i), Nothing, Nothing)
                    metaItem = New String(3) {}
                Next
            End If
            ' The ContentMetadata key is added only when at least one metadata item exists.
            If metadataCollection.Count > 0 Then
                contentCollection.Add(metadataCollection, "ContentMetadata", Nothing, Nothing)
            End If

            contentCollection.Add("", "CreateTask", Nothing, Nothing)
            contentCollection.Add("", "AddToCollectionType", Nothing, Nothing)
            contentCollection.Add("", "MyCollection", Nothing, Nothing)
            contentCollection.Add("", "SearchText", Nothing, Nothing)

            ' A parseable go-live date is normalized through ReadDbDate; a missing or unparseable
            ' one is sent as an empty string.
            If assetdata.GoLive <> "" AndAlso IsDate(assetdata.GoLive) Then
                goLive = CStr(EkFunctions.ReadDbDate(Trim(assetdata.GoLive)))
                contentCollection.Add(goLive, "GoLive", Nothing, Nothing)
            Else
                contentCollection.Add("", "GoLive", Nothing, Nothing)
            End If

            ' EndDateAction is passed on only with a valid end date; otherwise both keys are
            ' empty.
            If assetdata.EndDate <> "" AndAlso IsDate(assetdata.EndDate) Then
                endDate = CStr(EkFunctions.ReadDbDate(Trim(assetdata.EndDate)))
                contentCollection.Add(endDate, "EndDate", Nothing, Nothing)
                contentCollection.Add(assetdata.EndDateAction, "EndDateAction", Nothing, Nothing)
            Else
                contentCollection.Add("", "EndDate", Nothing, Nothing)
                contentCollection.Add("", "EndDateAction", Nothing, Nothing)
            End If

            ' The new asset breaks subscription inheritance, and all other notification settings
            ' are zero or empty. Subscriptions is set to Nothing.
            subscriptionProps.BreakInheritance = True
            subscriptionProps.SendNextNotification = False
            subscriptionProps.SuspendNextNotification = False
            subscriptionProps.OptOutID = 0
            subscriptionProps.DefaultMessageID = 0
            subscriptionProps.SummaryID = 0
            subscriptionProps.ContentID = 0
            subscriptionProps.UnsubscribeID = 0
            subscriptionProps.URL = ""
            subscriptionProps.FileLocation = ""
            subscriptionProps.WebLocation = ""
            subscriptionProps.Subject = ""
            subscriptionProps.EmailFrom = ""
            subscriptionProps.UseContentTitle = ""
            subscriptions = Nothing
            contentCollection.Add(subscriptionProps, "SubscriptionProperties", Nothing, Nothing)
            contentCollection.Add(subscriptions, "Subscriptions", Nothing, Nothing)
            ' New assets are always added to quick links and always marked as a changed file;
            ' search visibility follows the caller.
            contentCollection.Add(True, "AddToQlink", Nothing, Nothing)
            contentCollection.Add(isSearchable, "IsSearchable", Nothing, Nothing)
            contentCollection.Add(True, "FileChanged", Nothing, Nothing)

            ' If AddMultiContent returns Nothing, responses.Length throws and the caller gets the
            ' generic error below.
            responses = AddMultiContent(contentCollection)
            For i = 0 To responses.Length - 1
                ' The last response with a message sets errorCode. A message with code 0 becomes
                ' -1, so a message alone still fails: a message with code 0 yields -1, which is
                ' nonzero.
                If responses(i).ErrorMessage <> "" Then
                    errorCode = responses(i).ErrorCode
                    If responses(i).ErrorMessage <> "" And errorCode = 0 Then
                        errorCode = -1
                    End If
                End If
            Next
            If errorCode <> 0 Then
                Throw New Exception("Error occured while adding asset.")
            End If
            ' The content id is read only when there is exactly one response; otherwise 0 is
            ' returned.
            If responses IsNot Nothing AndAlso responses.Length = 1 Then
                contentId = CLng(responses(0).ContentId.ToString())
            End If
            Return contentId
        Catch ex As Exception
            ' Every failure, including the one raised above, reaches the caller as the same
            ' generic message.
            Throw New Exception("Error occured while adding asset.")
        End Try
    End Function

    ''' <summary>
    ''' Uploads a replacement asset file, if given, and updates the asset content
    ''' </summary>
    ''' <param name="inputStream">The file stream of the asset</param>
    ''' <param name="assetdata">The data of the asset</param>
    ''' <returns>The id of the content</returns>
    Public Function EditAsset(ByVal inputStream As System.IO.Stream, ByVal assetdata As AssetUpdateData) As Long
        Dim fileChanged As Boolean = False
        Dim contentData As ContentEditData
        Dim existingFileName As String = ""
        Try
            Err.Clear()
            ' The existing content supplies the asset id, so a replacement file is stored with the
            ' same asset id suffix.
            contentData = GetContentForEditing(assetdata.ContentId)
            If (contentData IsNot Nothing) Then
                assetdata.AssetId = CType(contentData, ContentBaseData).AssetData.Id
                Dim contentRW As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                existingFileName = contentRW.GetAssetFileName(assetdata.AssetId)
                If (inputStream IsNot Nothing AndAlso assetdata.FileName IsNot Nothing AndAlso assetdata.FileName.Length > 0) Then
                    fileChanged = True
                    ' A replacement must keep the existing extension, in any letter case. For
                    ' example, existing "a.PDF" accepts "b.pdf" but rejects "b.docx".
                    If (Path.GetExtension(existingFileName).ToLower() <> Path.GetExtension(assetdata.FileName.ToLower())) Then
                        Throw New Exception(GetMessage("lbl invalid file type"))
                    End If
                Else
                    ' Without a new stream, the stored file name is reused and nothing is
                    ' uploaded.
                    assetdata.FileName = existingFileName
                End If
                If fileChanged Then
                    Dim webSharePath As String = Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.WebSharePath
                    If (Not Path.IsPathRooted(webSharePath)) Then
                        webSharePath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() & webSharePath
                    End If
                    ' The path follows the same rule as AddAsset: share path, file name, then
                    ' asset id with no separator. A new file name therefore gives a different
                    ' stored path.
                    Dim filePath As String = webSharePath & Path.GetFileName(assetdata.FileName) & assetdata.AssetId
                    Jallavik.Storage.StorageClient.Context.File.UploadStream(inputStream, filePath)
                End If
                ' pEditAsset receives fileChanged and the loaded content so it can tell a
                ' metadata-only edit from a file replacement.
                Return pEditAsset(assetdata, fileChanged, contentData)
            Else
                Throw New Exception(GetMessage("Invalid Content Id"))
            End If
        Catch ex As Exception
            ' Error number -2147467259 gets the same upload-size message as in AddAsset; other
            ' errors go to ThrowException, and 0 is returned only if that call returns.
            If (Err.Number <> 0 AndAlso -2147467259 = Err.Number) Then
                Throw New Exception("Error: The file being uploaded is larger than what is allowed in the IIS. " & "Please change the ASPMaxRequestEntityAllowed to a larger number in the metabase.xml file (usually located in c:\windows\system32\inetsrv). " & vbCrLf & "<br/>")
            End If
            EkException.ThrowException(ex)
            Return 0
        End Try
    End Function

End Class
