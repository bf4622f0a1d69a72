' Loads content items from the data layer and turns their key-value collections into ContentBase
' objects. LoadContent fetches one item by ID and decides what the caller may see, based on
' publish state, go-live and end dates, preview mode, membership and ReadOnly permission. It also
' masks unpublished text and fills fields from related entries such as images, assets, analytics,
' quick links and XML/XSLT settings. LoadContentItemsByMetaData runs a metadata search through
' GetContentByMetaData and maps each returned row to a ContentBase. Both methods pass unexpected
' errors to EkException.ThrowException.
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration


Partial Public Class EkContent
    Implements DataIO.IPermission

    'Declare Private instance members

    Public Function LoadContent(ByVal ID As Int64, ByVal Preview As Boolean, ByVal subType As Common.EkEnumeration.CMSContentSubtype, ByVal GetAnalyticsData As Boolean) As ContentBase

        Dim pagedata As New Collection
        Dim p_dbDataProvider As DataIO.EkContentRW
        Dim retrieved_data As Boolean
        ' Records what the preview permission check found. 0 means the check did not run, 1 means
        ' the caller lacked ReadOnly rights, and 2 means ReadOnly was allowed and edit-preview
        ' data was loaded. The private-content check below depends on these values.
        Dim isSecure As Long
        ' Every throw and withhold below tests this message, and any non-empty value stops the
        ' content from being returned.
        Dim reason As String = ""
        Dim retContent As ContentBase
        ' A caller id of 0 counts as anonymous, and anonymous callers never get private content.
        Dim userId As Long = m_RequestInfo.CallerId
        Dim bIsPrivate As Boolean = False

        Try

            reason = ""
            retContent = New ContentBase
            isSecure = 0
            retrieved_data = False
            p_dbDataProvider = New DataIO.EkContentRW(m_RequestInfo)

            'Get data object from data access layer.
            pagedata = p_dbDataProvider.GetContentToShow(ID, subType, GetAnalyticsData)
            ' An empty collection leaves retrieved_data False, so the method falls through to the
            ' blank-result branch.
            If pagedata.Count > 0 Then
                retrieved_data = True
            End If

            If (retrieved_data) Then  ' Validate that content should be shown to public instead of to-be-proofed version
                ' For unpublished content outside preview, the body fields are removed and added
                ' again, because a Collection entry cannot be reassigned by key. The caller gets
                ' an empty body, an empty teaser, an empty XML configuration and a placeholder
                ' title.
                If ((Not CType(pagedata("Published"), Boolean)) And (Preview = False)) Then
                    '"Content to be Published" message - see SCR00027693, SCR00029558
                    pagedata.Remove("ContentHtml")
                    pagedata.Remove("ContentTeaser")
                    pagedata.Remove("ContentTitle")
                    pagedata.Remove("XmlConfiguration")
                    pagedata.Add("", "ContentHtml")
                    pagedata.Add("", "ContentTeaser")
                    pagedata.Add("Content to be Published", "ContentTitle")
                    pagedata.Add(New Collection, "XmlConfiguration")
                End If
                'This code is to check if a content is hidden from the general public, and is pending a publishing. We need to hide the pending information so that it does not go public.
                If ((pagedata("ContentStatus") = "P") And (Not CType(pagedata("Published"), Boolean)) And (pagedata("GoLive") > DateTime.UtcNow)) Then
                    pagedata.Remove("ContentHtml")
                    pagedata.Remove("ContentTeaser")
                    pagedata.Remove("ContentTitle")
                    pagedata.Remove("XmlConfiguration")
                    pagedata.Add("", "ContentHtml")
                    pagedata.Add("", "ContentTeaser")
                    pagedata.Add("Pending Published", "ContentTitle")
                    pagedata.Add(New Collection, "XmlConfiguration")
                End If
            End If

            ' get data for Editor or proofer if content is checked out or submitted for publish
            If (retrieved_data) Then
                ' Only preview requests for content whose status is neither "A" nor "D" go through
                ' the member and permission check.
                If ((Not ((CStr(pagedata("ContentStatus")) = "A") Or (CStr(pagedata("ContentStatus")) = "D"))) And (Preview = True)) Then

                    Dim isMember As Boolean = IsUserInMembership()
                    If reason.Length > 0 Then
                        Throw New Exception(reason)
                    End If

                    ' Members skip this block, so isSecure stays 0 for them and the data already
                    ' loaded is kept.
                    If (Not isMember) Then
                        ' Changed for Jallavik.Draft support. See SCR#13801
                        If (Me.IsAllowed(ID, 0, "content", "ReadOnly", 0)) Then

                            If reason.Length > 0 Then
                                Throw New Exception(reason)
                            End If

                            retrieved_data = False

                            pagedata = p_dbDataProvider.GetContentToEditPreview(ID)

                            ' If the edit-preview lookup returns nothing, retrieved_data stays
                            ' False and the blank result is returned.
                            If (pagedata.Count > 0) Then
                                retrieved_data = True
                            End If

                            isSecure = 2
                        Else
                            isSecure = 1
                        End If
                    End If
                End If

                If (retrieved_data) Then
                    Dim Go_Live As Boolean
                    ' If pCheckGoLive reports true for this status, ID and GoLive value, the
                    ' content is loaded again through the shorter GetContentToShow overload. That
                    ' replaces any masked or edit-preview data loaded above.
                    Go_Live = CBool(pCheckGoLive(CType(pagedata("ContentStatus"), String), ID, pagedata("GoLive")))
                    If reason.Length > 0 Then
                        Throw New Exception(reason)
                    End If
                    If Go_Live Then
                        pagedata = p_dbDataProvider.GetContentToShow(ID, subType)
                    End If
                    ' Recomputed here because the reload above may return an empty collection.
                    retrieved_data = pagedata.Count > 0
                    ' Outside preview, content is withheld when pCheckEndDate_action returns true
                    ' for the loaded data. Preview requests ignore the end date here.
                    If retrieved_data AndAlso (Not (Preview) And pCheckEndDate_action(pagedata, False)) Then
                        retrieved_data = False
                    End If
                End If
                If (Len(reason) <> 0) Then
                    retrieved_data = False
                End If
            End If

            ' See if the content is private

            If ((retrieved_data) AndAlso (CType(pagedata("PrivateContent"), Boolean) = True)) Then
                ' private content is allowable to specific members
                retrieved_data = False
                ' Kept True even when the content is withheld, so the blank result still reports
                ' IsPrivate.
                bIsPrivate = True

                ' Private content stays hidden unless the caller has a non-zero id. With isSecure
                ' 2 it is shown directly. With isSecure 0 it is shown only if the ReadOnly check
                ' passes. With isSecure 1 it is never shown.
                If (Not ((userId = 0) Or (CType(userId, String).Length = 0))) Then
                    If (isSecure = 2) Then
                        retrieved_data = True
                    Else
                        If ((isSecure = 0) AndAlso (Me.IsAllowed(ID, 0, "content", "ReadOnly", 0) = True)) Then
                            ' will have to drop privileges down to GoLive if not checked out

                            If reason.Length > 0 Then
                                Throw New Exception(reason)
                            End If
                            retrieved_data = True
                        End If
                    End If
                End If
            End If

            If retrieved_data Then

                retContent.Id = ID
                ' For multimedia, the stored HTML is cut off just after the first closing root tag
                ' and passed to CreateMultimediaSnippetHtml. For example, if "</root>" starts at
                ' index 93, the substring length is 100. Empty HTML leaves Html unset.
                If (pagedata("ContentType") = CMSContentType.Multimedia) Then
                    Dim minorXml As String = String.Empty
                    If pagedata("ContentHTML") <> "" Then
                        minorXml = pagedata("ContentHTML").Substring(0, pagedata("ContentHTML").IndexOf("</root>") + 7)
                        retContent.Html = CreateMultimediaSnippetHtml(minorXml, retContent.Id, bIsPrivate)
                    End If
                Else
                    retContent.Html = pagedata("ContentHtml")
                End If

                retContent.ContentSubType = CType(pagedata("ContentSubType"), Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype)
                retContent.Teaser = pagedata("ContentTeaser")
                retContent.Title = pagedata("ContentTitle")
                retContent.Language = pagedata("ContentLanguage")
                retContent.FolderId = pagedata("FolderID")
                retContent.ContentType = CType(pagedata("ContentType"), Jallavik.Cms.Common.EkEnumeration.CMSContentType)
                retContent.ContentStatus = pagedata("ContentStatus")
                retContent.EndDate = pagedata("EndDate")
                retContent.EndDateAction = pagedata("EndDateAction")
                retContent.DisplayEndDate = pagedata("DisplayEndDate")
                retContent.GoLiveDate = pagedata("GoLive")
                ' StartDate mirrors GoLiveDate, and DisplayStartDate below mirrors
                ' DisplayGoLiveDate, so callers can use either name.
                retContent.StartDate = retContent.GoLiveDate
                retContent.DisplayGoLiveDate = pagedata("DisplayGolive")
                retContent.DisplayStartDate = retContent.DisplayGoLiveDate
                retContent.DateModified = pagedata("DateModified")
                retContent.DisplayDateModified = pagedata("DisplayDateModified")
                retContent.DateCreated = pagedata("DateCreated")
                retContent.DisplayDateCreated = pagedata("DisplayDateCreated")
                retContent.LastEditorFname = pagedata("LastEditorFname")
                retContent.LastEditorLname = pagedata("LastEditorLname")
                retContent.UserId = pagedata("UserID")
                retContent.Comment = pagedata("Comment")


                ' With no image, a default path is built from the site path and the application
                ' image path, and the thumbnail reuses it. Otherwise the image path is qualified
                ' with the site path, and GetThumbnailForContent derives the thumbnail from that
                ' path.
                If (pagedata("Image") = "") Then
                    retContent.Image = Common.EkFunctions.AppendSitePathToContentImage("", m_RequestInfo.SitePath, m_RequestInfo.AppImgPath)

                    'CMS-4590
                    retContent.ImageThumbnail = retContent.Image

                Else
                    retContent.Image = AppendSitePathToFile(pagedata("Image"))

                    'CMS-4590 
                    'Get the thumbnail extension.
                    retContent.ImageThumbnail = Common.EkFunctions.GetThumbnailForContent(retContent.Image)

                End If

                retContent.IsPrivate = bIsPrivate

                'set asset info
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(pagedata, "AssetID") And Jallavik.Cms.Common.EkConstants.IsAssetContentType(retContent.ContentType, True) Then
                    If pagedata("AssetID").ToString.Length > 0 Then
                        retContent.AssetInfo = New Common.AssetData()
                        retContent.AssetInfo.Id = pagedata("AssetID")
                        retContent.AssetInfo.Version = pagedata("AssetVersion")
                        retContent.AssetInfo.Icon = pagedata("Icon")

                        ' When no ImageUrl entry exists, ImageUrl falls back to the asset icon.
                        If EkFunctions.DoesKeyExist(pagedata, "ImageUrl") Then
                            retContent.AssetInfo.ImageUrl = pagedata("ImageUrl")
                        Else
                            retContent.AssetInfo.ImageUrl = retContent.AssetInfo.Icon
                        End If

                        retContent.AssetInfo.FileExtension = pagedata("FileExtension")
                        retContent.AssetInfo.MimeType = pagedata("MimeType")

                        If EkFunctions.DoesKeyExist(pagedata, "FileName") Then
                            retContent.AssetInfo.FileName = pagedata("FileName")
                        End If

                    End If
                Else
                    retContent.AssetInfo = New AssetData()
                End If

                ' Set Analytic info
                retContent.AnalyticsInfo = New AnalyticsData()
                ' Rating and view figures are read only when a ContentViewCount entry exists. The
                ' ReadDb helpers convert the raw values. Otherwise AnalyticsInfo stays a fresh,
                ' empty AnalyticsData.
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(pagedata, "ContentViewCount") Then
                    retContent.AnalyticsInfo.ContentRatingAverage = Jallavik.Cms.Common.EkFunctions.ReadDbDecimal(pagedata("ContentRatingAverage"))
                    retContent.AnalyticsInfo.ContentRatingCount = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(pagedata("ContentRatingCount"))
                    retContent.AnalyticsInfo.ContentViewCount = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(pagedata("ContentViewCount"))
                End If

                ' set quicklink
                If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(pagedata, "QuickLink") AndAlso System.Convert.ToString(pagedata("QuickLink")) <> "") Then
                    Dim currentDomain As String = ""
                    ' The host header is taken from the current HTTP request when one exists.
                    ' Outside a request, or with no header, an empty domain is passed to
                    ' GetQuicklink along with the staging and production domains.
                    If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso HttpContext.Current.Request.ServerVariables("HTTP_HOST") <> "" Then
                        currentDomain = HttpContext.Current.Request.ServerVariables("HTTP_HOST")
                    End If
                    retContent.QuickLink = GetQuicklink(pagedata("QuickLink"), retContent.Id, retContent.Language, retContent.ContentType, currentDomain, pagedata("StagingDomain"), pagedata("ProductionDomain"), bIsPrivate)
                End If

                'get xml info and set
                If pagedata("XmlConfiguration").Count Then

                    'Find XML complete paths
                    Dim FoundPath As Collection
                    FoundPath = pagedata("XmlConfiguration")
                    ' The path entries read below come from this same XmlConfiguration collection
                    ' after pCompleteXmlPaths has worked on it.
                    pCompleteXmlPaths(FoundPath)
                    Dim xmlCol As Collection
                    Dim logColl As Collection
                    Dim physColl As Collection

                    physColl = pagedata("XmlConfiguration")
                    xmlCol = physColl("PhysPathComplete")
                    logColl = physColl("LogicalPathComplete")

                    If reason.Length > 0 Then
                        Throw New Exception(reason)
                    End If

                    ' A CollectionID of zero or less is stored as 0.
                    If CLng(physColl("CollectionID")) > 0 Then
                        retContent.XMLCollectionID = physColl("CollectionID")
                    Else
                        retContent.XMLCollectionID = 0
                    End If
                    ' Each XSLT slot uses the physical path when it is non-empty and falls back to
                    ' the logical path otherwise. This is repeated for slots 1 to 5.
                    If Len(xmlCol("Xslt1")) Then
                        retContent.Xslt1 = xmlCol("Xslt1")
                    Else
                        retContent.Xslt1 = logColl("Xslt1")
                    End If
                    If Len(xmlCol("Xslt2")) Then
                        retContent.Xslt2 = xmlCol("Xslt2")
                    Else
                        retContent.Xslt2 = logColl("Xslt2")
                    End If
                    If Len(xmlCol("Xslt3")) Then
                        retContent.Xslt3 = xmlCol("Xslt3")
                    Else
                        retContent.Xslt3 = logColl("Xslt3")
                    End If
                    If Len(xmlCol("Xslt4")) Then
                        retContent.Xslt4 = xmlCol("Xslt4")
                    Else
                        retContent.Xslt4 = logColl("Xslt4")
                    End If
                    If Len(xmlCol("Xslt5")) Then
                        retContent.Xslt5 = xmlCol("Xslt5")
                    Else
                        retContent.Xslt5 = logColl("Xslt5")
                    End If
                    retContent.DefaultXslt = physColl("DefaultXslt")
                    retContent.PackageDisplayXslt = physColl("PackageDisplayXslt")
                    retContent.FieldList = physColl("FieldList")
                Else
                    ' Without an XML configuration, every XSLT slot is empty and DefaultXslt is 1,
                    ' the same values the blank result uses.
                    retContent.Xslt1 = ""
                    retContent.Xslt2 = ""
                    retContent.Xslt3 = ""
                    retContent.Xslt4 = ""
                    retContent.Xslt5 = ""
                    retContent.PackageDisplayXslt = ""
                    retContent.DefaultXslt = 1
                    retContent.FieldList = ""
                End If
                pagedata.Remove("XmlConfiguration")
            Else

                'possibly unpublished, or maliciously prevailing...clear and fill
                pagedata = New Collection
                retContent.Id = 0
                retContent.Language = 0
                retContent.Html = ""
                retContent.Teaser = ""
                retContent.Title = ""
                retContent.FolderId = 0
                retContent.ContentType = CMSContentType.Content
                retContent.Xslt1 = ""
                retContent.Xslt2 = ""
                retContent.Xslt3 = ""
                retContent.Xslt4 = ""
                retContent.Xslt5 = ""
                retContent.PackageDisplayXslt = ""
                retContent.DefaultXslt = 1
                retContent.FieldList = ""
                retContent.ContentStatus = ""
                retContent.EndDateAction = EkEnumeration.CMSEndDateAction.Archive_Display
                retContent.DisplayEndDate = ""
                retContent.DisplayGoLiveDate = ""
                retContent.DisplayDateModified = ""
                retContent.DisplayDateCreated = ""
                retContent.LastEditorFname = ""
                retContent.LastEditorLname = ""
                retContent.Comment = ""
                retContent.IsPrivate = bIsPrivate
            End If
            Return retContent

        Catch e As Exception
            retContent = New ContentBase
            ' A failure whose message contains the asset-revision text is not reported, and the
            ' caller gets a default ContentBase. All other exceptions go to
            ' EkException.ThrowException.
            If e.Message.Contains("Requested Asset Revision doesn't exist in the database") Then
                Return retContent
            End If
            retContent = Nothing
            EkException.ThrowException(e)
        Finally
            pagedata = Nothing
            p_dbDataProvider = Nothing
        End Try

        ' Reached only if EkException.ThrowException returns, and retContent is Nothing at that
        ' point.
        Return retContent

    End Function

    'The following function get publishable content those meta value matches the criteria specified. To retrive non-publishable content use more detailed function - GetContentByMetaData.

    Public Function LoadContentItemsByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, ByVal exactPhrase As Boolean, ByVal FolderID As Long, ByVal Recursive As Boolean, ByVal MaxNumber As Integer, ByVal OrderBy As Common.EkEnumeration.ContentOrderBy, ByVal SortOrder As Common.EkEnumeration.OrderByDirection, ByVal contType As Common.EkEnumeration.CMSContentType, ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, Optional ByVal host As String = "", Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As PageRequestData = Nothing, Optional ByVal MetadataValueSeparator As String = ";", Optional ByVal MatchAllValues As Boolean = False, Optional ByRef PrivateExists As Boolean = False) As ContentBase()

        ' Same search without analytics data, because False is passed for GetAnalyticsData. The
        ' ByRef PagingData and PrivateExists arguments are forwarded, so the caller sees what the
        ' full overload sets.
        Return Me.LoadContentItemsByMetaData(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, MaxNumber, OrderBy, SortOrder, contType, GetHtml, PreviewMode, False, host, EnablePaging, PagingData, MetadataValueSeparator, MatchAllValues, PrivateExists)

    End Function


    ''' <summary>
    ''' Runs the metadata search and maps each returned row to a ContentBase in the order
    ''' GetContentByMetaData gives. An empty result gives an empty array.
    ''' </summary>
    Public Function LoadContentItemsByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, ByVal exactPhrase As Boolean, ByVal FolderID As Long, ByVal Recursive As Boolean, ByVal MaxNumber As Integer, ByVal OrderBy As Common.EkEnumeration.ContentOrderBy, ByVal SortOrder As Common.EkEnumeration.OrderByDirection, ByVal contType As Common.EkEnumeration.CMSContentType, ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, ByVal GetAnalyticsData As Boolean, Optional ByVal host As String = "", Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As PageRequestData = Nothing, Optional ByVal MetadataValueSeparator As String = ";", Optional ByVal MatchAllValues As Boolean = False, Optional ByRef PrivateExists As Boolean = False) As ContentBase()

        Dim pData As New List(Of ContentBase)
        Dim pagedata As Collection
        Dim p_dbDataProvider As DataIO.EkContentRW = Nothing

        Try
            p_dbDataProvider = New DataIO.EkContentRW(m_RequestInfo)

            pagedata = GetContentByMetaData(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, MaxNumber, OrderBy, SortOrder, contType, GetHtml, PreviewMode, GetAnalyticsData, host, EnablePaging, PagingData, MetadataValueSeparator, MatchAllValues, PrivateExists)

            ' make sure data was retrieved
            If (pagedata.Count <> 0) Then
                Dim i As Integer
                ' The returned Collection holds one row Collection per item and is indexed from 1.
                For i = 1 To pagedata.Count
                    Dim row As Collection
                    Dim returnContent As New ContentBase
                    row = pagedata.Item(i)
                    returnContent.Id = row.Item("ContentID")
                    returnContent.ContentStatus = row.Item("ContentStatus")
                    returnContent.FolderId = row.Item("FolderID")
                    ' Status holds the enum form of the raw ContentStatus code, which is also kept
                    ' as text.
                    returnContent.Status = EkFunctions.GetItemStatusEnum(row.Item("ContentStatus"))
                    returnContent.Language = row.Item("ContentLanguage")
                    returnContent.Title = row.Item("ContentTitle")
                    returnContent.Teaser = row.Item("ContentTeaser")
                    returnContent.DateCreated = (row.Item("DateCreated"))
                    returnContent.DisplayDateCreated = row.Item("DisplayDateCreated")
                    returnContent.DateModified = row.Item("DateModified")
                    returnContent.DisplayDateModified = row.Item("DisplayDateModified")
                    returnContent.LastEditorLname = row.Item("EditorLname")
                    returnContent.LastEditorFname = row.Item("EditorFname")
                    returnContent.UserId = row.Item("UserID")
                    returnContent.Comment = row.Item("Comment")
                    returnContent.StartDate = EkFunctions.GetStartDate(row.Item("GoLive"))
                    returnContent.DisplayStartDate = row.Item("DisplayGoLive")
                    returnContent.DisplayGoLiveDate = row.Item("DisplayGoLive")
                    returnContent.EndDate = EkFunctions.GetEndDate(row.Item("EndDate"))
                    returnContent.DisplayEndDate = row.Item("DisplayEndDate")
                    returnContent.QuickLink = row.Item("ContentLinks")
                    ' HyperLink is an anchor tag built from the row's link and title with no
                    ' encoding applied.
                    returnContent.HyperLink = ("<a href=""" & row.Item("ContentLinks") & """>" & row.Item("ContentTitle") & "</a>")
                    returnContent.ContentType = row.Item("ContentType")
                    returnContent.ContentSubType = row.Item("ContentSubType")
                    returnContent.IsPrivate = row.Item("PrivateContent")
                    returnContent.Html = row.Item("ContentHTML")

                    ' Analytics are attached only when all three rating and view entries exist.
                    ' The values are assigned directly, without the ReadDb conversions that
                    ' LoadContent uses.
                    If EkFunctions.DoesKeyExist(row, "ContentRatingAverage") AndAlso EkFunctions.DoesKeyExist(row, "ContentRatingCount") AndAlso EkFunctions.DoesKeyExist(row, "ContentViewCount") Then
                        returnContent.AnalyticsInfo = New AnalyticsData()
                        returnContent.AnalyticsInfo.ContentRatingAverage = row.Item("ContentRatingAverage")
                        returnContent.AnalyticsInfo.ContentRatingCount = row.Item("ContentRatingCount")
                        returnContent.AnalyticsInfo.ContentViewCount = row.Item("ContentViewCount")
                    End If

                    ' Every row gets an AssetData. A click-through file URL is added only when the
                    ' asset id is non-empty.
                    returnContent.AssetInfo = New AssetData()
                    returnContent.AssetInfo.Id = row.Item("AssetID")
                    returnContent.AssetInfo.Version = row.Item("AssetVersion")
                    returnContent.AssetInfo.Icon = row.Item("Icon")
                    If Not String.IsNullOrEmpty(returnContent.AssetInfo.Id) Then
                        'File click through url
                        If PreviewMode OrElse m_RequestInfo.PreviewMode Then
                            returnContent.AssetInfo.FileName = p_dbDataProvider.GetViewUrlForPreview(0, returnContent.AssetInfo.Id, returnContent.AssetInfo.Version)
                        Else
                            returnContent.AssetInfo.FileName = p_dbDataProvider.GetViewUrl(0, returnContent.AssetInfo.Id)
                        End If
                    End If

                    If (row.Item("Image") = "") Then
                        returnContent.Image = Common.EkFunctions.AppendSitePathToContentImage("", m_RequestInfo.SitePath, m_RequestInfo.AppImgPath)

                        'CMS-4590
                        returnContent.ImageThumbnail = returnContent.Image

                    Else
                        ' The image is qualified against the request host and the row's staging
                        ' and production domains, unlike LoadContent, which only appends the site
                        ' path.
                        returnContent.Image = QualifyForDomainURL(host, row.Item("stagingdomain"), row.Item("productiondomain"), m_RequestInfo.SitePath, row.Item("Image"))

                        'CMS-4590 
                        'Get the thumbnail extension.
                        returnContent.ImageThumbnail = Common.EkFunctions.GetThumbnailForContent(returnContent.Image)

                    End If
                    pData.Add(returnContent)
                Next i
            End If

        Catch ex As Exception
            ' If EkException.ThrowException returns, the method still returns the rows mapped
            ' before the failure.
            EkException.ThrowException(ex)
        End Try

        Return pData.ToArray

    End Function

End Class
