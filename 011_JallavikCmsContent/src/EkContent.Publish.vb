' Publishes a content item through the data layer and then runs follow-up work on the published
' item. The HTML is scanned for spans with the MakeLink class. Each such span gets a new stub
' content item, and the span is replaced with an anchor to it. If any span changed, the item is
' saved, checked in and submitted again. The method then syncs library entries for assets, runs
' blog ping, trackback and watch notifications, and queues Page Builder search indexing on
' background threads that post collections to MakePageBuilderRequest. Finally it evicts cached
' content blocks, using m_RequestInfo for host, language and path data throughout.
Imports System.Text.RegularExpressions

Partial Public Class EkContent
    Implements Cms.DataIO.IPermission

#Region "Members"

#End Region

#Region "Publish"
    ''' <summary>
    ''' Returns the result of EkContentRW.PublishContent unchanged; the follow-up work does not
    ''' alter it. When ContentObj is Nothing and the follow-up branch runs, the freshly loaded
    ''' content collection is handed back through ContentObj, so the caller can reuse it without a
    ''' second load.
    ''' </summary>
    Private Function pPublish(ByVal cId As Long, Optional ByVal OriginalFolderID As Long = -1, Optional ByRef ContentObj As Collection = Nothing) As Boolean

        Dim aReturnValue As Boolean
        Dim rd As DataIO.EkContentRW

        aReturnValue = False
        Try
            Dim contentInfo As New Collection
            Dim [lib] As Library.EkLibrary
            Dim libItemColl As Collection
            Dim enableSitemapping As Boolean = False
            Dim enableWatch As Boolean = False
            rd = New Cms.DataIO.EkContentRW(m_RequestInfo)
            aReturnValue = rd.PublishContent(cId, OriginalFolderID, ContentObj)
            ' The link rewriting, library, blog and notification steps run only when
            ' PublishContent returns False. When it returns True, contentInfo stays an empty
            ' Collection, so the searchable check below finds no keys and only the cache eviction
            ' runs.
            If Not aReturnValue Then

                If (Not ContentObj Is Nothing) Then
                    contentInfo = ContentObj
                Else
                    contentInfo = rd.GetContentByID(cId, True, True, True)
                    ContentObj = contentInfo
                End If
                ' Kept separately because the item is later resubmitted from this folder, while
                ' each link may target a different folder.
                Dim origFolderId As Long = contentInfo("FolderID")

                ' Only for content type 2 is the histogram table brought in line with the form's
                ' current field list.
                If contentInfo("ContentType") = 2 Then

                    rd.SynchronizeHistogramTable(cId, GetFormFieldList(cId))
                End If

                ' UPDATE Links on the page
                Dim cContent As String = ""
                Dim modifiedLink As Boolean = False

                cContent = contentInfo("ContentHtml")
                ' Matches a span whose class is MakeLink, quoted or not, case-insensitively. Group
                ' 4 captures the inner HTML lazily, so the first closing span ends the match.
                ' Without the Singleline option the dot does not cross line breaks, so a MakeLink
                ' span whose text spans lines is not matched.
                Dim aPattern As String = "<span([^>]*)class=(""MakeLink""|MakeLink)([^>]*)>(.*?)</span>" 'Class pattern 

                Dim mc As MatchCollection = Text.RegularExpressions.Regex.Matches(cContent, aPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim patternSearchMap As MatchCollection = Nothing
                Dim sAttributeName As String = "" ' attributes pattern
                Dim matchExisting As Match
                For ctr As Integer = 0 To mc.Count - 1
                    patternSearchMap = Nothing
                    sAttributeName = ""
                    matchExisting = mc(ctr)
                    Dim oldContentLink As String = matchExisting.Value
                    Dim replaceContentLink As String = ""
                    Dim spanContents As String = ""
                    Dim filteredContent As String = ""
                    ' Each link defaults to the publishing item's folder and language; a numeric
                    ' folderid attribute on the span overrides the folder.
                    Dim localTargetFolderID As Long = origFolderId
                    Dim localContentLanguage As Integer = contentInfo("ContentLanguage")
                    Dim localTargetType As String = ""
                    Dim classIdx As Integer = oldContentLink.ToLower().IndexOf("class=""makelink")
                    If matchExisting.Groups.Count > 0 Then
                        ' Group 0 is always present, so the last group is the captured inner HTML,
                        ' and its tag-stripped text becomes the default title for the new item.
                        spanContents = matchExisting.Groups(matchExisting.Groups.Count - 1).Value
                        filteredContent = Common.EkFunctions.RemoveHTML(spanContents)
                    End If

                    ' Captures name=value pairs, with the value either double-quoted or running to
                    ' the next space or '>'. The whole matched span, inner HTML included, is
                    ' scanned, so pairs inside nested tags are read as well.
                    sAttributeName = "([^ ]*)=(""[^"">]*""|[^ >]*)"
                    patternSearchMap = Text.RegularExpressions.Regex.Matches(oldContentLink, sAttributeName, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    For mapCtr As Integer = 0 To patternSearchMap.Count - 1
                        Dim attributeName As String = ""
                        Dim attributeValue As String = ""
                        If (patternSearchMap(mapCtr).Groups.Count > 2) Then
                            attributeName = patternSearchMap(mapCtr).Groups(patternSearchMap(mapCtr).Groups.Count - 2).Value
                            attributeValue = patternSearchMap(mapCtr).Groups(patternSearchMap(mapCtr).Groups.Count - 1).Value

                            'trim out surrounding quotes. the regex could return these in some cases
                            If (attributeValue.Length > 2) AndAlso (attributeValue(0)) = """" Then
                                attributeValue = attributeValue.Substring(1, attributeValue.Length - 2)
                            End If

                        End If

                        Select Case attributeName.ToLowerInvariant()
                            Case "folderid"
                                ' A non-numeric folderid is ignored and the folder default stays
                                ' in place.
                                If Common.EkFunctions.IsNumeric(attributeValue) Then
                                    localTargetFolderID = Convert.ToInt64(attributeValue)
                                End If
                            Case "category" 'Ignore for making a link internal
                            Case "target"
                                localTargetType = attributeValue
                            Case "wikititle"
                                ' A wikititle attribute replaces the span's visible text as the
                                ' title of the new item.
                                filteredContent = attributeValue
                        End Select

                    Next
                    Dim addContentID As Long = 0

                    Try
                        Dim sFullUrl As String = ""
                        Dim sXmlConfig As String
                        ' The initial body is chosen in this order. If the publishing item carries
                        ' XML configuration, the body is an empty root element. Otherwise it is an
                        ' HTML stub naming the title, or "No Title" when the title is blank.
                        If (Common.EkFunctions.DoesKeyExist(contentInfo, "XmlConfiguration") AndAlso contentInfo("XmlConfiguration").count > 0) Then
                            sXmlConfig = "<root></root>"
                        ElseIf (filteredContent Is Nothing OrElse filteredContent.Trim() = "") Then
                            sXmlConfig = "New Content:<br />" & "Content for <strong><font color=""#FF0000"" size=""+1"">No Title</font></strong><br/>"
                        Else
                            sXmlConfig = "New Content:<br />" & "Content for <strong><font color=""#FF0000"" size=""+1"">" & filteredContent & "</font></strong><br/>"
                        End If
                        Dim xmlConfigs As Cms.XmlConfigData() = GetEnabledXmlConfigsByFolder(localTargetFolderID)
                        ' When the target folder does not allow unformatted content, the default
                        ' XML configuration's initial document overrides the body chosen above; if
                        ' no configuration is marked default, the earlier body stays.
                        If Not Common.EkFunctions.IsNonFormattedContentAllowed(xmlConfigs) Then
                            For Each xmlData As XmlConfigData In xmlConfigs
                                If xmlData.IsDefault Then
                                    sXmlConfig = GetInitialDocument(xmlData.PackageXslt)
                                    Exit For
                                End If
                            Next
                        End If

                        If (filteredContent Is Nothing OrElse filteredContent.Trim() = "") Then
                            filteredContent = "No Title"
                        End If

                        ' Creates the stub item in the target folder and language with the
                        ' resolved title and body; its new ID is what the link will point to.
                        addContentID = AddContent("", "", "", "", filteredContent, "", sXmlConfig, "", "<br /><!-- Wiki Summary -->", _
                        localContentLanguage, localTargetFolderID, "", "", "")
                        If addContentID > 0 Then
                            If (m_RequestInfo.LinkManagement) Then
                                ' The '&' is written as &amp; because the URL goes into an
                                ' href attribute in HTML.
                                sFullUrl = (m_RequestInfo.ApplicationPath) & "linkit.aspx?LinkIdentifier=id&amp;ItemID=" & addContentID
                            Else
                                ' The quicklink may contain query separators, so every '&' is
                                ' escaped before it goes into the href attribute.
                                sFullUrl = GetContentQlink(addContentID, localTargetFolderID).Replace("&", "&amp;")
                            End If
                        End If

                        modifiedLink = True
                        ' When AddContent returns 0 or less, sFullUrl is still empty and the
                        ' anchor is written with an empty href. The target attribute is added only
                        ' when the span carried one, and the span's original inner HTML becomes
                        ' the anchor text.
                        replaceContentLink = "<a href=""" & sFullUrl & """" & IIf((localTargetType.Length > 0), " target=""" & localTargetType & """ ", "") & ">" & spanContents & "</a>"
                        ' String.Replace swaps every identical copy of this span at once, so a
                        ' later identical match finds nothing left to replace.
                        cContent = cContent.Replace(oldContentLink, replaceContentLink)
                    Catch ex As Exception
                        ' A failure stops processing of the remaining spans, but replacements
                        ' already made in cContent are kept and still saved below.
                        EkException.WriteToEventLog(ex.Message, EventLogEntryType.Information)
                        ' do nothing if we cannot update modified link; continue publishing content.
                        Exit For
                    End Try

                Next
                ' END UPDATE the links.

                If (modifiedLink) Then
                    ' A VB Collection throws on a duplicate key, so the old HTML entry must be
                    ' removed before the rewritten HTML is stored under the same key.
                    contentInfo.Remove("ContentHtml")
                    contentInfo.Add(cContent, "ContentHtml")
                    Dim tempColl As New Collection
                    Try
                        ' The search text is rebuilt from the new HTML plus the teaser, so indexed
                        ' text matches the rewritten links.
                        contentInfo.Add(Common.EkFunctions.CreateSearchText(cContent & " " & contentInfo("ContentTeaser")), "SearchText")
                        Dim tmpContentInfo As ContentEditData = GetContentForEditing(cId)
                        ' The order matters: save the rewritten HTML, check the item in, then
                        ' submit it again from its original folder. Any failure in these steps
                        ' is logged and publishing continues.
                        SaveContentv2_0(contentInfo)
                        CheckIn(cId, "")
                        SubmitForPublicationv2_0(cId, origFolderId, "")
                    Catch ex As Exception
                        EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error)
                    Finally
                    End Try
                Else
                    ' Subscribers are notified directly only when no link was rewritten; in the
                    ' other branch the item goes through submission again.
                    NotifySubscriptionSubsystem(cId)
                End If
                ' END UPDATE Links on the page

                ' Update Library item:
                [lib] = New Library.EkLibrary(m_RequestInfo)

                ' Library syncing applies only to assets, that is, items with a non-empty
                ' AssetVersion.
                If (Common.EkFunctions.DoesKeyExist(contentInfo, "AssetVersion") AndAlso Not IsNothing(contentInfo("AssetVersion")) AndAlso contentInfo("AssetVersion") <> "") Then
                    ' An existing library item is updated in place; otherwise the else branch may
                    ' create a new one for image assets.
                    libItemColl = [lib].GetLibraryItemByContentID(cId, -9999, False)
                    If libItemColl.Count > 0 Then
                        If (Common.EkFunctions.DoesKeyExist(libItemColl, "LibraryTitle")) Then
                            libItemColl.Remove("LibraryTitle")
                            libItemColl.Add(contentInfo("ContentTitle"), "LibraryTitle")
                        Else
                            libItemColl.Add(contentInfo("ContentTitle"), "LibraryTitle")
                        End If
                        If ((Common.EkFunctions.DoesKeyExist(contentInfo, "LibraryType")) AndAlso (contentInfo("LibraryType").ToString().ToLowerInvariant() = "images")) Then
                            libItemColl.Remove("LibraryFilename")
                            ' For images the filename is rebuilt from the folder chain. For
                            ' example, a parent chain of "0,12,45" with AssetID 987 and extension
                            ' png gives "0/12/45/987.png".
                            libItemColl.Add(rd.GetFolderParentFolderIdRecursive(contentInfo("FolderID")).Replace(",", "/") & "/" & contentInfo("AssetID") & "." & contentInfo("FileExtension"), "LibraryFilename")
                        End If
                        ' Marks the update as coming from publishing before it is saved as the
                        ' internal admin user.
                        libItemColl.Add(True, "PublishProcess")
                        [lib].UpdateLibraryItemByIDv2_0(libItemColl, EkConstants.InternalAdmin, libItemColl("ContentType"))
                    Else
                        Dim lfMimeType As String = rd.GetMimeType(contentInfo("AssetVersion"))
                        ' Only assets whose MIME type contains "image" get a new library entry;
                        ' other assets without one are left alone.
                        If (lfMimeType.IndexOf("image") <> -1) Then
                            If (Common.EkFunctions.DoesKeyExist(contentInfo, "ContentType") = False) Then
                                ' Missing type and MIME entries are filled in so
                                ' AddLibraryItemv2_0 receives a complete collection.
                                contentInfo.Add(CType(7, Common.EkEnumeration.CMSContentType), "ContentType")
                            End If
                            If (Common.EkFunctions.DoesKeyExist(contentInfo, "MimeType") = False) Then
                                contentInfo.Add(lfMimeType, "MimeType")
                            End If
                            contentInfo.Add("images", "LibraryType")
                            If (Common.EkFunctions.DoesKeyExist(contentInfo, "AssetUrl")) Then
                                contentInfo.Add(contentInfo("AssetUrl"), "LibraryFilename")
                            Else
                                ' Derives the asset path relative to its storage root from the
                                ' view URL. The root is replaced with "$", and everything after
                                ' the marker is kept.
                                Dim lfPrivateContent As Boolean = contentInfo("PrivateContent")
                                Dim currViewUrl As String = ""
                                Dim startIndex As Integer = -1
                                Dim delimLen As Integer = 1
                                If (lfPrivateContent) Then
                                    ' Private example: "/site/privateassets/12/987.png" becomes
                                    ' "/site/$/12/987.png". The "$/" marker is found, and skipping
                                    ' two characters leaves "12/987.png".
                                    currViewUrl = rd.GetViewUrl(106, contentInfo("AssetID")).ToLower().Replace("privateassets", "$")
                                    startIndex = currViewUrl.IndexOf("$/")
                                    delimLen = 2
                                Else
                                    ' Public example: with an asset path of "/site/assets/", the
                                    ' URL "/site/assets/12/987.png" becomes "$12/987.png", and
                                    ' skipping one character leaves "12/987.png".
                                    currViewUrl = rd.GetViewUrl(106, contentInfo("AssetID")).ToLower().Replace(m_RequestInfo.AssetPath.ToLower(), "$")
                                End If
                                ' If the two-character marker is absent, the search falls back to
                                ' a single "$". If no "$" exists at all, startIndex + 1 is 0 and
                                ' the whole lowered URL is kept.
                                If (startIndex = -1) Then
                                    startIndex = currViewUrl.IndexOf("$")
                                    delimLen = 1
                                End If
                                currViewUrl = currViewUrl.Substring(startIndex + delimLen)
                                contentInfo.Add(currViewUrl, "LibraryFilename")
                                ' Called with the computed relative path before the new library
                                ' item is added.
                                [lib].DeleteImageAssetLibEntryOnMove(contentInfo("ContentID"), currViewUrl)
                            End If
                            If (Common.EkFunctions.DoesKeyExist(contentInfo, "LibraryTitle")) Then
                                contentInfo.Remove("LibraryTitle")
                                contentInfo.Add(contentInfo("ContentTitle"), "LibraryTitle")
                            Else
                                contentInfo.Add(contentInfo("ContentTitle"), "LibraryTitle")
                            End If
                            ' ParentID defaults to the item's folder when the collection does not
                            ' already carry one.
                            If (Common.EkFunctions.DoesKeyExist(contentInfo, "ParentID") = False) Then
                                contentInfo.Add(contentInfo("FolderID"), "ParentID")
                            End If
                            [lib].AddLibraryItemv2_0(contentInfo, EkConstants.InternalAdmin, contentInfo("ContentType"))
                        End If
                    End If
                End If
                ' END Update library item.

                ' Sitemap/Watchers:
                If (contentInfo.Contains("ContentType")) Then
                    If (contentInfo("ContentType") <> "1111") Then     'Dont send contentselect
                        If contentInfo.Contains("ContentMetadata") AndAlso contentInfo("ContentMetadata").count > 0 Then

                            'WATCH
                            Dim blogQuickLink As String = ""
                            'Watch/Notify - Start building the Quicklink
                            Dim contentdataColl As New Collection
                            Dim notifyaddr As String = ""
                            Dim BlogID As String = ""
                            ' The scheme prefix is combined with host, port and quicklink below to
                            ' form an absolute URL for pings and notifications.
                            Dim httptype As String = Common.EkFunctions.TellaraGetHttpType(m_RequestInfo)

                            Dim metaDataColl As Collection = CType(contentInfo("ContentMetadata"), Collection)
                            ' Each metadata entry is a Collection; item 1 holds the metadata type
                            ' ID and item 4 holds its value.
                            For i As Integer = 1 To metaDataColl.Count
                                Dim metaColl As Collection = CType(metaDataColl(i), Collection)
                                Select Case Convert.ToInt64(metaColl(1))
                                    Case 13 'blogtrackback
                                        BlogID = metaColl(4).ToString()
                                    Case 14 'notifypinglist
                                        ' Any ping list value other than "no" enables sitemap
                                        ' notification. Watch pinging also needs a yes value and
                                        ' content type 1 or 3.
                                        If metaColl(4).ToString().Trim().ToLower <> "no" Then
                                            enableSitemapping = True
                                            If (Common.EkFunctions.GetBoolFromYesNo(metaColl(4).ToString())) AndAlso Not ((contentInfo("ContentType") = 2) Or (contentInfo("ContentType") = 4)) AndAlso ((contentInfo("ContentType") = 1) Or (contentInfo("ContentType") = 3)) Then

                                                enableWatch = True

                                            End If
                                            ' Scanning stops at the first enabled ping entry, so a
                                            ' blog trackback entry listed after it is not read and
                                            ' BlogID stays empty.
                                            Exit For
                                        End If

                                End Select
                            Next 'Meta tags

                            'WATCH
                            If (enableWatch Or enableSitemapping) Then 'If enable watch or sitemapped content
                                Dim hosts As String = String.Empty
                                ' Any port other than "80" is appended to the host, including the
                                ' standard HTTPS port.
                                If (m_RequestInfo.HostPort <> "80") Then
                                    hosts = ":" & m_RequestInfo.HostPort
                                End If

                                blogQuickLink = GetContentQlink(cId, contentInfo("FolderId"))

                                ' Blog settings for the folder supply the optional notify URL and
                                ' blog title; an empty collection leaves both unused.
                                contentdataColl = GetBlogData(contentInfo("FolderId"))
                                If contentdataColl.Count > 0 Then
                                    notifyaddr = contentdataColl("notifyurl")
                                End If
                                ' The language parameter is joined with '?' or '&' depending on
                                ' whether the quicklink already has a query string.
                                If (blogQuickLink.IndexOf("?") = -1) Then
                                    blogQuickLink = httptype & m_RequestInfo.HostUrl & hosts & blogQuickLink & "?LangType=" & m_RequestInfo.ContentLanguage
                                Else
                                    blogQuickLink = httptype & m_RequestInfo.HostUrl & hosts & blogQuickLink & "&LangType=" & m_RequestInfo.ContentLanguage
                                End If
                            End If

                            If (enableWatch) Then 'If watched content
                                ' Ping, trackback and notify calls all use the same absolute
                                ' quicklink and title; trackback and notify run only when their
                                ' targets were found.
                                PingLinks(contentInfo("ContentHTML"), blogQuickLink, contentInfo("ContentTitle"))
                                If (BlogID.Length > 0) Then
                                    TrackLinks(BlogID, blogQuickLink, contentInfo("ContentTitle"))
                                End If
                                If (notifyaddr.Length > 0) Then
                                    NotifyLinks(notifyaddr, blogQuickLink, contentInfo("ContentTitle"))
                                End If
                            End If

                            If (enableSitemapping) Then 'If ping is enabled
                                Try
                                    ' Failures in watcher notification are logged so that
                                    ' publishing still finishes.
                                    Dim blogPost As New BlogPostData
                                    blogPost.Id = cId
                                    blogPost.Title = contentInfo("ContentTitle")
                                    blogPost.FolderId = contentInfo("FolderID")
                                    blogPost.Html = contentInfo("ContentHTML")
                                    blogPost.Language = contentInfo("ContentLanguage")
                                    If contentdataColl.Count > 0 Then
                                        blogPost.Comment = contentdataColl("blogtitle")
                                    End If
                                    blogPost.QuickLink = blogQuickLink
                                    NotifyWatchUsersforBlog(contentInfo("FolderID"), blogPost)
                                Catch ex As Exception
                                    EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error)
                                End Try
                            End If
                        End If
                    End If 'Dont send contentselect
                End If
                ' END Sitemap/Watchers
            End If

            Dim cSearchable As Integer = 1
            ' Search data is written when IsSearchable parses to exactly 1 or when the subtype is
            ' 0. A failed parse sets cSearchable to 0, so the first test fails. VB Collection keys
            ' ignore case, so ContentSubType and ContentSubtype refer to the same entry.
            If (contentInfo.Contains("IsSearchable") AndAlso Integer.TryParse(contentInfo("IsSearchable").ToString(), cSearchable) AndAlso cSearchable = 1) _
                    OrElse (contentInfo.Contains("ContentSubType") AndAlso contentInfo("ContentSubType") = CType(0, Common.EkEnumeration.CMSContentSubtype)) Then
                WriteSearchDataForPagebuilder(contentInfo)
            End If

            Try
                ' Both cached renderings of the block are evicted, with keys ending in "0" and
                ' "1". For example, ID 55 and language 1033 give the keys "contentblock_5510330"
                ' and "contentblock_5510331".
                Dim cacheItemKey As String = "contentblock_" & cId & m_RequestInfo.ContentLanguage & "0"
                If Common.EkFunctions.IsContextValid AndAlso (Not (Context.Cache(cacheItemKey)) Is Nothing) Then
                    Context.Cache.Remove(cacheItemKey)
                End If

                cacheItemKey = "contentblock_" & cId & m_RequestInfo.ContentLanguage & "1"

                If Common.EkFunctions.IsContextValid AndAlso (Not (Context.Cache(cacheItemKey)) Is Nothing) Then
                    Context.Cache.Remove(cacheItemKey)
                End If
            Catch ex As Exception
                ' do nothing
            End Try

        Catch ex As Exception
            ' Any failure in the publish or follow-up steps that the inner handlers do not catch
            ' is handed to EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
            rd = Nothing
        End Try
        Return aReturnValue
    End Function

#End Region

    ''' <summary>
    ''' Requests a fresh index of every Page Builder page associated with the content item, then
    ''' removes those associations.
    ''' </summary>
    Private Sub UpdatePageBuilderSearch(ByVal cId As Int64)
        Dim rd As Jallavik.Cms.DataIO.EkContentRW = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim associatedPages As Hashtable
        Dim htmlPrefix As String, hostPort As String, pageBuilderURL As String
        Dim searchIndexColl As Collection
        Try
            associatedPages = rd.GetAssociatedPages(cId, m_RequestInfo.ContentLanguage)
            htmlPrefix = Common.EkFunctions.TellaraGetHttpType(m_RequestInfo)
            hostPort = String.Empty
            If (m_RequestInfo.HostPort <> "80") Then

                hostPort = ":" & m_RequestInfo.HostPort
            End If
            ' Keys have the form "pageID_language", and keys that do not split into exactly two
            ' parts are skipped. For example, "301_1033" with page path "/about.aspx" yields the
            ' site path plus "about.aspx?LangType=1033".
            For Each key As String In associatedPages.Keys
                Dim keyArray As String() = key.Split(New Char() {"_"c})
                If Not IsNothing(keyArray) AndAlso keyArray.Length = 2 Then

                    searchIndexColl = New Collection
                    pageBuilderURL = htmlPrefix & m_RequestInfo.HostUrl & hostPort & m_RequestInfo.SitePath

                    If (associatedPages.Item(key).ToString().IndexOf("?") = -1) Then
                        pageBuilderURL = pageBuilderURL & associatedPages.Item(key).ToString().TrimStart("/"c) & "?LangType=" & Convert.ToInt32(keyArray(1)).ToString()
                    Else
                        pageBuilderURL = pageBuilderURL & associatedPages.Item(key).ToString().TrimStart("/"c) & "&LangType=" & Convert.ToInt32(keyArray(1)).ToString()
                    End If

                    searchIndexColl.Add(pageBuilderURL, "url")
                    searchIndexColl.Add(Convert.ToInt64(keyArray(0)), "pageid")
                    searchIndexColl.Add(Convert.ToInt32(keyArray(1)), "pagelanguage")
                    ' Each page gets its own thread, and none is waited on. The method continues,
                    ' and the associations are deleted while the requests may still be running.
                    Dim pageBuilderThread As New System.Threading.Thread(AddressOf MakePageBuilderRequest)
                    pageBuilderThread.Start(searchIndexColl)

                End If
            Next
            ' Clean up the page associations.
            If associatedPages IsNot Nothing Then
                ' Associations are deleted only when at least one existed; a failed delete is
                ' logged without stopping the method.
                If associatedPages.Count > 0 Then
                    Try
                        rd.DeletePageAssociations(cId)
                    Catch ex As Exception
                        EkException.LogException("Exception deleting Page Builder associations for content " & ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            EkException.LogException("Exception making web request for associated Page Builder pages" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Queues search indexing for Page Builder content. Subtype 1 means the item is itself a page,
    ''' indexed through its own quicklink. Any other subtype except 3 indexes the pages the item is
    ''' placed on.
    ''' </summary>
    Private Sub WriteSearchDataForPagebuilder(ByVal cCont As Collection)
        Dim htmlPrefix As String, hostPort As String, pageBuilderURL As String
        Dim searchIndexColl As Collection
        Dim rd As DataIO.EkContentRW
        Dim associatedPages As Hashtable

        Try
            ' When ContentSubtype is missing, neither branch runs and nothing is queued.
            If (cCont.Contains("ContentSubtype")) AndAlso cCont("ContentSubtype") = CType(1, Common.EkEnumeration.CMSContentSubtype) Then
                ' A page without a quicklink cannot be addressed, so it is skipped.
                If cCont.Contains("Quicklink") AndAlso cCont("Quicklink").ToString().Length > 0 Then
                    htmlPrefix = Common.EkFunctions.TellaraGetHttpType(m_RequestInfo)
                    hostPort = String.Empty
                    If (m_RequestInfo.HostPort <> "80") Then
                        hostPort = ":" & m_RequestInfo.HostPort
                    End If
                    pageBuilderURL = htmlPrefix & m_RequestInfo.HostUrl & hostPort & m_RequestInfo.SitePath

                    If (cCont("Quicklink").ToString().IndexOf("?") = -1) Then
                        pageBuilderURL = pageBuilderURL & cCont("Quicklink").ToString().TrimStart("/"c) & "?LangType=" & m_RequestInfo.ContentLanguage
                    Else
                        pageBuilderURL = pageBuilderURL & cCont("Quicklink").ToString().TrimStart("/"c) & "&LangType=" & m_RequestInfo.ContentLanguage
                    End If

                    searchIndexColl = New Collection
                    searchIndexColl.Add(pageBuilderURL, "url")
                    ' The page ID is the content item's own ID, and the language comes from the
                    ' current request rather than from the item.
                    searchIndexColl.Add(Convert.ToInt64(cCont("ContentID")), "pageid")
                    searchIndexColl.Add(m_RequestInfo.ContentLanguage, "pagelanguage")
                    Dim pageBuilderThread As New System.Threading.Thread(AddressOf MakePageBuilderRequest)
                    pageBuilderThread.Start(searchIndexColl)
                End If
            Else
                If cCont.Contains("ContentSubtype") AndAlso cCont("ContentSubtype") <> CType(3, Common.EkEnumeration.CMSContentSubtype) Then

                    rd = New Cms.DataIO.EkContentRW(m_RequestInfo)
                    ' Unlike UpdatePageBuilderSearch, this path leaves the associations in place
                    ' after queuing the requests.
                    associatedPages = rd.GetAssociatedPages(Convert.ToInt64(cCont("ContentID")), CType(m_RequestInfo.ContentLanguage, Long))
                    htmlPrefix = Common.EkFunctions.TellaraGetHttpType(m_RequestInfo)
                    hostPort = String.Empty
                    If (m_RequestInfo.HostPort <> "80") Then

                        hostPort = ":" & m_RequestInfo.HostPort
                    End If

                    For Each key As String In associatedPages.Keys
                        Dim keyArray As String() = key.Split(New Char() {"_"c})
                        ' Same "pageID_language" key format as UpdatePageBuilderSearch; each
                        ' page's own language, not the request's, goes into the URL and the
                        ' collection.
                        If Not IsNothing(keyArray) AndAlso keyArray.Length = 2 Then

                            searchIndexColl = New Collection
                            pageBuilderURL = htmlPrefix & m_RequestInfo.HostUrl & hostPort & m_RequestInfo.SitePath

                            If (associatedPages.Item(key).ToString().IndexOf("?") = -1) Then
                                pageBuilderURL = pageBuilderURL & associatedPages.Item(key).ToString().TrimStart("/"c) & "?LangType=" & Convert.ToInt32(keyArray(1)).ToString()
                            Else
                                pageBuilderURL = pageBuilderURL & associatedPages.Item(key).ToString().TrimStart("/"c) & "&LangType=" & Convert.ToInt32(keyArray(1)).ToString()
                            End If

                            searchIndexColl.Add(pageBuilderURL, "url")
                            searchIndexColl.Add(Convert.ToInt64(keyArray(0)), "pageid")
                            searchIndexColl.Add(Convert.ToInt32(keyArray(1)), "pagelanguage")
                            Dim pageBuilderThread As New System.Threading.Thread(AddressOf MakePageBuilderRequest)
                            pageBuilderThread.Start(searchIndexColl)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors, including failed ID or language conversions, are only logged, so publishing
            ' is never interrupted by indexing.
            EkException.LogException("EkContent.WriteSearchDataForPagebuilder Exception : " & ex.Message)
        End Try
    End Sub

End Class
