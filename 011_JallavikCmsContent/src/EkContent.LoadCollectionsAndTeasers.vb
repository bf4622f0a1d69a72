' Loads lists of content items for display and turns each source result into a ContentBase array:
' the items of a collection, full-text search hits, and teasers. Collection loading reads raw
' keyed Collections through pGetEcmCollection and maps each entry field by field in
' ConvertResultAsCollectionToContentBase. Search and teaser loading walk their results in order
' and drop items through go-live, end-date and private-content checks (pCheckGoLive,
' pCheckEndDate, IsAllowed). The kept items are packed into a compact array, up to the caller's
' MaxNumber. All methods read shared state from m_RequestInfo (site path, image path, preview
' mode, host url), and search also reads m_iCallerId.
#Region "Imports"

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.CustomFields
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces.CircularReference
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Settings.User
Imports Jallavik.Cms.Widget
Imports Newtonsoft.Json
Imports System.Runtime.Remoting.Messaging
Imports System.Web

#End Region

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Members"

#End Region

    ''' <summary>
    ''' Load collection content items for authoring
    ''' </summary>
    Public Function LoadCollectionItems(ByRef request As CollectionRequest) As ContentBase()
        Dim resultCollection As ContentBase() = Nothing
        Dim resultCollectionItems As Collection = Nothing
        ' Published is the default; it becomes Staged when the request asks for staging, or below
        ' when a checked-out collection that needs approval is previewed.
        Dim contentResultType As EkContent.ContentResultType = EkContent.ContentResultType.Published
        Dim contentDbManager As DataIO.EkContentRW = Nothing
        Try

            If request.RetrieveStaging Then
                contentResultType = EkContent.ContentResultType.Staged
            End If

            Dim htmlData = New PageRequestData()
            contentDbManager = New DataIO.EkContentRW(m_RequestInfo)
            ' Reads the collection header with the request as it stands now; the same call is
            ' repeated below if RetrieveStaging gets switched on.
            Dim collectionInfo As Collection = contentDbManager.GetCollectionWithItem(request)

            ' when approveRequired=1 and the Collection Status is Checked-Out, collection not always come from staging.
            ' Therefore need modify it.
            If (Not collectionInfo Is Nothing) Then

                ' The key is checked first because indexing a VB Collection with a missing key
                ' throws instead of returning Nothing.
                If (EkFunctions.DoesKeyExist(collectionInfo, "ApprovalRequired")) Then

                    ' All three must hold: approval required, status "o" in any case, and preview
                    ' mode. The change to request.RetrieveStaging stays on the request the caller
                    ' passed in.
                    If (CBool(collectionInfo("ApprovalRequired")) = True AndAlso collectionInfo("Status").ToString.ToLower = "o" AndAlso request.Preview) Then
                        request.RetrieveStaging = True
                        collectionInfo = contentDbManager.GetCollectionWithItem(request)
                        contentResultType = EkContent.ContentResultType.Staged
                    End If
                End If
            End If
            ' Passes the header fetched above and the chosen result type. htmlData is a fresh
            ' local PageRequestData and is not handed back to the caller.
            resultCollectionItems = pGetEcmCollection(request.CollectionId, request.RetrieveHtml, request.GetAnalyticsData, request.Preview, False, True, contentResultType, False, request.Domain, request.EnablePaging, htmlData, collectionInfo, "", "")
            resultCollection = ConvertResultAsCollectionToContentBase(resultCollectionItems)
        Catch ex As Exception
            ' If ThrowException returns rather than throws, the method returns whatever
            ' resultCollection held, which is Nothing when the failure came before conversion.
            EkException.ThrowException(ex)
        End Try
        Return resultCollection
    End Function

    ''' <summary>
    ''' Expects ccol to hold a "Contents" entry, itself a Collection of per-item Collections. An
    ''' empty ccol gives an empty array, never Nothing. Passing Nothing fails on ccol.Count with a
    ''' NullReferenceException.
    ''' </summary>
    Private Function ConvertResultAsCollectionToContentBase(ByVal ccol As Collection) As ContentBase()
        Dim expectedResult As New List(Of ContentBase)
        Dim col As Collection
        If ccol.Count <> 0 Then
            col = CType(ccol("Contents"), Collection)
        Else
            col = New Collection()
        End If
        If (col.Count > 0) Then
            ' VB Collections are 1-based, so the loop runs from 1 to Count.
            For idx As Integer = 1 To col.Count
                Dim result As New ContentBase()
                Dim cContent As Collection = CType(col(idx), Collection)
                result.Id = cContent("ContentID")
                result.FolderId = cContent("FolderID")
                ' Every asset content type is collapsed to AssetData, so the specific asset type
                ' number is not kept on the result.
                If EkConstants.IsAssetContentType(cContent("ContentType"), True) Then
                    result.ContentType = EkEnumeration.CMSContentType.AssetData
                Else
                    result.ContentType = cContent("ContentType")
                End If
                result.ContentSubType = cContent("ContentSubType")
                result.Title = cContent("ContentTitle")
                result.Language = cContent("ContentLanguage")
                result.Teaser = cContent("ContentTeaser")
                result.DateModified = cContent("DateModified")
                result.DisplayDateModified = cContent("DisplayDateModified")
                result.LastEditorLname = cContent("EditorLname")
                result.LastEditorFname = cContent("EditorFname")
                result.Comment = cContent("Comment")
                result.StartDate = EkFunctions.GetStartDate(cContent("GoLive"))
                result.DisplayStartDate = cContent("DisplayGoLive")
                ' Indexing a missing key would already have thrown, so this only catches a stored
                ' Nothing; in that case EndDate becomes DateTime.MinValue.
                If Not (cContent("EndDate") Is Nothing) Then
                    result.EndDate = EkFunctions.GetEndDate(cContent("EndDate"))
                Else
                    result.EndDate = New DateTime
                End If
                result.DisplayEndDate = cContent("DisplayEndDate")
                result.EndDateAction = cContent("EndDateAction")
                result.QuickLink = cContent("ContentLinks")
                ' Link and title are joined into the anchor as they are, with no HTML encoding.
                result.HyperLink = "<a href=""" & cContent("ContentLinks") & """>" & cContent("ContentTitle") & "</a>"
                result.TemplateLink = cContent("TemplateLink")

                result.Html = cContent("ContentHTML")
                ' DateCreated is parsed from the display string, so the parse depends on the
                ' current culture's date format.
                result.DateCreated = Convert.ToDateTime(cContent("DisplayDateCreated"))
                result.DisplayDateCreated = cContent("DisplayDateCreated")
                ' An empty image name is replaced by the default image path built from the site
                ' and app image paths, and the thumbnail reuses it.
                If cContent("Image") = "" Then
                    result.Image = EkFunctions.AppendSitePathToContentImage("", m_RequestInfo.SitePath, m_RequestInfo.AppImgPath)
                    result.ImageThumbnail = result.Image
                Else
                    result.Image = cContent("Image")
                    result.ImageThumbnail = cContent("ImageThumbnail")
                End If

                ' A missing or unconvertible status is ignored, and ContentStatus keeps its
                ' default.
                Try
                    result.ContentStatus = cContent("ContentStatus")
                Catch e As Exception
                End Try
                ' And/Or here do not short-circuit, so every operand is evaluated. Asset fields
                ' are copied only when an AssetID exists and the type is an asset other than
                ' WebImage, or AssetData. Every item still ends up with a non-null AssetInfo.
                If (cContent.Contains("AssetID") And ((EkConstants.IsAssetContentType(CLng(result.ContentType), True) And Not result.ContentType = EkEnumeration.CMSContentType.WebImage) Or result.ContentType = EkEnumeration.CMSContentType.AssetData)) Then
                    result.AssetInfo = New AssetData
                    result.AssetInfo.Id = cContent("AssetID")
                    result.AssetInfo.Version = cContent("AssetVersion")
                    result.AssetInfo.Icon = cContent("Icon")
                    result.AssetInfo.ImageUrl = cContent("ImageUrl")
                    result.AssetInfo.FileExtension = cContent("FileExtension")
                    result.AssetInfo.MimeType = cContent("MimeType")
                    result.AssetInfo.FileName = cContent("FileName")
                    result.AssetInfo.MimeName = result.AssetInfo.MimeType
                Else
                    result.AssetInfo = New AssetData
                End If
                ' AnalyticsInfo is only created when view counts are present; otherwise it is left
                ' as ContentBase sets it.
                If cContent.Contains("ContentViewCount") Then
                    result.AnalyticsInfo = New AnalyticsData
                    result.AnalyticsInfo.ContentViewCount = cContent("ContentViewCount")
                    result.AnalyticsInfo.ContentRatingCount = cContent("ContentRatingCount")
                    result.AnalyticsInfo.ContentRatingAverage = cContent("ContentRatingAverage")
                End If
                expectedResult.Add(result)
            Next
        End If
        Return expectedResult.ToArray()
    End Function

#Region "PUBLIC METHODS - for using Jallavik.Cms.Api"

    ''' <summary>
    ''' With PreviewMode set, the staged copy is tried first and the published copy is the fallback.
    ''' Without it, only the published copy is read.
    ''' </summary>
    Public Function LoadCollectionItems(ByVal nID As Long, ByVal GetHTML As Boolean, ByVal PreviewMode As Boolean, Optional ByVal host As String = "", Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As PageRequestData = Nothing) As ContentBase()

        Dim retCol As ContentBase()
        Dim ccol As Collection
        Try
            If (PreviewMode = True) Then
                ccol = pGetEcmCollection(nID, GetHTML, PreviewMode, Nothing, True, EkContent.ContentResultType.Staged, False, host, EnablePaging, PagingData, Nothing, "", "")
                ' A staged result with fewer than 3 entries (for example Count = 2) is treated as
                ' having no usable staged copy, and the collection is read again as Published.
                If (ccol.Count < 3) Then
                    ccol = pGetEcmCollection(nID, GetHTML, Nothing, Nothing, True, EkContent.ContentResultType.Published, False, host, EnablePaging, PagingData, Nothing, "", "")
                End If
            Else
                ccol = pGetEcmCollection(nID, GetHTML, PreviewMode, Nothing, True, EkContent.ContentResultType.Published, False, host, EnablePaging, PagingData, Nothing, "", "")
            End If
            retCol = ConvertResultAsCollectionToContentBase(ccol)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Only reached if ThrowException returns; the caller then gets Nothing.
            retCol = Nothing
        Finally
            ccol = Nothing
        End Try
        Return retCol
    End Function

#End Region

#Region "Content Search - XPLORE/Lucene"

    ''' <summary>
    ''' Runs pSearchContent, then filters each hit by status, go-live, end date and privacy. Kept
    ''' hits are copied into a packed array of at most MaxNumber items.
    ''' </summary>
    Public Function LoadSearchResult(ByVal SearchRequest As SearchContentRequest) As ContentBase()
        Dim ccol As Collection = New Collection
        Dim ccmCol As Collection = New Collection
        Dim da As DataIO.EkContentRW
        Dim Result As ContentBase()
        Dim idx As Integer
        Dim ctr As Integer
        Dim ContentTeaser As String = ""
        Dim ErrorMessage As String
        Dim CheckGoLive As Integer
        Dim bIncludeContent As Boolean

        Try
            ErrorMessage = ""
            ccol = pSearchContent(SearchRequest)
            da = New DataIO.EkContentRW(m_RequestInfo)

            ctr = 0
            ' Sized for every hit and trimmed at the end. With zero hits, ReDim to -1 gives an
            ' empty array.
            ReDim Result(ccol.Count - 1)
            For idx = 1 To ccol.Count
                ' ctr counts kept items, and a MaxNumber of 0 or less means no cap. For example,
                ' MaxNumber 5 stops the loop once 5 items are kept.
                If ctr >= SearchRequest.MaxNumber And SearchRequest.MaxNumber > 0 Then
                    'reached Max number of content set by user
                    Exit For
                End If
                bIncludeContent = True

                ' Only published ("P") and deleted ("D") items go through the go-live check; other
                ' statuses skip straight to the end-date check.
                If ccol(idx).Item("Status") = "P" Or ccol(idx).Item("Status") = "D" Then
                    CheckGoLive = pCheckGoLive(ccol(idx).Item("Status"), ccol(idx).Item("ID"), ccol(idx).Item("GoLive"))
                    If ErrorMessage <> "" Then
                        Throw New System.Exception(ErrorMessage)
                    End If
                    ' CheckGoLive is an Integer combined with a Boolean by bitwise And (True is
                    ' -1), so any nonzero go-live result counts as true here.
                    If CheckGoLive And (ccol(idx).Item("Status") <> "D") Then
                        ' For live published items, the current record is re-read, and the editor
                        ' names and title in the hit are replaced. A Collection cannot overwrite
                        ' an entry, so each one is removed and re-added under the same key.
                        ccmCol = da.GetContentByID(ccol(idx).Item("ID"), False, False, True)
                        If ErrorMessage <> "" Then
                            Err.Raise(1, "")
                        End If

                        ccol(idx).Remove("LastEditLName")
                        ccol(idx).Remove("LastEditFName")
                        ccol(idx).Remove("Title")
                        ccol(idx).Add(ccmCol("EditorLName"), "LastEditLName")
                        ccol(idx).Add(ccmCol("EditorFName"), "LastEditFName")
                        ccol(idx).Add(ccmCol("ContentTitle"), "Title")
                        bIncludeContent = True
                    ElseIf CheckGoLive And (ccol(idx).Item("Status") = "D") Then
                        ' Resolve Go Live issue on deleted content
                        ' -- resolution: do not show a deleted(marked for deletion) content if it is checked in already
                        bIncludeContent = False
                    End If
                End If

                If (bIncludeContent) Then
                    ' Any nonzero end-date result drops the item.
                    If pCheckEndDate(ccol(idx).Item("Status"), ccol(idx).Item("ID"), ccol(idx).Item("EndDate")) <> 0 Then
                        If ErrorMessage <> "" Then
                            Throw New System.Exception(ErrorMessage)
                        End If
                        bIncludeContent = False
                    End If
                End If

                If (bIncludeContent) Then
                    ' Private items are kept only when the caller id is numeric and positive and
                    ' IsAllowed grants ReadOnly access. An anonymous caller (id 0) never receives
                    ' them.
                    If (ccol(idx).Item("PrivateContent") <> 0) Then
                        bIncludeContent = False
                        If Jallavik.Cms.Common.EkFunctions.IsNumeric(m_iCallerId) Then
                            If (m_iCallerId > 0) Then
                                If IsAllowed(ccol(idx).Item("ID"), 0, "content", "ReadOnly", 0) Then
                                    If ErrorMessage <> "" Then
                                        Throw New System.Exception(ErrorMessage)
                                    End If
                                    bIncludeContent = True
                                End If
                            End If
                        End If
                    End If
                End If

                If (bIncludeContent) Then
                    ' Kept items are written at ctr, not idx, so the array has no gaps.
                    Result(ctr) = New ContentBase()
                    With Result(ctr)
                        .Id = ccol(idx).Item("ID")
                        .Title = ccol(idx).Item("Title")
                        .DateCreated = ccol(idx).Item("DateCreated")
                        .DateModified = ccol(idx).Item("LastEditDate")
                        .DisplayDateCreated = ccol(idx).Item("DisplayDateCreated")
                        .DisplayDateModified = ccol(idx).Item("DisplayLastEditDate")
                        .LastEditorFname = ccol(idx).Item("LastEditFName")
                        .LastEditorLname = ccol(idx).Item("LastEditLName")
                        .QuickLink = ccol(idx).Item("QuickLink")
                        .HyperLink = "<a href=""" & ccol(idx).Item("QuickLink") & """>" & ccol(idx).Item("Title") & "</a>"
                        .TemplateLink = ccol(idx).Item("TemplateFileName")
                        ' The teaser text goes through FixContentTeaser before it is stored.
                        ContentTeaser = FixContentTeaser(ccol(idx).Item("ContentTeaser"))
                        If ccol(idx).Item("Image") = "" Then
                            .Image = EkFunctions.AppendSitePathToContentImage("", m_RequestInfo.SitePath, m_RequestInfo.AppImgPath)
                            .ImageThumbnail = .Image
                        Else
                            ' A non-empty image is qualified with the item's staging and
                            ' production domains, and the thumbnail is derived from that qualified
                            ' path.
                            .Image = QualifyForDomainURL("", ccol(idx).Item("stagingdomain"), ccol(idx).Item("productiondomain"), m_RequestInfo.SitePath, ccol(idx).Item("Image"))
                            'Bug Fix 28237
                            'The thumbnail path was not getting appended with the subdomain path in case of multisite
                            .ImageThumbnail = EkFunctions.GetThumbnailForContent(.Image)
                        End If
                        .Teaser = ContentTeaser
                    End With
                    ctr += 1
                Else
                    bIncludeContent = False
                End If
            Next
            ' Trims the unused tail. For example, 10 hits with 7 kept gives Result(6), which has 7
            ' elements; 0 kept gives an empty array.
            If (ctr <> ccol.Count) Then
                ReDim Preserve Result(ctr - 1)
            End If

            LoadSearchResult = Result

        Catch ex As Exception
            EkException.ThrowException(ex)
            LoadSearchResult = Nothing
        Finally
            ccol = Nothing
            ccmCol = Nothing
            da = Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Fetches teasers from GetContentTeasers and filters them in order. Kept items are appended to
    ''' filteredResult, which stays Nothing when nothing passes.
    ''' </summary>
    Public Function LoadTeasers(ByRef TeaserData As TeasersRequest, Optional ByVal sCategory As String = "") As ContentBase()
        Dim Result As ContentBase() = Nothing
        Dim filteredResult As ContentBase() = Nothing

        Dim numResults As Integer = 0
        Dim dbContent As DataIO.EkContentRW = Nothing
        Dim i As Integer = 0
        Dim CheckGoLive As Boolean = False
        Dim hyperlink As String = ""
        Dim reqCollection As Collection = Nothing
        Dim ccmCol As Collection = Nothing
        Dim includeContent As Boolean = True
        Try
            Dim currDate As Date
            ' currDate only matters when MaxNumber is -1. A StartDate that is not a date falls
            ' back to the current UTC time.
            If IsDate(TeaserData.StartDate) Then
                currDate = Convert.ToDateTime(TeaserData.StartDate)
            Else
                currDate = DateTime.UtcNow
            End If

            dbContent = New DataIO.EkContentRW(m_RequestInfo)
            Result = dbContent.GetContentTeasers(TeaserData, sCategory)

            If Result Is Nothing = False Then
                For i = 0 To Result.Length - 1

                    ' MaxNumber -1 means "created on currDate's day". The loop ends at the first
                    ' item from another day, so only the leading run of same-day items can be
                    ' kept.
                    If TeaserData.MaxNumber = -1 Then
                        Dim dateCreated As DateTime = Convert.ToDateTime(Result(i).DateCreated)
                        dateCreated = dateCreated.Date

                        If dateCreated.Equals(currDate.Date) = False Then
                            Exit For
                        End If

                    End If
                    ' A positive MaxNumber caps the kept count, and 0 or -1 means no cap. Any
                    ' other negative value, such as -2, exits before the first item, so the method
                    ' returns Nothing.
                    If numResults >= TeaserData.MaxNumber And TeaserData.MaxNumber <> 0 And TeaserData.MaxNumber <> -1 Then
                        'reached Max number of content set by user
                        Exit For
                    End If
                    includeContent = True
                    hyperlink = ""
                    ' For "P" and "D" items, preview mode keeps items not yet live, and normal
                    ' mode keeps live ones. Then a live "P" item is refreshed and kept, a live "D"
                    ' item is dropped, and a non-live item flagged IsPublished is kept.
                    If Result(i).ContentStatus = "P" Or Result(i).ContentStatus = "D" Then
                        CheckGoLive = (pCheckGoLive(Result(i).ContentStatus, Result(i).Id, Result(i).GoLiveDate) <> 0)

                        If m_RequestInfo.PreviewMode Then
                            includeContent = Not CheckGoLive
                        Else
                            includeContent = CheckGoLive
                        End If

                        If CheckGoLive And (Result(i).ContentStatus <> "D") Then
                            ccmCol = dbContent.GetContentByID(Result(i).Id, False, False, True)
                            Result(i).LastEditorLname = CType(ccmCol("EditorLName"), String)
                            Result(i).LastEditorFname = CType(ccmCol("EditorFName"), String)
                            Result(i).Title = CType(ccmCol("ContentTitle"), String)
                            includeContent = True
                        ElseIf CheckGoLive And (Result(i).ContentStatus = "D") Then
                            ' Resolve Go Live issue on deleted content
                            ' -- resolution: do not show a deleted(marked for deletion) content if it is checked in already
                            includeContent = False
                        ElseIf Result(i).IsPublished = True Then
                            includeContent = True
                        End If

                    End If

                    ' Builds the keyed input that pCheckEndDate_action reads. Note that the
                    ' "ContentStatus" key is filled from Status, not ContentStatus.
                    reqCollection = New Collection
                    reqCollection.Add(Result(i).Id, "ContentId")
                    reqCollection.Add(Result(i).Language, "ContentLanguage")
                    reqCollection.Add(Result(i).ProductionDomain, "ProductionDomain")
                    reqCollection.Add(Result(i).StagingDomain, "StagingDomain")
                    reqCollection.Add(Result(i).FolderId, "FolderId")
                    reqCollection.Add(Result(i).Status, "ContentStatus")
                    reqCollection.Add(Result(i).ContentType, "ContentType")
                    reqCollection.Add(Result(i).ContentSubType, "ContentSubType")
                    reqCollection.Add(Result(i).EndDate, "EndDate")
                    reqCollection.Add(Result(i).EndDateAction, "EndDateAction")

                    ' AndAlso short-circuits, so pCheckEndDate_action runs only for items that are
                    ' still included and past their end date. The item is dropped when it returns
                    ' True.
                    If includeContent AndAlso pCheckEndDate(Result(i).ContentStatus, Result(i).Id, Result(i).EndDate) <> 0 AndAlso pCheckEndDate_action(reqCollection, False) Then
                        includeContent = False
                    End If

                    ' Quick links without "://" are treated as relative and rebuilt from the host
                    ' url and domains; absolute links are kept as they are.
                    If Result(i).QuickLink.IndexOf("://") = -1 Then
                        Result(i).QuickLink = GetQuicklink(Result(i).QuickLink, Result(i).Id, Result(i).Language, Result(i).ContentType, Me.m_RequestInfo.HostUrl, Result(i).StagingDomain, Result(i).ProductionDomain, Result(i).IsPrivate)
                    End If

                    hyperlink = Result(i).QuickLink
                    Result(i).HyperLink = "<a href=""" & hyperlink & """>" & Result(i).Title & "</a>"
                    'bug fix for 39325
                    Result(i).StartDate = Result(i).GoLiveDate
                    Result(i).DisplayStartDate = Result(i).DisplayGoLiveDate
                    ' A start date of MinValue or an end date of MaxValue means no date was set,
                    ' so the display string is cleared.
                    If DateTime.Compare(Result(i).StartDate, DateTime.MinValue) = 0 Then
                        Result(i).DisplayStartDate = String.Empty
                    End If
                    If DateTime.Compare(Result(i).EndDate, DateTime.MaxValue) = 0 Then
                        Result(i).DisplayEndDate = String.Empty
                    End If


                    ' When the requested type is an archive type and the item's end-date action is
                    ' MoveToArchiveDisplayOnly, the Case value equals the requested type. The item
                    ' is then included whatever the go-live and end-date checks decided.
                    Select Case TeaserData.ContentType

                        Case EkEnumeration.CMSContentType.ArchiveContent And (Result(i).EndDateAction = EkEnumeration.CMSEndDateAction.MoveToArchiveDisplayOnly)
                            includeContent = True
                        Case EkEnumeration.CMSContentType.ArchiveForms And (Result(i).EndDateAction = EkEnumeration.CMSEndDateAction.MoveToArchiveDisplayOnly)
                            includeContent = True
                        Case EkEnumeration.CMSContentType.ArchiveMedia And (Result(i).EndDateAction = EkEnumeration.CMSEndDateAction.MoveToArchiveDisplayOnly)
                            includeContent = True
                        Case EkEnumeration.CMSContentType.ArchiveAssets And (Result(i).EndDateAction = EkEnumeration.CMSEndDateAction.MoveToArchiveDisplayOnly)
                            includeContent = True
                    End Select


                    If includeContent Then

                        ' The array grows by one element per kept item. With no kept items,
                        ' filteredResult stays Nothing rather than becoming an empty array.
                        ReDim Preserve filteredResult(numResults)
                        filteredResult(numResults) = Result(i)
                        numResults = numResults + 1

                    End If

                Next

            End If

        Catch ex As Exception
            ' Set to an empty array before the exception is passed on, so a returning
            ' ThrowException yields an empty result rather than a partial one.
            filteredResult = New ContentBase() {}
            EkException.ThrowException(ex)

        End Try
        Return filteredResult
    End Function
End Class
