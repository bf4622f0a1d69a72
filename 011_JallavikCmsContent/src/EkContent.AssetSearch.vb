' Edits existing assets and searches assets, and both flows run through the content data layer.
' The edit path builds a keyed Collection of save parameters from the update and from the current
' content data. It then checks the item out, saves it, and depending on a mode checks it in and
' submits it for publication. Both search methods rewrite the ByRef request in place, fetch raw
' results, and keep only items that pass the go-live and private-content checks, in a compacted
' array capped by MaxNumber. SearchAssets can then append library items from
' InternalLibrarySearchEx, filtered by library type and target folders. The rest is a
' thumbnail-path helper and a pass-through for content types.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Jallavik.Cms.Utilities
Imports System.Web
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.Common
Imports Jallavik.ASM.AssetConfig
#End Region

Partial Public Class EkContent

#Region "Member Variables"

#Region "Objects"

#End Region

#End Region

#Region "Add"


    ''' <summary>
    ''' Updates an existing asset and then saves, checks in or submits it for publication, depending on its status.
    ''' </summary>
    ''' <param name="assetdata">The new asset data.</param>
    ''' <param name="fileChanged">Whether the asset file itself was changed.</param>
    ''' <param name="contenteditdata">The current content data of the asset.</param>
    ''' <returns>-1 if the last step succeeded, otherwise 0</returns>
    Private Function pEditAsset(ByVal assetdata As Jallavik.Cms.AssetUpdateData, ByVal fileChanged As Boolean, ByVal contenteditdata As ContentEditData) As Long

        Dim iContentId As Long = 0

        Dim filepath() As String
        Dim keys() As String
        Dim values() As String
        Dim ext() As String

        Dim i As Integer = 0
        Dim assettype As Integer = 0
        Dim property_valuesCol As New Microsoft.VisualBasic.Collection
        Dim params As New Microsoft.VisualBasic.Collection
        ' The mode decides which steps run after the save: "save" only saves, "checkin" also
        ' checks in, and the default "publish" also submits for publication.
        Dim sModeValue As String = "publish"

        Dim startdate As String = ""
        Dim enddate As String = ""

        'load meta values into array
        Dim metaValue(3) As String
        ' Despite its name, this ends up holding the content's subscriptions from
        ' GetSubscriptionsForContent, not metadata.
        Dim metaColl As New Microsoft.VisualBasic.Collection
        Dim iResult As Long = 0

        Try

            ' This is an exact type comparison, so a class derived from LocalizableAssetUpdateData
            ' does not match and keeps the "publish" mode. Any status other than "O" or "I" also
            ' keeps "publish".
            If assetdata.GetType() Is GetType(Jallavik.Cms.Localization.LocalizableAssetUpdateData) Then
                Dim ldataStatus As String = DirectCast(assetdata, Jallavik.Cms.Localization.LocalizableAssetUpdateData).Status
                Select Case ldataStatus
                    Case "O" 'checked out,
                        sModeValue = "save"
                    Case "I" 'checked it, live
                        sModeValue = "checkin"
                End Select
            End If

            ' These are one-element arrays, and only index 0 of each is read when the parameters
            ' are built.
            filepath = {System.IO.Path.GetFileName(assetdata.FileName)}
            keys = {assetdata.AssetId}
            values = {ConfigManager.GetMimeTypeForExt(ConfigManager.GetExtensionFromName(assetdata.FileName))}
            ext = {System.IO.Path.GetExtension(assetdata.FileName)}

            ' Collection.Add takes the item first and the key second, and a repeated key throws.
            ' The first five keys come from EkConstants.m_AssetInfoKeys, and the second key gets
            ' an empty value.
            params.Add(keys(0), Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys(0))
            params.Add("", Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys(1))
            params.Add(filepath(0), Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys(2))
            params.Add(values(0), Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys(3))
            params.Add(ext(0), Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys(4))
            Dim sTaxonomyIds As String = assetdata.TaxonomyTreeIds
            ' A single trailing comma is stripped after trimming. For example, " 12,34, " becomes
            ' "12,34". The result is also trimmed even when there is no comma to strip.
            If sTaxonomyIds.Trim.EndsWith(",") Then
                sTaxonomyIds = sTaxonomyIds.Trim.Substring(0, sTaxonomyIds.Trim.Length - 1)
            End If
            params.Add(sTaxonomyIds, "Taxonomy")

            If Not assetdata.MetaData Is Nothing Then

                ' Each metadata entry becomes a four-slot string array: slot 0 is unused, and
                ' slots 1 to 3 hold the type id, content id and text. Entries are keyed "0", "1",
                ' "2" and so on by loop index.
                For i = 0 To assetdata.MetaData.Length - 1

                    metaValue(1) = CStr(assetdata.MetaData(i).TypeId)
                    metaValue(2) = CStr(assetdata.MetaData(i).ContentId)
                    metaValue(3) = assetdata.MetaData(i).Text

                    property_valuesCol.Add(metaValue, i.ToString)
                    ' A fresh array is needed each pass because the Collection stores the array
                    ' reference. Refilling one array would leave every entry showing the last
                    ' item's values.
                    metaValue = New String(3) {}
                Next
                ' An empty MetaData array is passed on as Nothing, the same as a missing one,
                ' rather than as an empty collection.
                If property_valuesCol.Count > 0 Then
                    params.Add(property_valuesCol, "ContentMetadata")
                Else
                    params.Add(Nothing, "ContentMetadata")
                End If
            Else
                params.Add(Nothing, "ContentMetadata")
            End If

            ' The content type always comes from the current content data, never from the update.
            assettype = 0
            assettype = contenteditdata.ContType
            params.Add(assetdata.Teaser, "ContentTeaser")
            params.Add(assetdata.Comment, "Comment")
            ' An empty new title falls back to the current title.
            If assetdata.Title.Length > 0 Then
                params.Add(assetdata.Title, "ContentTitle")
            Else
                params.Add(contenteditdata.Title, "ContentTitle")
            End If

            ' A new go-live value is used only when it is non-empty and parses as a date.
            ' Otherwise the current value is kept, so "abc" leaves GoLive unchanged.
            If assetdata.GoLive <> "" AndAlso IsDate(assetdata.GoLive) Then
                startdate = CStr(EkFunctions.ReadDbDate(Trim(assetdata.GoLive)))
                params.Add(startdate, "GoLive")
            Else
                params.Add(contenteditdata.GoLive, "GoLive")
            End If

            ' EndDateAction always comes from the same source as the end date, so a new action
            ' without a valid new end date is ignored.
            If assetdata.EndDate <> "" AndAlso IsDate(assetdata.EndDate) Then
                enddate = CStr(EkFunctions.ReadDbDate(Trim(assetdata.EndDate)))
                params.Add(enddate, "EndDate")
                params.Add(assetdata.EndDateAction, "EndDateAction")
            Else
                params.Add(contenteditdata.EndDate, "EndDate")
                params.Add(contenteditdata.EndDateAction, "EndDateAction")
            End If

            params.Add(contenteditdata.LanguageId, "ContentLanguage")
            params.Add(contenteditdata.FolderId, "FolderID")
            params.Add(contenteditdata.Html, "ContentHtml")
            params.Add(sModeValue, "Mode")
            params.Add(contenteditdata.Image, "Image")

            params.Add(contenteditdata.LockedContentLink, "LockedContentLink")
            params.Add(assetdata.ContentId, "ContentID")
            params.Add(assettype, "ContentType")
            iContentId = assetdata.ContentId
            ' When subscription properties exist, the value_string is split on ';' into positional
            ' fields. At least 15 fields are required, because a shorter string throws on indexing
            ' and ends in the outer catch.
            Dim iSubscainfo As Collection = GetSubscriptionPropertiesForContent(iContentId)
            metaColl = GetSubscriptionsForContent(iContentId)
            Dim subscriptionProperties As Jallavik.Cms.SubscriptionPropertiesData = Nothing
            If iSubscainfo.Count > 0 Then
                Dim properties() As String = iSubscainfo("value_string").ToString().Split(";"c)
                subscriptionProperties = New Jallavik.Cms.SubscriptionPropertiesData
                subscriptionProperties.BreakInheritance = CType(properties(0), Boolean)
                subscriptionProperties.NotificationType = CType(properties(1), Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes)
                subscriptionProperties.SuspendNextNotification = CType(properties(2), Boolean)
                subscriptionProperties.SendNextNotification = CType(properties(3), Boolean)
                subscriptionProperties.Subject = properties(4)
                subscriptionProperties.URL = properties(5)
                subscriptionProperties.EmailFrom = properties(6)
                subscriptionProperties.FileLocation = properties(7)
                subscriptionProperties.WebLocation = properties(8)
                subscriptionProperties.OptOutID = CInt(properties(9))
                subscriptionProperties.DefaultMessageID = CType(properties(10), Long)
                subscriptionProperties.SummaryID = CInt(properties(11))
                subscriptionProperties.ContentID = CType(properties(12), Long)
                ' UseContentTitle takes the asset's new title rather than field 13, which is
                ' skipped.
                subscriptionProperties.UseContentTitle = assetdata.Title
                subscriptionProperties.UnsubscribeID = CType(properties(14), Long)
                ' A 16th field is optional. With exactly 16 fields UseContentLink is parsed from
                ' it, and any other count sets it to 0.
                If properties.Length = 16 Then
                    subscriptionProperties.UseContentLink = CType(properties(15), Integer)
                Else
                    subscriptionProperties.UseContentLink = 0
                End If
            Else
                subscriptionProperties = Nothing
            End If

            ' Most of the remaining keys get empty placeholder values. AddToQlink is always True,
            ' and FileChanged tells the save whether the file itself changed.
            params.Add(subscriptionProperties, "SubscriptionProperties")
            params.Add(metaColl, "Subscriptions")
            params.Add("", "CreateTask")
            params.Add("", "AddToCollectionType")
            params.Add("", "MyCollection")
            params.Add("", "SearchText")
            params.Add(True, "AddToQlink")
            params.Add(contenteditdata.IsSearchable, "IsSearchable")
            params.Add(fileChanged, "FileChanged")

            ' The item is checked out before saving. iResult is overwritten by each later step, so
            ' the value returned comes from the last step that ran: the save, CheckIn or
            ' SubmitForPublicationv2_0.
            CheckContentOutv2_0(assetdata.ContentId)
            iResult = SaveContentv2_0(params)

            If sModeValue <> "save" Then
                iResult = CheckIn(assetdata.ContentId, "")
                If sModeValue <> "checkin" Then
                    iResult = SubmitForPublicationv2_0(assetdata.ContentId, assetdata.FolderId, "")
                End If
            End If

        Catch ex As Exception
            ' Only the message is kept, so callers receive a plain Exception without the original
            ' type or stack.
            Throw New Exception(ex.Message)
        End Try

        Return iResult
    End Function
#End Region


#Region "Search Assets"
    ''' <summary>
    ''' SearchRequest is ByRef and is changed in place: quotes are doubled, FolderID resolved, the
    ''' language defaulted and simple search text normalized. The caller sees all of these changes.
    ''' </summary>
    Public Function SearchAssetsOnly(ByRef SearchRequest As Jallavik.Cms.Common.SearchAssetRequest) As Jallavik.Cms.Common.SearchContentItem()

        'create search req, content filter, and context
        Dim index As Integer = 0
        Dim allowedIndex As Integer = 0
        Dim status As Integer = 0
        Dim bTaxoXMLExist As Boolean = False

        ' Each text field has single quotes doubled and is then trimmed, so "O'Neil " becomes
        ' "O''Neil". Reusing the same request doubles them again ("''" becomes "''''"), and a
        ' field left as Nothing makes Replace throw.
        Try
            'scrub search data
            SearchRequest.SearchText = SearchRequest.SearchText.Replace("'", "''").Trim()
            SearchRequest.Teaser_SearchText = SearchRequest.Teaser_SearchText.Replace("'", "''").Trim()
            SearchRequest.Title_SearchText = SearchRequest.Title_SearchText.Replace("'", "''").Trim()
            SearchRequest.Comments_SearchText = SearchRequest.Comments_SearchText.Replace("'", "''").Trim()
            SearchRequest.LastEditorsLastName_SearchText = SearchRequest.LastEditorsLastName_SearchText.Replace("'", "''").Trim()

            Dim req As New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)
            Dim tmpArr1 As Jallavik.Cms.Common.SearchContentItem() = Nothing
            Dim tmpArr2 As Jallavik.Cms.Common.SearchContentItem() = Nothing

            ' A negative FolderID means the folder is looked up by path, and a path that is not
            ' found yields -1, which is rejected below. A negative FolderID with an empty path is
            ' an error.
            If SearchRequest.FolderID < 0 Then
                If SearchRequest.FolderPath <> "" Then
                    SearchRequest.FolderID = GetFolderID(SearchRequest.FolderPath)
                Else
                    Throw New Exception("No Folder ID or Folder Path was specified.")
                End If
            End If

            If SearchRequest.FolderID = -1 Then
                Throw New Exception("com: search folder not found """ & SearchRequest.FolderPath & """")
            End If
            ' Language 0 means the current request's content language.
            If SearchRequest.ItemLanguageID = 0 Then
                SearchRequest.ItemLanguageID = Me.m_RequestInfo.ContentLanguage
            End If
            If ((SearchRequest.SearchType = EkEnumeration.SearchTypes.SimpleExact) Or (SearchRequest.SearchType = EkEnumeration.SearchTypes.Simple)) Then
                ' massage the search text before searching...
                SearchRequest.SearchText = EkFunctions.pNormalizeSearchText(SearchRequest.SearchText)
            End If
            tmpArr1 = req.SearchAssetsOnly(SearchRequest)


            If (Not (tmpArr1 Is Nothing)) Then
                ' The output starts at the input's full length and is compacted after filtering.
                tmpArr2 = New Jallavik.Cms.Common.SearchContentItem(tmpArr1.Length - 1) {}
                For index = 0 To tmpArr1.Length - 1
                    ' The cap counts kept items, not scanned ones. A MaxNumber of 0 or less means
                    ' no limit.
                    If ((allowedIndex >= SearchRequest.MaxNumber) And (SearchRequest.MaxNumber > 0)) Then
                        Exit For
                    End If
                    ' Every item starts as included, and the checks below can exclude it.
                    bTaxoXMLExist = True
                    ' Nothing entries are skipped and do not count toward the cap.
                    If (Not (tmpArr1(index) Is Nothing)) Then
                        ' CInt(True) is -1 (all bits set) and CInt(False) is 0, so each And test
                        ' is just "status <> 0" for the matching status. For example, a "D" item
                        ' with status 1 gives 1 And 0 = 0 on the first test and 1 And -1 = 1 on
                        ' the second, so it is excluded. A "P" item with status 0 stays included.
                        If (tmpArr1(index).ItemStatus = "P" Or tmpArr1(index).ItemStatus = "D") Then
                            status = CInt(pCheckGoLive(tmpArr1(index).ItemStatus, tmpArr1(index).ID, tmpArr1(index).GoLiveDate))
                            If (status And CInt(tmpArr1(index).ItemStatus <> "D")) <> 0 Then
                                bTaxoXMLExist = True
                            ElseIf (status And CInt(tmpArr1(index).ItemStatus = "D")) <> 0 Then
                                bTaxoXMLExist = False
                            End If
                        End If

                        If (bTaxoXMLExist) Then
                            ' Private items are kept only for a positive caller id that passes the
                            ' ReadOnly permission check on the content id.
                            If (tmpArr1(index).PrivateContent) Then
                                bTaxoXMLExist = False
                                If (EkFunctions.IsNumeric(m_iCallerId) AndAlso m_iCallerId > 0 AndAlso IsAllowed(tmpArr1(index).ID, 0, "content", "ReadOnly", 0) = True) Then
                                    bTaxoXMLExist = True
                                End If
                            End If
                        End If

                        If (bTaxoXMLExist) Then
                            tmpArr2(allowedIndex) = tmpArr1(index)
                            allowedIndex += 1
                        Else
                            bTaxoXMLExist = False
                        End If
                    End If
                Next
                ' If nothing passed, ReDim to upper bound -1 yields a zero-length array. Nothing
                ' is returned only when the data layer returned Nothing.
                If allowedIndex <> tmpArr1.Length Then
                    ReDim Preserve tmpArr2(allowedIndex - 1)
                End If

            Else
                tmpArr2 = Nothing
            End If
            Return tmpArr2

        Catch ex As Exception
            ' The method name is prefixed to the message, and the original exception type is
            ' dropped.
            Throw New Exception("[EkContent->SearchAssetsOnly] " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' This will search assets, assets mean images, media and pdfs
    ''' </summary>
    Public Function SearchAssets(ByRef SearchRequest As Jallavik.Cms.Common.SearchAssetRequest) As Jallavik.Cms.Common.SearchContentItem()

        'create search req, content filter, and context
        Dim index As Integer = 0
        Dim allowedIndex As Integer = 0
        Dim status As Integer = 0
        Dim bTaxoXMLExist As Boolean = False
        Dim req As Jallavik.Cms.DataIO.EkContentRW = Nothing
        Dim tmpArr1 As Jallavik.Cms.Common.SearchContentItem() = Nothing
        Dim tmpArr2 As Jallavik.Cms.Common.SearchContentItem() = Nothing
        Dim allChildFolderIDHash As Hashtable = Nothing

        Try
            'scrub search data
            SearchRequest.SearchText = SearchRequest.SearchText.Replace("'", "''").Trim()
            SearchRequest.Teaser_SearchText = SearchRequest.Teaser_SearchText.Replace("'", "''").Trim()
            SearchRequest.Title_SearchText = SearchRequest.Title_SearchText.Replace("'", "''").Trim()
            SearchRequest.Comments_SearchText = SearchRequest.Comments_SearchText.Replace("'", "''").Trim()
            SearchRequest.LastEditorsLastName_SearchText = SearchRequest.LastEditorsLastName_SearchText.Replace("'", "''").Trim()

            req = New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)

            If SearchRequest.FolderID < 0 Then
                If SearchRequest.FolderPath <> "" Then
                    SearchRequest.FolderID = GetFolderID(SearchRequest.FolderPath)
                Else
                    Throw New Exception("No Folder ID or Folder Path was specified.")
                End If
            End If

            If SearchRequest.FolderID = -1 Then
                Throw New Exception("com: search folder not found """ & SearchRequest.FolderPath & """")
            End If
            If SearchRequest.ItemLanguageID = 0 Then
                SearchRequest.ItemLanguageID = Me.m_RequestInfo.ContentLanguage
            End If
            If ((SearchRequest.SearchType = EkEnumeration.SearchTypes.SimpleExact) Or (SearchRequest.SearchType = EkEnumeration.SearchTypes.Simple)) Then
                ' massage the search text before searching...
                SearchRequest.SearchText = EkFunctions.pNormalizeSearchText(SearchRequest.SearchText)
            End If
            ' This uses FindAllChildAssetInfo instead of SearchAssetsOnly. The request preparation
            ' before it and the filtering after it match SearchAssetsOnly.
            tmpArr1 = req.FindAllChildAssetInfo(SearchRequest)


            If (Not (tmpArr1 Is Nothing)) Then
                tmpArr2 = New Jallavik.Cms.Common.SearchContentItem(tmpArr1.Length - 1) {}
                For index = 0 To tmpArr1.Length - 1
                    If ((allowedIndex >= SearchRequest.MaxNumber) And (SearchRequest.MaxNumber > 0)) Then
                        Exit For
                    End If
                    bTaxoXMLExist = True
                    If (Not (tmpArr1(index) Is Nothing)) Then
                        If (tmpArr1(index).ItemStatus = "P" Or tmpArr1(index).ItemStatus = "D") Then
                            status = CInt(pCheckGoLive(tmpArr1(index).ItemStatus, tmpArr1(index).ID, tmpArr1(index).GoLiveDate))
                            If (status And CInt(tmpArr1(index).ItemStatus <> "D")) <> 0 Then
                                bTaxoXMLExist = True
                            ElseIf (status And CInt(tmpArr1(index).ItemStatus = "D")) <> 0 Then
                                bTaxoXMLExist = False
                            End If
                        End If

                        If (bTaxoXMLExist) Then
                            If (tmpArr1(index).PrivateContent) Then
                                bTaxoXMLExist = False
                                If (EkFunctions.IsNumeric(m_iCallerId) AndAlso m_iCallerId > 0 AndAlso IsAllowed(tmpArr1(index).ID, 0, "content", "ReadOnly", 0) = True) Then
                                    bTaxoXMLExist = True
                                End If
                            End If
                        End If

                        If (bTaxoXMLExist) Then
                            tmpArr2(allowedIndex) = tmpArr1(index)
                            allowedIndex += 1
                        Else
                            bTaxoXMLExist = False
                        End If
                    End If
                Next
                If allowedIndex <> tmpArr1.Length Then
                    ReDim Preserve tmpArr2(allowedIndex - 1)
                End If

            Else
                tmpArr2 = Nothing
            End If

            'Start library content search
            If SearchRequest.SearchLibrary = True And SearchRequest.Comments_SearchText.Length = 0 And (SearchRequest.ItemStatus_SearchText Is Nothing OrElse SearchRequest.ItemStatus_SearchText.Length = 0) Then
                ' This is skipped when the asset pass has already filled MaxNumber.
                If (SearchRequest.MaxNumber = 0) Or ((SearchRequest.MaxNumber > 0) AndAlso (allowedIndex < SearchRequest.MaxNumber)) Then
                    ' When target folder names are given, a hashtable is used as a set of all
                    ' subfolder ids under FolderID for each comma-separated name. Contains is
                    ' checked before Add because Hashtable.Add throws on a duplicate key.
                    Dim bCheckingTargetFolder As Boolean = SearchRequest.TargetFolderDescriptionList.Length > 0
                    allChildFolderIDHash = New Hashtable
                    If (bCheckingTargetFolder) Then
                        'Build up a hashtable of all valid folder IDs.
                        Dim fldColl As Collection
                        Dim fldLst() As String
                        Dim fldName As String
                        Dim fldId As Long

                        fldLst = Split(SearchRequest.TargetFolderDescriptionList, ",")
                        ' Split of a non-empty string always returns at least one element, so this
                        ' stays True here.
                        bCheckingTargetFolder = (fldLst.GetLength(0) > 0)
                        For Each fldName In fldLst
                            fldColl = req.GetAllSubFolderIdsCol(SearchRequest.FolderID, fldName)
                            For Each fldId In fldColl
                                If (Not (allChildFolderIDHash.Contains(fldId))) Then
                                    allChildFolderIDHash.Add(fldId, True)
                                End If
                            Next
                        Next
                    End If
                    Dim params As New Collection
                    ' Title search text takes precedence over the general search text as the
                    ' library search term.
                    If (SearchRequest.Title_SearchText.Length <> 0) Then
                        params.Add(SearchRequest.Title_SearchText, "SearchTerm")
                    Else
                        params.Add(SearchRequest.SearchText, "SearchTerm")
                    End If

                    ' These are fixed settings for the library search, and the date filters below
                    ' are passed as strings.
                    params.Add(0, "LibTypeID")
                    params.Add(1, "SearchLink")
                    params.Add(1, "SearchTeaser")
                    params.Add(0, "UserOnlyAssets")
                    params.Add(SearchRequest.LastEditorsLastName_SearchText.ToString, "LastEditorsLastName")
                    params.Add(SearchRequest.DateCreated_SearchType.ToString, "DateCreated_SearchType")
                    params.Add(SearchRequest.DateCreated_MinSearchDate.ToString, "DateCreated_MinSearchDate")
                    params.Add(SearchRequest.DateCreated_MaxSearchDate.ToString, "DateCreated_MaxSearchDate")
                    params.Add(SearchRequest.DateModified_SearchType.ToString, "DateModified_SearchType")
                    params.Add(SearchRequest.DateModified_MinSearchDate.ToString, "DateModified_MinSearchDate")
                    params.Add(SearchRequest.DateModified_MaxSearchDate.ToString, "DateModified_MaxSearchDate")

                    Dim results As Collection = InternalLibrarySearchEx(params, SearchRequest, SearchRequest.isWorkareaSearch)
                    ' ReDim Preserve grows the array to fit every library result, and it also
                    ' works when tmpArr2 is Nothing. For example, 3 kept assets and 5 results give
                    ' upper bound 7, and unused slots are trimmed afterwards.
                    ReDim Preserve tmpArr2(allowedIndex + results.Count - 1)

                    For Each item As Microsoft.VisualBasic.Collection In results
                        Dim iParentId As Long = Convert.ToInt64(item("ParentID"))

                        ' Without target folders every result passes. Otherwise the item's
                        ' ParentID must be in the subfolder set.
                        If (Not (bCheckingTargetFolder)) OrElse (allChildFolderIDHash.Contains(iParentId)) Then
                            ' Reaching the cap ends the whole loop, but only results that pass the
                            ' folder check get this far.
                            If ((SearchRequest.MaxNumber = 0) Or ((SearchRequest.MaxNumber > 0) AndAlso (allowedIndex < SearchRequest.MaxNumber))) Then

                                ' Only library items are taken. LibTypeID 1, 2 and 3 are kept when
                                ' SearchLibraryImages, SearchLibraryFiles or
                                ' SearchLibraryHyperlinks is set, respectively.
                                If (item("ContentType") = Jallavik.Cms.Common.EkEnumeration.CMSContentType.LibraryItem) Then
                                    If ((SearchRequest.SearchLibraryImages AndAlso CType(item("LibTypeID"), Long) = 1) Or _
                                        (SearchRequest.SearchLibraryFiles AndAlso CType(item("LibTypeID"), Long) = 2) Or _
                                        (SearchRequest.SearchLibraryHyperlinks AndAlso CType(item("LibTypeID"), Long) = 3)) Then

                                        Dim sItem As New Jallavik.Cms.Common.SearchContentItem
                                        sItem.ContentType = CType(item("ContentType"), Jallavik.Cms.Common.EkEnumeration.CMSContentType)
                                        ' The ID is set only when linked content exists, and the
                                        ' teaser is read only when that ID is positive.
                                        If CType(item("ContentExist"), Boolean) Then
                                            sItem.ID = CType(item("ContentID"), Long)
                                        End If
                                        If sItem.ID > 0 Then
                                            sItem.Teaser = CType(item("ContentTeaser"), String)
                                        End If
                                        sItem.LibraryID = CType(item("LibID"), Long)
                                        sItem.LibraryParentID = CType(item("ParentID"), Long)
                                        sItem.LibraryTypeID = CType(item("LibTypeID"), Integer)
                                        sItem.LibraryTitle = CType(item("LibTitle"), String)
                                        ' For type 3 the file name is used as stored, and every
                                        ' other type gets the site path prepended.
                                        If CType(item("LibTypeID"), Long) = 3 Then
                                            sItem.LibraryFileName = CType(item("FileName"), String)
                                        Else
                                            sItem.LibraryFileName = AppendSitePathToFile(CType(item("FileName"), String))
                                        End If

                                        ' A thumbnail path is built for every kept type, including
                                        ' type 3.
                                        sItem.LibraryThumbnail = CreateThumbnailFileName(CType(item("FileName"), String))
                                        ' The counter is incremented first, so the item goes into
                                        ' slot allowedIndex - 1.
                                        allowedIndex += 1
                                        tmpArr2(allowedIndex - 1) = sItem
                                    End If

                                End If

                            Else
                                Exit For
                            End If
                        End If
                    Next
                    ' This trims slots left empty by filtering. If nothing was kept at all, the
                    ' result is a zero-length array.
                    ReDim Preserve tmpArr2(allowedIndex - 1)
                End If
            End If


            'End library content search
            Return tmpArr2

        Catch ex As System.Exception
            ' The check is case-insensitive on "service is not running" and replaces the message
            ' with a specific one. Any other error gets the method-name prefix.
            If (ex.Message.ToLower.IndexOf("service is not running") <> -1) Then ''Detect index service not running
                Throw New Exception("Error: Index service is not running.  You cannot search on Documents.  Restart the service or perform only on HTML content search")
            Else
                Throw New Exception("[EkContent->SearchAssets] " & ex.Message)
            End If

        Finally
            ' The locals are cleared whether the method returns or throws.
            tmpArr1 = Nothing
            req = Nothing
            allChildFolderIDHash = Nothing
        End Try


    End Function

    ''' <summary>
    ''' The last "/"-separated segment is treated as the file name, or the whole string if there is
    ''' no "/". Replace swaps every occurrence of that segment in the full path for the thumbnail
    ''' name, so "x.jpg/x.jpg" changes in both places, and the site path is then prepended.
    ''' </summary>
    Private Function CreateThumbnailFileName(ByVal strLibFileName As String) As String
        Dim strFile() As String
        Dim strFiletext As String
        Dim strThumb As String
        strFile = Split(strLibFileName, "/")
        strFiletext = strFile(UBound(strFile))
        strThumb = EkFunctions.GetThumbnailForContent(strFiletext)
        Return AppendSitePathToFile(Replace(strLibFileName, strFiletext, strThumb))
    End Function

#End Region

#Region "ContentTypes"
    ''' <summary>
    ''' The data layer's collection is passed through unchanged, and failures are rethrown with a
    ''' method-name prefix.
    ''' </summary>
    Public Function GetCmsTypes() As Collection
        Dim contReq As New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)
        Try
            Return contReq.GetCmsTypes()
        Catch ex As Exception
            Throw New Exception("[EkContent->GetCmsTypes] : " & ex.Message)
        End Try

    End Function
#End Region

End Class
