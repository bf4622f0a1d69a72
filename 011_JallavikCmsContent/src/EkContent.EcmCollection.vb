' Builds the display-ready form of a content collection and has two small helpers for rewriting
' HTML strings. The main routine loads the collection's header and item list, or uses a list the
' caller passes in. It attaches the template path. Then, for each item, it works out from publish
' status, go-live, end date, administrate mode and preview mode whether the item is shown. Each
' shown item is flattened into its own keyed collection with a computed link. Private items the
' user cannot read are masked in administrate mode and left out otherwise. The request's content
' language is switched to each item's language while the loop runs and set back to the saved value
' after it.
Imports System.Web
Imports System.Xml.XPath
Imports System.Web.HttpContext
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.BusinessObjectsHelper
Imports Jallavik.Cms.Lib.JSON
Imports HTMLAgilityPack
Imports Jallavik.Cms.Instrumentation

Partial Public Class EkContent

#Region "fUNCTIONS - Public"
#Region "Defines members and properties for shared constructors"
    ''' <summary>
    ''' Returns the collection header with a "TemplatePath" key and, when the header is not empty, a
    ''' "Contents" collection of per-item collections. When cInfo is passed in it is used as the
    ''' already-loaded data and no load happens. PagingData is passed ByRef straight to the loader,
    ''' so paging results reach the caller. If anything throws, the exception goes to
    ''' EkException.ThrowException.
    ''' </summary>
    Private Function pGetEcmCollection(ByVal nID As Long, ByVal GetHTML As Boolean, ByVal GetAnalyticsData As Boolean, ByVal ColPreviewMode As Boolean, ByVal ReturnOutOfDateItems As Boolean, ByVal GetContents As Boolean, ByVal type As ContentResultType, Optional ByVal AdministrateMode As Boolean = False, Optional ByVal host As String = "", Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As PageRequestData = Nothing, Optional cInfo As Collection = Nothing, Optional ByVal OrderDirection As String = "", Optional ByVal OrderBy As String = "") As Collection
        Dim cReturn As Collection
        Dim cSubInfo As Collection
        Dim theContentdata As Collection
        Dim _contentAPI As EkContentRW
        Dim cSubContent As New Collection
        Dim cDisplayContent As New Collection
        Dim lContentId As Long
        Dim lInd As Long
        Dim sTemplatePath As String
        Dim bzFolderPrivateContent As Boolean
        Dim bzItemInFolderStructure As Boolean
        Dim sSubLink As String
        Dim savelang As Long
        Dim sContentTeaser As String = ""

        pGetEcmCollection = Nothing
        Try
            ' Only a False argument is replaced by the request's work-area mode, so a caller can
            ' force administrate mode on but cannot force it off while the request is in work-area
            ' mode.
            If AdministrateMode = False Then
                ' Don't overrid the AdministrateMode if the user passes it in.
                AdministrateMode = m_RequestInfo.WorkAreaOperationMode
            End If
            ' When GetContents is False no item list is loaded, so the result carries only the
            ' header fields and an empty "Contents".
            bzItemInFolderStructure = GetContents
            ' Saved so the per-item language changes in the loop can be undone once every item has
            ' been processed.
            savelang = m_RequestInfo.ContentLanguage
            cReturn = New Collection
            _contentAPI = New EkContentRW(m_RequestInfo)
            If cInfo Is Nothing Then
                ' A Staged result type asks the loader for staged data. Collection preview mode is
                ' treated the same as administrate mode when loading.
                Dim preview As Boolean = (type = ContentResultType.Staged)
                Dim administrator As Boolean = (AdministrateMode Or ColPreviewMode)
                If bzItemInFolderStructure Then
                    cInfo = _contentAPI.GetCollectionWithItem(nID, preview, administrator, EnablePaging, PagingData, OrderDirection, OrderBy)
                Else
                    ' This branch runs only when bzItemInFolderStructure is False, so the loader
                    ' always gets False for it here. CInt(GetHTML) gives -1 for True and 0 for
                    ' False.
                    cInfo = _contentAPI.GetEcmCollectionByID(nID, CInt(GetHTML), bzItemInFolderStructure, preview, EnablePaging, PagingData, False)
                End If
            End If
            ' An empty header leaves cReturn as a new empty collection. The Count check at the end
            ' then skips "Contents", so the caller gets an empty collection back.
            If cInfo.Count Then
                ' A template is used only when the key exists and its value is non-empty. An empty
                ' sTemplatePath later makes every item link come from the item's own filename or
                ' quicklink.
                If EkFunctions.DoesKeyExist(cInfo, "CollectionTemplate") AndAlso Len(cInfo.Item("CollectionTemplate")) Then
                    sTemplatePath = AppendSitePathToFile(CStr(cInfo.Item("CollectionTemplate")))
                Else
                    sTemplatePath = ""
                End If
                If bzItemInFolderStructure Then
                    ' The raw item list is taken out of the header and its key removed, because
                    ' "Contents" is added again at the end with the filtered list. A second Add
                    ' with the same key would throw.
                    cSubContent = CType(cInfo.Item("Contents"), Collection)
                    cInfo.Remove("Contents")
                Else
                    cSubContent = New Collection
                End If
                ' The header object itself becomes the result, so every header field passes
                ' through unchanged.
                cReturn = cInfo
                cReturn.Add(sTemplatePath, "TemplatePath")

                If cSubContent.Count Then
                    Dim EndDateModeFolderException As Boolean
                    For lInd = 1 To cSubContent.Count
                        cSubInfo = New Collection
                        theContentdata = CType(cSubContent(lInd), Collection)

                        ' The item's language is set on the shared request info before the lookups
                        ' for this item, such as GetContentByID, GetEditContent and GetQuicklink.
                        m_RequestInfo.ContentLanguage = CInt(theContentdata("ContentLanguage"))

                        ' An inherited item takes its privacy from the folder flag, and a
                        ' non-inherited item takes it from its own PrivateContent flag.
                        If (CBool(theContentdata("Inherited")) And theContentdata("FolderPrivateContent")) Or ((theContentdata("Inherited") = False) And theContentdata("PrivateContent")) Then
                            bzFolderPrivateContent = True
                        Else
                            bzFolderPrivateContent = False
                        End If

                        ' Stored on the item so the quicklink call below can pass it on.
                        theContentdata.Add(bzFolderPrivateContent, "Private")
                        lContentId = CLng(theContentdata("ContentID"))

                        ' This flag means "include this item". It starts True, and each check
                        ' below can clear it. The go-live branch can also set it back to True.
                        EndDateModeFolderException = True

                        If theContentdata.Count Then
                            ' Unpublished items whose status is neither P nor D are hidden from
                            ' ordinary site visitors but kept in administrate or preview mode.
                            If theContentdata("Published") = 0 And _
                               (Not (theContentdata("ContentStatus") = "P" Or theContentdata("ContentStatus") = "D")) And _
                               (Not AdministrateMode) And _
                               Not (m_RequestInfo.PreviewMode) Then

                                EndDateModeFolderException = False
                            End If
                            ' P and D items depend on go-live. If live and not D, the item is
                            ' reloaded as active content and included, even when it was
                            ' unpublished. Example: status P, Published 0, visitor mode, go-live
                            ' passed gives a reload and the item is shown; go-live not yet reached
                            ' gives the item hidden at 115.
                            If (theContentdata("ContentStatus") = "P" Or theContentdata("ContentStatus") = "D") Then
                                ' Get approved content:
                                If pCheckGoLive(CType(theContentdata("ContentStatus"), String), lContentId, theContentdata("GoLive")) Then
                                    ' Content is live. If it was submit for publication, it automatically went live.
                                    ' so lets make it active:
                                    If theContentdata("ContentStatus") <> "D" Then
                                        ' The reloaded data replaces the item, so every field
                                        ' below comes from the active version. Its "filename" is
                                        ' reset to the quicklink.
                                        theContentdata = _contentAPI.GetContentByID(CLng(theContentdata("ContentID")), False, False, True)
                                        If Not (theContentdata Is Nothing) Then
                                            If EkFunctions.DoesKeyExist(theContentdata, "filename") Then
                                                theContentdata.Remove("filename")
                                            End If
                                            theContentdata.Add((theContentdata("Quicklink")), "filename")
                                        End If
                                        EndDateModeFolderException = True
                                    Else
                                        ' A live D item is always excluded here, whatever the
                                        ' mode.
                                        EndDateModeFolderException = False
                                    End If
                                Else
                                    If Not (m_RequestInfo.PreviewMode) And theContentdata("Published") = 0 And Not (AdministrateMode) Then
                                        EndDateModeFolderException = False
                                    End If
                                End If
                            End If
                            ' pCheckEndDate_action is only called for items still included.
                            ' Expired items are dropped unless the caller asked for out-of-date
                            ' items or the request is in administrate mode.
                            If ((EndDateModeFolderException) AndAlso (pCheckEndDate_action(theContentdata, False)) AndAlso (ReturnOutOfDateItems = False) And (AdministrateMode = False)) Then
                                EndDateModeFolderException = False
                            End If
                            If EndDateModeFolderException Then
                                ' In preview mode, for a user not in membership, items with status
                                ' O, I, T, S or P are replaced by their edit version, so the
                                ' preview shows pending changes instead of the active copy.
                                If m_RequestInfo.PreviewMode AndAlso Not IsUserInMembership() AndAlso (CType(theContentdata("ContentStatus"), String) = "O" Or CType(theContentdata("ContentStatus"), String) = "I" Or CType(theContentdata("ContentStatus"), String) = "T" Or CType(theContentdata("ContentStatus"), String) = "S" Or CType(theContentdata("ContentStatus"), String) = "P") Then
                                    theContentdata = Nothing
                                    theContentdata = _contentAPI.GetEditContent(CLng(lContentId))
                                    If Not (theContentdata Is Nothing) Then
                                        If EkFunctions.DoesKeyExist(theContentdata, "filename") Then
                                            theContentdata.Remove("filename")
                                        End If
                                        theContentdata.Add((theContentdata("Quicklink")), "filename")
                                    End If
                                    ' For assets in this preview path, the HTML is swapped: media
                                    ' type 104 gets its MediaText, and every other asset gets an
                                    ' empty string.
                                    If EkFunctions.DoesKeyExist(theContentdata, "AssetID") Then
                                        If Not (IsNothing(theContentdata("AssetID"))) AndAlso theContentdata("AssetID") <> "" Then
                                            If EkFunctions.DoesKeyExist(theContentdata, "ContentHtml") Then
                                                If theContentdata("ContentType") = 104 Then
                                                    theContentdata.Remove("ContentHtml")
                                                    theContentdata.Add((theContentdata("MediaText")), "ContentHtml")
                                                Else
                                                    theContentdata.Remove("ContentHtml")
                                                    theContentdata.Add("", "ContentHtml")
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' The output item is rebuilt from scratch with fixed key names, so
                                ' consumers never see the loader's raw keys.
                                cSubInfo = New Collection
                                cSubInfo.Add(theContentdata("ContentTitle"), "ContentTitle")
                                cSubInfo.Add(theContentdata("ContentStatus"), "ContentStatus")

                                ' Optional source keys default to 0, so consumers can read
                                ' "ContentSubType" without checking that it exists.
                                If EkFunctions.DoesKeyExist(theContentdata, "ContentSubType") Then
                                    cSubInfo.Add(theContentdata("ContentSubType"), "ContentSubType")
                                Else
                                    cSubInfo.Add(0, "ContentSubType")
                                End If
                                ' The analytics keys exist only when GetAnalyticsData is True.
                                ' Otherwise they are absent, not zero.
                                If GetAnalyticsData Then
                                    If EkFunctions.DoesKeyExist(theContentdata, "ContentViewCount") Then
                                        cSubInfo.Add(theContentdata("ContentViewCount"), "ContentViewCount")
                                    Else
                                        cSubInfo.Add(0, "ContentViewCount")
                                    End If
                                    If EkFunctions.DoesKeyExist(theContentdata, "ContentRatingCount") Then
                                        cSubInfo.Add(theContentdata("ContentRatingCount"), "ContentRatingCount")
                                    Else
                                        cSubInfo.Add(0, "ContentRatingCount")
                                    End If
                                    If EkFunctions.DoesKeyExist(theContentdata, "ContentRatingAverage") Then
                                        cSubInfo.Add(theContentdata("ContentRatingAverage"), "ContentRatingAverage")
                                    Else
                                        cSubInfo.Add(0, "ContentRatingAverage")
                                    End If
                                End If

                                cSubInfo.Add(theContentdata("ContentType"), "ContentType")
                                cSubInfo.Add(theContentdata("ContentID"), "ContentID")
                                cSubInfo.Add(theContentdata("ContentLanguage"), "ContentLanguage")
                                sContentTeaser = FixContentTeaser(theContentdata("ContentTeaser"))
                                cSubInfo.Add(sContentTeaser, "ContentTeaser")
                                cSubInfo.Add(theContentdata("LastEditDate"), "DateModified")
                                cSubInfo.Add(theContentdata("DisplayLastEditDate"), "DisplayDateModified")
                                cSubInfo.Add(theContentdata("EditorLname"), "EditorLname")
                                cSubInfo.Add(theContentdata("EditorFname"), "EditorFname")
                                cSubInfo.Add(theContentdata("UserID"), "UserID")
                                cSubInfo.Add(theContentdata("Comment"), "Comment")
                                cSubInfo.Add(theContentdata("GoLive"), "GoLive")
                                cSubInfo.Add(theContentdata("DisplayGoLive"), "DisplayGoLive")
                                cSubInfo.Add(theContentdata("EndDate"), "EndDate")
                                cSubInfo.Add(theContentdata("DisplayEndDate"), "DisplayEndDate")
                                cSubInfo.Add(theContentdata("EndDateAction"), "EndDateAction")
                                cSubInfo.Add(theContentdata("FolderID"), "FolderID")
                                cSubInfo.Add(theContentdata("DateCreated"), "DateCreated")
                                ' Not displaying GMT for DateCreated
                                cSubInfo.Add(CStr(theContentdata("DateCreated")), "DisplayDateCreated")
                                cSubInfo.Add(theContentdata("ContentText"), "ContentText")

                                ' special code to let user add an thumbnail image xyz_t.ext
                                If theContentdata("Image") = "" Then
                                    cSubInfo.Add(EkFunctions.AppendSitePathToContentImage("", m_RequestInfo.SitePath, m_RequestInfo.AppImgPath), "Image")
                                    cSubInfo.Add(cSubInfo("Image"), "ImageThumbnail")
                                Else
                                    cSubInfo.Add(QualifyForDomainURL(host, theContentdata("stagingdomain"), theContentdata("productiondomain"), m_RequestInfo.SitePath, theContentdata("Image")), "Image")
                                    cSubInfo.Add(EkFunctions.GetThumbnailForContent(cSubInfo("Image")), "ImageThumbnail")
                                End If

                                If EkConstants.IsAssetContentType(CLng(theContentdata("ContentType")), True) Then
                                    'Used to provide additional information when item is Asset
                                    cSubInfo.Add(theContentdata("AssetID"), "AssetID")
                                    cSubInfo.Add(theContentdata("AssetVersion"), "AssetVersion")
                                    cSubInfo.Add(theContentdata("FileExtension"), "FileExtension")
                                    cSubInfo.Add(theContentdata("Icon"), "Icon")
                                    ' Assets with no "ImageUrl" fall back to their icon, so
                                    ' "ImageUrl" is always present for asset types.
                                    If Not (EkFunctions.DoesKeyExist(theContentdata, "ImageUrl")) Then
                                        theContentdata.Add(theContentdata("Icon"), "ImageUrl")
                                    End If
                                    cSubInfo.Add(theContentdata("ImageUrl"), "ImageUrl")
                                    cSubInfo.Add(theContentdata("MimeType"), "MimeType")
                                End If
                                ' An unpublished asset that is not approved links to the
                                ' current-version view URL of its asset ID, not to its stored
                                ' filename.
                                If (theContentdata("ContentStatus") <> "A" AndAlso theContentdata("Published") = 0 AndAlso EkConstants.IsAssetContentType(CLng(theContentdata("ContentType")), True)) Then
                                    theContentdata.Remove("filename")
                                    theContentdata.Add(_contentAPI.GetViewCurrentUrl(0, CStr(theContentdata("AssetID"))), "filename")
                                End If
                                If sTemplatePath.Trim.Length = 0 OrElse theContentdata("filename").ToString.ToLower.IndexOf("downloadasset.aspx") > -1 Then
                                    If theContentdata("filename").IndexOf("http://") > -1 Or theContentdata("filename").IndexOf("https://") > -1 Then
                                        sSubLink = theContentdata("filename")
                                    Else
                                        If (host = "") Then
                                            ' Because host is reassigned here, later items in the
                                            ' same loop reuse this default without asking for it
                                            ' again.
                                            host = RequestInformation.HostUrl
                                        End If

                                        If (EkFunctions.DoesKeyExist(theContentdata, "Private")) Then
                                            sSubLink = GetQuicklink(theContentdata("filename"), CLng(theContentdata("contentID")), CInt(theContentdata("contentlanguage")), CInt(theContentdata("contenttype")), host, theContentdata("stagingdomain"), theContentdata("productiondomain"), theContentdata("Private"))
                                        Else
                                            sSubLink = GetQuicklink(theContentdata("filename"), CLng(theContentdata("contentID")), CInt(theContentdata("contentlanguage")), CInt(theContentdata("contenttype")), host, theContentdata("stagingdomain"), theContentdata("productiondomain"), False)
                                        End If
                                    End If
                                ElseIf CLng(theContentdata("ContentType")) = 2 Then
                                    If sTemplatePath.IndexOf("?") > -1 Then
                                        sSubLink = sTemplatePath & "&ekfrm=" & theContentdata("ContentID")
                                    Else
                                        sSubLink = sTemplatePath & "?ekfrm=" & theContentdata("ContentID")
                                    End If
                                Else
                                    If sTemplatePath.IndexOf("?") > -1 Then
                                        sSubLink = sTemplatePath & "&id=" & theContentdata("ContentID")
                                    Else
                                        sSubLink = sTemplatePath & "?id=" & theContentdata("ContentID")
                                    End If
                                End If
                                cSubInfo.Add(sSubLink, "ContentLinks")
                                ' For asset links not already pointing at downloadasset.aspx,
                                ' "FileName" points to the asset view URL. Unapproved unpublished
                                ' assets use the current-version URL. Every other item reuses the
                                ' link.
                                If EkConstants.IsAssetContentType(CLng(theContentdata("ContentType")), True) AndAlso sSubLink.ToLower.IndexOf("downloadasset.aspx?") = -1 Then
                                    If theContentdata("ContentStatus") <> "A" AndAlso theContentdata("Published") = 0 Then
                                        cSubInfo.Add(_contentAPI.GetViewCurrentUrl(0, CStr(theContentdata("AssetID"))), "FileName")
                                    Else
                                        cSubInfo.Add(GetViewUrl(0, theContentdata("AssetID")), "FileName")
                                    End If
                                Else
                                    cSubInfo.Add(sSubLink, "FileName")
                                End If

                                ' Copied from ContentLinks as it is at this point. Private
                                ' condensing below replaces it.
                                cSubInfo.Add(cSubInfo("ContentLinks"), "TemplateLink")
                                ' With GetHTML False, "ContentHtml" is always present but empty.
                                If (GetHTML) Then
                                    If (theContentdata("ContentType") = 104) Then
                                        ' Media Snippet
                                        'Return a place holder with the proper markup for a video snippet.
                                        Dim _htmlRW As String = String.Empty
                                        ' Keeps the media markup up to and including the closing
                                        ' root tag, whose length is 7. Example: if "</root>"
                                        ' starts at index 50, the first 57 characters are kept.
                                        _htmlRW = theContentdata("ContentHTML").Substring(0, theContentdata("ContentHTML").IndexOf("</root>") + 7)
                                        cSubInfo.Add(CreateMultimediaSnippetHtml(_htmlRW, theContentdata("ContentID"), theContentdata("PrivateContent")), "ContentHtml")
                                    Else
                                        cSubInfo.Add(theContentdata("ContentHtml"), "ContentHtml")
                                    End If
                                Else
                                    cSubInfo.Add("", "ContentHtml")
                                End If
                                ' Defaults to an empty string so "OrderLoc" is always present for
                                ' sorting consumers.
                                If EkFunctions.DoesKeyExist(theContentdata, "OrderLoc") Then
                                    cSubInfo.Add(theContentdata("OrderLoc"), "OrderLoc")
                                Else
                                    cSubInfo.Add("", "OrderLoc")
                                End If

                                ' condense info if this is from the private folder and user doesn't have read access
                                If bzFolderPrivateContent Then
                                    If IsAllowed(theContentdata("ContentID"), 0, "content", "ReadOnly", 0) Then
                                        cDisplayContent.Add(cSubInfo)
                                    Else
                                        If AdministrateMode Then
                                            ' Collection values cannot be replaced in place, so
                                            ' each masked key is removed and then added again with
                                            ' a placeholder.
                                            cSubInfo.Remove("ContentTitle")
                                            cSubInfo.Remove("ContentTeaser")
                                            cSubInfo.Remove("DateModified")
                                            cSubInfo.Remove("DisplayDateModified")
                                            cSubInfo.Remove("EditorLname")
                                            cSubInfo.Remove("EditorFname")
                                            ' Collection keys are case-insensitive, so this
                                            ' removes the "ContentHtml" entry added above.
                                            cSubInfo.Remove("ContentHTML")
                                            cSubInfo.Remove("ContentLinks")
                                            cSubInfo.Remove("Comment")
                                            cSubInfo.Remove("GoLive")
                                            cSubInfo.Remove("DisplayGoLive")
                                            cSubInfo.Remove("EndDate")
                                            cSubInfo.Remove("DisplayEndDate")
                                            cSubInfo.Remove("FolderID")
                                            cSubInfo.Remove("DisplayDateCreated")
                                            cSubInfo.Remove("ContentStatus")
                                            cSubInfo.Remove("ContentText")
                                            cSubInfo.Remove("TemplateLink")
                                            cSubInfo.Remove("FileName")
                                            cSubInfo.Add("--Private Content", "ContentTitle")
                                            cSubInfo.Add("--Private Content", "ContentTeaser")
                                            ' DateModified keeps a real date type, the current UTC
                                            ' time, so date consumers do not fail on the
                                            ' placeholder text.
                                            cSubInfo.Add(Date.UtcNow, "DateModified")
                                            cSubInfo.Add("--Private Content", "DisplayDateModified")
                                            cSubInfo.Add("--Private Content", "EditorLname")
                                            cSubInfo.Add("--Private Content", "EditorFname")
                                            cSubInfo.Add("--Private Content", "ContentHTML")
                                            cSubInfo.Add("--Private Content", "Comment")
                                            cSubInfo.Add("--Private Content", "GoLive")
                                            cSubInfo.Add("--Private Content", "DisplayGoLive")
                                            cSubInfo.Add("--Private Content", "EndDate")
                                            cSubInfo.Add("--Private Content", "DisplayEndDate")
                                            cSubInfo.Add("--Private Content", "FolderID")
                                            cSubInfo.Add("--Private Content", "DisplayDateCreated")
                                            cSubInfo.Add("", "ContentStatus")
                                            cSubInfo.Add("--Private Content", "ContentText")
                                            ' InStr returns a position above 0 when "?" is
                                            ' present, which counts as True. Example: "/page.aspx"
                                            ' becomes "/page.aspx?id=0".
                                            If InStr(sTemplatePath, "?") Then
                                                cSubInfo.Add(sTemplatePath & "&id=0", "ContentLinks")
                                            Else
                                                cSubInfo.Add(sTemplatePath & "?id=0", "ContentLinks")
                                            End If
                                            cSubInfo.Add(cSubInfo("ContentLinks"), "TemplateLink")
                                            cSubInfo.Add(cSubInfo("ContentLinks"), "FileName")
                                            cDisplayContent.Add(cSubInfo)
                                        End If
                                    End If
                                Else
                                    cDisplayContent.Add(cSubInfo)
                                End If
                                cSubInfo = Nothing
                            End If
                        End If
                        ' Cleared every pass so a Nothing from the reload or edit lookup cannot
                        ' carry over to the next item.
                        theContentdata = Nothing
                    Next lInd
                    ' Restores the language saved before the loop, so the request is left as the
                    ' caller set it.
                    m_RequestInfo.ContentLanguage = savelang
                End If
            End If
            ' A non-empty header always has "TemplatePath" by this point, so "Contents" is skipped
            ' only for an empty header.
            If cReturn.Count > 0 Then
                cReturn.Add(cDisplayContent, "Contents")
            End If
            ' The return value holds its own reference, so setting cReturn to Nothing in Finally
            ' does not empty the result.
            pGetEcmCollection = cReturn
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cReturn = Nothing
            cInfo = Nothing
            cSubInfo = Nothing
            theContentdata = Nothing
            _contentAPI = Nothing
            cSubContent = Nothing
            cDisplayContent = Nothing
        End Try
    End Function

    Private Function pResolveFullPaths(ByVal sUrl As String, ByVal Html As String) As String
        Const cFindBuff As String = "src=" & Chr(34) & "/"
        Const cHrefBuff As String = "href=" & Chr(34) & "/"

        ' Replace compares case-sensitively here, so SRC="/ or single-quoted and relative paths
        ' are left unchanged.
        pResolveFullPaths = Replace(Replace(Html, cFindBuff, "src=" & Chr(34) & "http://" & sUrl & "/"), cHrefBuff, "href=" & Chr(34) & "http://" & sUrl & "/")
    End Function

    ''' <summary>
    ''' HTML-escapes text and removes some right double quotation marks. Example: a&lt;b &amp; c
    ''' becomes a&amp;lt;b &amp;amp; c.
    ''' </summary>
    Private Function pEscapeChar(ByVal Html As String) As String
        ' & must be escaped first, or the &lt; and &gt; produced next would become &amp;lt;
        ' and &amp;gt;. The later replacements act on the right double quotation mark
        ' (U+201D): it is removed when followed by a space, and dropped between ";" and "&".
        pEscapeChar = Replace(Replace(Replace(Replace(Replace(Replace(Html, "&", "&amp;"), "<", "&lt;"), ">", "&gt;"), ChrW(8221) & " ", ""), ";" & ChrW(8221) & "&", ";&"), ChrW(8221) & "  ", " ")
    End Function

#End Region

#End Region

#Region "FUNCTIONS - Private"

#End Region

End Class
