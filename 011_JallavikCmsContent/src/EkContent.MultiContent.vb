' Creates CMS content items in bulk from a set of uploaded assets. AddMultiContent checks folder
' add permission and resolves asset supertypes. It drops the request mode to check-in when
' required metadata or taxonomy is missing. It then registers the assets through
' CreateMultipleDocuments, optionally splitting them first with AnalyzeDataForPdf according to the
' mode and the folder's PDF/HTML publish flags, and passes each batch to CreateCMSContent.
' CreateCMSContent adds and checks in one content item per successful asset and, when publishing,
' routes it to an approval task or a submission. One request Collection is shared and rewritten
' along the way, and the results are merged into a single ContentResponseData array.
Imports System.IO
Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Content.Calendar
Imports Jallavik.Cms.User.EkUserGroup
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Sync

Imports Jallavik.Cms.Search.Expressions
Imports Jallavik.Cms.Search.Fields
Imports Jallavik.Cms.Search.Helpers
Imports Jallavik.Cms.Common.Search
Imports Jallavik.Cms.Search

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Splits assets into a PDF group and a non-PDF group and returns them in a Collection keyed
    ''' "PdfItem"/"PdfAssetIds" and "NonPdfItem"/"NonPdfAssetIds". A key pair is added only when its
    ''' group is non-empty, so a null or empty input gives an empty Collection. Order is kept within
    ''' each group: with three assets where only the second is an office document, PdfItem has one
    ''' entry and NonPdfItem has the first and third.
    ''' </summary>
    Private Function AnalyzeDataForPdf(ByVal data() As AssetData) As Collection
        Dim i As Integer = 0
        Dim result As New Collection
        Dim pdfItems() As AssetData = Nothing
        Dim nonPdfItems() As AssetData = Nothing
        Dim pdfCount As Integer = 0
        Dim nonPdfCount As Integer = 0
        Dim pdfAssetIds() As String = Nothing
        Dim nonPdfAssetIds() As String = Nothing
        Dim j As Integer = 0
        Dim assetInfo() As AssetInfoData = Nothing
        ' The asset-management type list is fetched once and every asset is compared against all
        ' of it. Each entry must cast to AssetSuperTypeData, or the comparison below throws.
        assetInfo = New Jallavik.Cms.DataIO.EkSiteRW(m_RequestInfo).GetAssetMgtInfo(False, -1)
        If Not IsNothing(data) Then
            For i = 0 To data.Length - 1
                For j = 0 To assetInfo.Length - 1
                    ' An asset matches on its first pass through this loop if its extension is an
                    ' office document, because Or evaluates both sides whatever j is. Otherwise it
                    ' matches only a type whose Capabilities is "pubpdf". If the type list is
                    ' empty, the loop body never runs and nothing is marked here.
                    If (data(i).Type = CType(assetInfo(j), AssetSuperTypeData).TypeId AndAlso assetInfo(j).Capabilities.ToLower() = "pubpdf") Or ASM.AssetConfig.ConfigManager.IsOfficeDoc(data(i).FileExtension) Then
                        ' The flag and the type are changed on the caller's own AssetData objects,
                        ' so the marking stays visible after this method returns.
                        data(i).PublishPdfActive = True
                        data(i).Type = 101
                        Exit For
                    End If
                Next
                ' An asset that already had PublishPdfActive set on input also lands in the PDF
                ' group, even without a match above.
                If data(i).PublishPdfActive Then
                    ' Each item and its id are appended at the same index, growing both arrays by
                    ' one, so the item and id arrays always have equal length.
                    ReDim Preserve pdfItems(pdfCount)
                    ReDim Preserve pdfAssetIds(pdfCount)
                    pdfItems(pdfCount) = data(i)
                    pdfAssetIds(pdfCount) = data(i).Id
                    pdfCount = pdfCount + 1
                Else
                    ReDim Preserve nonPdfItems(nonPdfCount)
                    ReDim Preserve nonPdfAssetIds(nonPdfCount)
                    nonPdfItems(nonPdfCount) = data(i)
                    nonPdfAssetIds(nonPdfCount) = data(i).Id
                    nonPdfCount = nonPdfCount + 1
                End If
            Next
        End If
        If Not IsNothing(pdfItems) AndAlso pdfItems.Length > 0 Then
            result.Add(pdfItems, "PdfItem")
            result.Add(pdfAssetIds, "PdfAssetIds")
        End If
        If Not IsNothing(nonPdfItems) AndAlso nonPdfItems.Length > 0 Then
            result.Add(nonPdfItems, "NonPdfItem")
            result.Add(nonPdfAssetIds, "NonPdfAssetIds")
        End If
        Return result
    End Function

    ' implement a function to call AddNewContent and then call CreateMultipleDocuments with appropriate flags
    Function AddMultiContent(ByVal reqData As Collection) As ContentResponseData()
        ' Returns one ContentResponseData per registered asset, with the PDF group first. If any
        ' step throws, it returns a single error entry instead.
        Dim m_refContApi As Jallavik.Cms.DataIO.EkContentRW = Nothing
        Dim resData() As ContentResponseData = Nothing
        Dim resMultiData() As ContentResponseData = Nothing
        Dim resNonMultiData() As ContentResponseData = Nothing
        Dim assetData() As AssetData = Nothing
        Dim counter As Integer = 0
        Dim folderInfoColl As Collection = Nothing
        Dim publishPdfActive As Boolean = False
        Dim publishHtmlActive As Boolean = False
        Dim reColl As Collection
        Dim dc As Collection
        Dim analyzedCollection As Collection = Nothing

        Try
            reqData.Add("AssetProcessed", True)
            ' Add permission on the target folder is checked before any asset is touched. A
            ' refusal throws, and the Catch below turns it into the single error entry.
            If (Not IsAllowed(CLng(reqData.Item("FolderID")), 0, "folder", "Add", 0)) Then
                EkException.ThrowException(New Exception(GetMessage("com: user does not have permission")))
            End If

            ' assetData refers to the same array stored under "AssetInfo", so the supertype
            ' resolution below also affects later reads of reqData("AssetInfo").
            assetData = CType(reqData.Item("AssetInfo"), AssetData())
            m_refContApi = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            m_refContApi.DetermineAssetSupertype(assetData)

            'for all meta look checks
            reColl = GetFieldsByFolder(CType(reqData.Item("FolderID"), Long), CType(reqData.Item("ContentLanguage"), Integer))
            ' A required field with no non-empty default must have a value in ContentMetadata. The
            ' first one missing forces the mode to "checkin" and ends the scan. The request must
            ' already hold a "Mode" key, because Collection.Remove throws on a missing key.
            If Not reColl Is Nothing Then
                For Each dc In reColl
                    If Convert.ToBoolean(dc("Required")) Then
                        If Not Common.EkFunctions.DoesKeyExist(dc, "DefaultValue") OrElse dc("DefaultValue").ToString() = "" Then
                            If Not (Common.EkFunctions.DoesKeyExist(reqData, "ContentMetadata")) OrElse reqData("ContentMetadata") Is Nothing Then
                                reqData.Remove("Mode")
                                reqData.Add("checkin", "Mode")
                                Exit For
                            Else
                                If Not MetaDataExists(reqData("ContentMetadata"), CType(dc("CustomFieldID"), Long)) Then
                                    reqData.Remove("Mode")
                                    reqData.Add("checkin", "Mode")
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next dc
            End If

            'for taxonomy check
            If DoesFolderRequireTaxonomy(CType(reqData("FolderId"), Long), CType(reqData("ContentLanguage"), Integer)) Then
                ' Only an explicitly empty Taxonomy value forces check-in. When the key is absent
                ' the mode is left as it is.
                If Common.EkFunctions.DoesKeyExist(reqData, "Taxonomy") AndAlso reqData("Taxonomy") = "" Then
                    reqData.Remove("Mode")
                    reqData.Add("checkin", "Mode")
                End If

            End If

            ' From here the folder info must contain "PrivateContent", because every publish
            ' branch reads it without checking.
            If reqData("Mode") = "publish" Then
                folderInfoColl = m_refContApi.GetFolderInfov2_0(CType(reqData("FolderId"), Long), False, False, False)
                If folderInfoColl.Count > 0 AndAlso Common.EkFunctions.DoesKeyExist(folderInfoColl, "PublishPdfActive") Then
                    publishPdfActive = CType(folderInfoColl("PublishPdfActive"), Boolean)
                End If
                If folderInfoColl.Count > 0 AndAlso Common.EkFunctions.DoesKeyExist(folderInfoColl, "PublishHtmlActive") Then
                    publishHtmlActive = CType(folderInfoColl("PublishHtmlActive"), Boolean)
                End If
                ' The PDF flag takes precedence, so a folder with both flags set is handled only
                ' by this branch.
                If publishPdfActive Then
                    analyzedCollection = AnalyzeDataForPdf(assetData)
                    If Common.EkFunctions.DoesKeyExist(analyzedCollection, "PdfItem") Then
                        ' The PDF subset replaces "AssetInfo" and "AssetIds" before
                        ' CreateCMSContent runs. That method matches its response array to the
                        ' asset array by index, so both must list the same assets in the same
                        ' order.
                        resMultiData = CType(m_refContApi.CreateMultipleDocuments(CType(analyzedCollection("PdfItem"), AssetData()), "PDF", CType(folderInfoColl("PrivateContent"), Integer), CType(reqData("FolderId"), Long)), ContentResponseData())
                        reqData.Remove("AssetInfo")
                        reqData.Remove("AssetIds")
                        reqData.Add(analyzedCollection("PdfItem"), "AssetInfo")
                        reqData.Add(analyzedCollection("PdfAssetIds"), "AssetIds")
                        CreateCMSContent(reqData, resMultiData)
                    End If
                    ' The non-PDF subset then replaces the keys again, which is why the removals
                    ' above must happen before each Add; Collection.Add throws on a duplicate key.
                    If Common.EkFunctions.DoesKeyExist(analyzedCollection, "NonPdfItem") Then
                        resNonMultiData = CType(m_refContApi.CreateMultipleDocuments(CType(analyzedCollection("NonPdfItem"), AssetData()), "A", CType(folderInfoColl("PrivateContent"), Integer), CType(reqData("FolderId"), Long)), ContentResponseData())
                        reqData.Remove("AssetInfo")
                        reqData.Remove("AssetIds")
                        reqData.Add(analyzedCollection("NonPdfItem"), "AssetInfo")
                        reqData.Add(analyzedCollection("NonPdfAssetIds"), "AssetIds")
                        CreateCMSContent(reqData, resNonMultiData)
                    End If
                ElseIf publishHtmlActive Then
                    ' Same split as the PDF branch, but the marked group is registered with the
                    ' "HTML" flag instead of "PDF".
                    analyzedCollection = AnalyzeDataForPdf(assetData)
                    If Common.EkFunctions.DoesKeyExist(analyzedCollection, "PdfItem") Then
                        resMultiData = CType(m_refContApi.CreateMultipleDocuments(CType(analyzedCollection("PdfItem"), AssetData()), "HTML", CType(folderInfoColl("PrivateContent"), Integer), CType(reqData("FolderId"), Long)), ContentResponseData())
                        reqData.Remove("AssetInfo")
                        reqData.Remove("AssetIds")
                        reqData.Add(analyzedCollection("PdfItem"), "AssetInfo")
                        reqData.Add(analyzedCollection("PdfAssetIds"), "AssetIds")
                        CreateCMSContent(reqData, resMultiData)
                    End If

                    If Common.EkFunctions.DoesKeyExist(analyzedCollection, "NonPdfItem") Then
                        resNonMultiData = CType(m_refContApi.CreateMultipleDocuments(CType(analyzedCollection("NonPdfItem"), AssetData()), "A", CType(folderInfoColl("PrivateContent"), Integer), CType(reqData("FolderId"), Long)), ContentResponseData())
                        reqData.Remove("AssetInfo")
                        reqData.Remove("AssetIds")
                        reqData.Add(analyzedCollection("NonPdfItem"), "AssetInfo")
                        reqData.Add(analyzedCollection("NonPdfAssetIds"), "AssetIds")
                        CreateCMSContent(reqData, resNonMultiData)
                    End If
                Else
                    ' With neither folder flag set, all assets are registered in one call with no
                    ' split.
                    resNonMultiData = CType(m_refContApi.CreateMultipleDocuments(CType(reqData("AssetInfo"), AssetData()), "A", CType(folderInfoColl("PrivateContent"), Integer), CType(reqData("FolderId"), Long)), ContentResponseData())
                    CreateCMSContent(reqData, resNonMultiData)
                End If
            ElseIf reqData("Mode").ToString.ToLower = "save" Then
                ' Save mode registers with its own flag and a private value of 0, without reading
                ' folder info.
                resNonMultiData = CType(m_refContApi.CreateMultipleDocuments(CType(reqData("AssetInfo"), AssetData()), "O", 0, CType(reqData("FolderId"), Long)), ContentResponseData())
                CreateCMSContent(reqData, resNonMultiData)
            Else
                ' Every other mode, including the "checkin" forced by the checks above, takes this
                ' path.
                resNonMultiData = CType(m_refContApi.CreateMultipleDocuments(CType(reqData("AssetInfo"), AssetData()), "I", 0, CType(reqData("FolderId"), Long)), ContentResponseData())
                CreateCMSContent(reqData, resNonMultiData)
            End If

            ' Merges the results, PDF group first and non-PDF group appended after it. For
            ' example, 2 PDF and 3 non-PDF results give indices 0–1 and 2–4. ContentId is read
            ' back here because CreateCMSContent writes it into these same response objects. If
            ' neither batch produced results, resData stays Nothing and Nothing is returned.
            counter = 0
            If (Not IsNothing(resMultiData)) Then
                For counter = 0 To resMultiData.Length - 1
                    ReDim Preserve resData(counter)
                    resData.SetValue(New ContentResponseData(), counter)
                    resData(counter).AssetVersion = resMultiData(counter).AssetVersion
                    resData(counter).ErrorMessage = resMultiData(counter).ErrorMessage
                    resData(counter).ContentId = resMultiData(counter).ContentId
                Next
            End If

            If (Not IsNothing(resNonMultiData) AndAlso Not IsNothing(resData)) Then
                ' start begins at the PDF count and advances once per non-PDF item, so each
                ' iteration grows the array by one.
                Dim start As Integer = resData.Length
                For counter = 0 To resNonMultiData.Length - 1
                    ReDim Preserve resData(start)
                    resData.SetValue(New ContentResponseData(), start)
                    resData(start).AssetVersion = resNonMultiData(counter).AssetVersion
                    resData(start).ErrorMessage = resNonMultiData(counter).ErrorMessage
                    resData(start).ContentId = resNonMultiData(counter).ContentId
                    start = start + 1
                Next
            ElseIf (Not IsNothing(resNonMultiData)) Then
                For counter = 0 To resNonMultiData.Length - 1
                    ReDim Preserve resData(counter)
                    resData.SetValue(New ContentResponseData(), counter)
                    resData(counter).AssetVersion = resNonMultiData(counter).AssetVersion
                    resData(counter).ErrorMessage = resNonMultiData(counter).ErrorMessage
                    resData(counter).ContentId = resNonMultiData(counter).ContentId
                Next
            End If

        Catch ex As Exception
            ' Any exception gives a one-element array with the message, AssetVersion "?" and
            ' ErrorCode -1. Content already added before the failure is not undone here.
            resData = Nothing
            ReDim resData(0)
            resData.SetValue(New ContentResponseData(), 0)
            resData(0).ErrorMessage = ex.Message
            resData(0).AssetVersion = "?"
            resData(0).ErrorCode = -1
        End Try
        Return resData
    End Function

    ''' <summary>
    ''' Walks the metadata collection late-bound, from index 1 through Count. Each entry's first
    ''' element is read as a field id. Returns True on the first id equal to metaId and False when
    ''' none match or the collection is empty.
    ''' </summary>
    Function MetaDataExists(ByVal metaDataCol As Object, ByVal metaId As Long) As Boolean
        Try
            Dim mtCol As Object
            Dim i As Long
            Dim count As Long = metaDataCol.Count
            For i = 1 To count
                mtCol = metaDataCol(i)
                If metaId = CLng(mtCol(1)) Then 'metadata with metaId was passed 
                    Return True
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Return False
    End Function

    Function CreateMediaXML(ByVal assetData As AssetData, ByVal folderID As Long) As String
        Dim xmlstr As String = ""
        Try
            Dim m_refContApi As Jallavik.Cms.DataIO.EkContentRW = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' Passes empty strings for the last two arguments. Any failure is handed to
            ' EkException.ThrowException.
            xmlstr = m_refContApi.CreateMediaXML(assetData, folderID, "", "")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return xmlstr
    End Function

    ''' <summary>
    ''' Adds one content item per asset in reqData("AssetInfo"). resData must line up with that
    ''' array by index, and each successful entry gets its ContentId written back in place.
    ''' </summary>
    Private Sub CreateCMSContent(ByVal reqData As Collection, ByVal resData() As ContentResponseData)
        Dim m_refContApi As Jallavik.Cms.DataIO.EkContentRW
        Dim resVersion() As String
        Dim contentTitle As String = ""
        Dim contentHTML As String = ""
        Dim assetDataInfo() As AssetData
        Dim i As Integer = 0
        Dim newid As Long = 0

        Dim task As EkTask

        Dim sTaskTitle As String = ""
        Dim m_refSiteApi As Jallavik.Cms.DataIO.EkSiteRW
        Dim siteVariables As Hashtable
        Dim sBaseTitle As String = reqData("ContentTitle")

        ' A failed registration contributes an empty version, so this array stays the same length
        ' as resData and the asset ids.
        ReDim resVersion(resData.Length - 1)
        assetDataInfo = CType(reqData("AssetInfo"), AssetData())
        For i = 0 To resData.Length - 1
            If resData(i).ErrorMessage = "" Then
                resVersion(i) = resData(i).AssetVersion
            Else
                resVersion(i) = ""
            End If
        Next
        m_refContApi = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        ' Staging offline view UI is always built. Publish mode also builds live publish and live
        ' offline views. Collection keys are case-insensitive, so "assetIds" below reads the same
        ' entry as "AssetIds".
        m_refContApi.GetMultipleViewUI(CType(reqData("AssetIds"), String()), resVersion, EnUiType.Offline, EnInstanceType.Staging)
        If reqData("Mode") = "publish" Then
            m_refContApi.GetMultipleViewUI(CType(reqData("assetIds"), String()), resVersion, EnUiType.Publish, EnInstanceType.Live)
            m_refContApi.GetMultipleViewUI(CType(reqData("assetIds"), String()), resVersion, EnUiType.Offline, EnInstanceType.Live)
        End If
        MultiProcessed = True

        If Not IsNothing(assetDataInfo) Then
            For i = 0 To assetDataInfo.Length - 1
                ' Assets whose registration reported an error are skipped: no content is created
                ' and their ContentId is left untouched.
                If resData(i).ErrorMessage = "" Then
                    contentHTML = ""
                    contentTitle = sBaseTitle
                    ' With no base title, the file name without its extension is used. It is made
                    ' unique in the folder only when FolderID parses to a non-negative number, so
                    ' "report.pdf" yields "report" passed to getUniqueAssetTitle.
                    If contentTitle = "" Then
                        Dim iFolderID As Long = -1
                        contentTitle = Path.GetFileNameWithoutExtension(assetDataInfo(i).FileName)
                        If (EkFunctions.DoesKeyExist(reqData, "FolderID")) Then
                            If (Long.TryParse(reqData("FolderID"), iFolderID)) Then
                                If (iFolderID >= 0) Then
                                    contentTitle = getUniqueAssetTitle(contentTitle, iFolderID, "-1", 1)
                                End If
                            End If
                        End If
                    End If
                    ' Every per-asset key is removed before it is re-added, because Collection.Add
                    ' throws on an existing key and the same request is reused for each asset.
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "ContentType") Then
                        reqData.Remove("ContentType")
                    End If
                    ' The type is re-derived from the file extension, overriding any earlier
                    ' value. When no check matches, the existing Type is kept.
                    If ASM.AssetConfig.ConfigManager.IsOfficeDoc(ASM.AssetConfig.ConfigManager.GetExtensionFromName(assetDataInfo(i).FileName)) Then
                        assetDataInfo(i).Type = 101
                    ElseIf ASM.AssetConfig.ConfigManager.IsImageAsset(ASM.AssetConfig.ConfigManager.GetExtensionFromName(assetDataInfo(i).FileName)) Then
                        assetDataInfo(i).Type = 106
                    ElseIf ASM.AssetConfig.ConfigManager.IsMultiMediaDoc(ASM.AssetConfig.ConfigManager.GetExtensionFromName(assetDataInfo(i).FileName)) Then
                        assetDataInfo(i).Type = 104
                    End If
                    reqData.Add(assetDataInfo(i).Type, "ContentType") ' file based content
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "ContentTitle") Then
                        reqData.Remove("ContentTitle")
                    End If
                    reqData.Add(contentTitle, "ContentTitle")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "AssetId") Then
                        reqData.Remove("AssetId")
                    End If
                    reqData.Add(assetDataInfo(i).Id, "AssetId")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "AssetVersion") Then
                        reqData.Remove("AssetVersion")
                    End If
                    reqData.Add(resData(i).AssetVersion, "AssetVersion")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "AssetFileName") Then
                        reqData.Remove("AssetFileName")
                    End If
                    reqData.Add(assetDataInfo(i).FileName, "AssetFileName")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "MimeType") Then
                        reqData.Remove("MimeType")
                    End If
                    reqData.Add(ASM.AssetConfig.ConfigManager.GetMimeTypeForExt(ASM.AssetConfig.ConfigManager.GetExtensionFromName(assetDataInfo(i).FileName)), "MimeType")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "FileExtension") Then
                        reqData.Remove("FileExtension")
                    End If
                    reqData.Add(assetDataInfo(i).FileExtension, "FileExtension")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "ImageUrl") Then
                        reqData.Remove("ImageUrl")
                    End If
                    reqData.Add(assetDataInfo(i).ImageUrl, "ImageUrl")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "AssetUrl") Then
                        reqData.Remove("AssetUrl")
                    End If
                    ' AssetUrl stays empty unless publishing, in which case it holds the asset's
                    ' publish file name.
                    If reqData("Mode") <> "publish" Then
                        reqData.Add("", "AssetUrl")
                    Else
                        reqData.Add(m_refContApi.GetPublishFileName(assetDataInfo(i).Id), "AssetUrl")
                    End If
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "ContentHtml") Then
                        reqData.Remove("ContentHtml")
                    End If
                    ' contentHTML is always empty at this point, so ContentHtml and MediaText are
                    ' both stored as empty strings.
                    reqData.Add(contentHTML, "ContentHtml")
                    'for search indexing
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "MediaText") Then
                        reqData.Remove("MediaText")
                    End If
                    reqData.Add(contentHTML, "MediaText")
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "ContentText") Then
                        reqData.Remove("ContentText")
                    End If
                    ' ContentText is the teaser with its HTML stripped, or an empty string when
                    ' there is no teaser.
                    If EkFunctions.DoesKeyExist(reqData, "ContentTeaser") AndAlso Not IsNothing(reqData("ContentTeaser")) Then
                        reqData.Add(EkFunctions.RemoveHTML(reqData("ContentTeaser")), "ContentText")
                    Else
                        reqData.Add("", "ContentText")
                    End If
                    ' Save mode leaves the new content checked out; every other mode checks it in
                    ' right away.
                    newid = AddNewContentv2_0(reqData)
                    If reqData("Mode").ToString.ToLower <> "save" Then
                        CheckIn(newid, "")
                    End If
                    resData(i).ContentId = newid

                    If EkFunctions.DoesKeyExist(reqData, "SubscriptionProperties") Then
                        Dim subscriptionProperties As New SubscriptionPropertiesData()
                        subscriptionProperties = CType(reqData.Item("SubscriptionProperties"), SubscriptionPropertiesData)
                        ' break inheritance
                        If (subscriptionProperties.BreakInheritance) Then
                            UpdateSubscriptionPropertiesForContent(newid, subscriptionProperties)

                            ' update subscriptions associated with the content
                            If EkFunctions.DoesKeyExist(reqData, "Subscriptions") Then
                                UpdateSubscriptionsForContent(newid, CType(reqData.Item("Subscriptions"), Collection))
                            End If
                        End If
                    End If

                    If reqData("Mode") = "publish" Then
                        m_refSiteApi = New Jallavik.Cms.DataIO.EkSiteRW(m_RequestInfo)
                        siteVariables = m_refSiteApi.GetSiteVariables()
                        Dim iContApprovalUserGrpID As Long = 0
                        Dim fldFolderInfoColl As New Collection
                        Dim iFolderID As Long

                        ' The approval group is looked up only when FolderID parses to a
                        ' non-negative number; otherwise the group id stays 0 and the content is
                        ' submitted directly.
                        If (EkFunctions.DoesKeyExist(reqData, "FolderID")) Then
                            If (Long.TryParse(reqData("FolderID"), iFolderID)) Then
                                If (iFolderID >= 0) Then
                                    iContApprovalUserGrpID = CType(GetFolderPreapprovalGroup(CType(reqData("FolderID"), Long))("UserGroupID"), Long)
                                End If
                            End If
                        End If

                        If iContApprovalUserGrpID > 0 Then
                            ' A task is created only when "CreateTask" exists with an empty value.
                            ' A missing key, or one holding any other value, falls through to
                            ' direct submission.
                            If (EkFunctions.DoesKeyExist(reqData, "CreateTask") AndAlso (reqData("CreateTask") = "")) Then
                                task = New EkTask(m_RequestInfo)

                                ' The title joins the per-asset title, the new id and "_Task", and
                                ' adds the language id when it is not 1. For example, "Report", id
                                ' 512 and language 1033 give "Report512_Task1033".
                                If m_RequestInfo.ContentLanguage = 1 Then
                                    sTaskTitle = reqData("ContentTitle") & newid & "_Task"
                                Else
                                    sTaskTitle = reqData("ContentTitle") & newid & "_Task" & m_RequestInfo.ContentLanguage
                                End If

                                task.ContentLanguage = m_RequestInfo.ContentLanguage
                                task.LanguageID = m_RequestInfo.ContentLanguage

                                ' If a task already exists for this content it is submitted
                                ' instead. After a new task is added, the content state is set to
                                ' "T".
                                If (Not (task.IsTaskAlreadyCreated(newid))) Then
                                    task.TaskTitle = sTaskTitle
                                    task.AssignToUserGroupID = iContApprovalUserGrpID
                                    task.AssignedByUserID = m_RequestInfo.UserId
                                    task.State = TaskState.Assigned
                                    task.ContentID = newid
                                    task.Priority = TaskPriority.Medium
                                    task.CreatedByUserID = m_RequestInfo.UserId
                                    task.ContentLanguage = m_RequestInfo.ContentLanguage
                                    task.LanguageID = m_RequestInfo.ContentLanguage
                                    task.AddTask()
                                    SetContentState(newid, "T")
                                Else
                                    SubmitForPublicationv2_0(newid, reqData("FolderID"), "")
                                End If
                            Else
                                SubmitForPublicationv2_0(newid, reqData("FolderID"), "")
                            End If

                        Else
                            SubmitForPublicationv2_0(newid, reqData("FolderID"), "")
                        End If 'END -- If (iContApprovalUserGrpID)

                        ' Add to MyCollection/MyMenu
                        Dim addToCollType As String
                        Dim collType As String
                        ' In publish mode both keys must be present, because reading a missing key
                        ' from a Collection throws. "menu" adds a content link to the named menu;
                        ' any other value adds the item to the named collection. Either happens
                        ' only when the name is non-empty.
                        addToCollType = reqData.Item("AddToCollectionType")
                        collType = reqData.Item("MyCollection")
                        If (addToCollType = "menu") Then
                            If (collType <> "") Then
                                Dim contLink As New Collection
                                contLink.Add(newid, "ItemID")
                                contLink.Add("content", "ItemType")
                                contLink.Add("self", "ItemTarget")
                                contLink.Add("", "ItemLink")
                                contLink.Add("", "ItemTitle")
                                contLink.Add("", "ItemDescription")
                                AddItemToEcmMenu(collType, contLink)
                            End If
                        Else
                            If (collType <> "") Then
                                AddItemToEcmCollection(collType, newid, m_RequestInfo.ContentLanguage)
                            End If
                        End If
                    End If
                End If
                ' This cleanup also runs for skipped assets. Restoring the base title matters: the
                ' next asset, or the caller's second batch, must start from the original title
                ' rather than the one derived from the previous file name.
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "AssetId") Then
                    reqData.Remove("AssetId")
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "AssetVersion") Then
                    reqData.Remove("AssetVersion")
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "AssetFileName") Then
                    reqData.Remove("AssetFileName")
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(reqData, "ContentTitle") Then
                    reqData.Remove("ContentTitle")
                    reqData.Add(sBaseTitle, "ContentTitle")
                End If
            Next
        End If
        m_refContApi = Nothing

    End Sub

End Class
