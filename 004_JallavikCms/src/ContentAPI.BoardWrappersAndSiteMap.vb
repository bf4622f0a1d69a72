' Wraps the content layer (EkContentRef) for discussion boards, multi-template folder
' configuration, breadcrumbs, website maps and folder creation, and renders some of that data as
' HTML. Most public methods forward their arguments to one EkContentRef call, route any exception
' to EkException.ThrowException and otherwise return the result; shorter overloads fill in
' defaults and call a longer one. Breadcrumb HTML comes from two steps: GetFolderBreadcrumbPath
' fetches the node array, then RenderFolderBreadcrumbHtml joins the markup that CreateSitemapNode
' builds for each node. AddFolder packs a FolderRequest, library load-balance paths and library
' settings into one keyed Collection before handing it to AddContentFolderv2_0.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.UI

Imports System.Web

Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Discussion options"

    ''' <summary>
    ''' Builds "weekday, month day, year h:mm tt". The weekday and month names come from the user's
    ''' culture, but the order of the parts is fixed, and the time part uses ToString, so its AM/PM
    ''' designator follows the current thread culture rather than the user culture.
    ''' </summary>
    Private Function GetCultureSpecificDate(ByVal culturedate As Date) As String
        Dim ArgCultureInfo As New System.Globalization.CultureInfo(Me.RequestInformationRef.UserCulture)
        Dim ArgDateTimeFormatInfo As New System.Globalization.DateTimeFormatInfo
        Dim day As String = ArgCultureInfo.DateTimeFormat.GetDayName(culturedate.DayOfWeek)
        Dim month As String = ArgCultureInfo.DateTimeFormat.MonthNames(culturedate.Month - 1)
        Return day & ", " & month & " " & culturedate.Day & ", " & culturedate.Year & " " & culturedate.ToString("h:mm tt")
    End Function

    ''' <summary>
    ''' A rating of 0 returns the localized "not rated" label. Any other value becomes ten half-star
    ''' images, so the rating is read as half-stars out of ten.
    ''' </summary>
    Private Function GetRatingDisplay(ByVal rating As Integer) As String
        Dim display As String

        If (rating = 0) Then
            display = EkMsgRef.GetMessageForLanguage("lbl not rated", RequestInformationRef.ContentLanguage)
        Else
            Dim sb As New System.Text.StringBuilder
            ' Odd positions get a left half and even positions a right half, so images pair into
            ' whole stars. A position above the rating gets the "Empty" variant. For rating 7,
            ' images 1 to 7 are filled and 8 to 10 are empty, giving three and a half stars of
            ' five.
            For i As Integer = 1 To 10
                sb.Append("<img src=""" & RequestInformationRef.ApplicationPath & "images/ui/icons/star")
                If (rating < i) Then
                    sb.Append("Empty")
                End If
                If (i Mod 2 = 0) Then
                    sb.Append("Right.png")
                Else
                    sb.Append("Left.png")
                End If
                sb.Append(""" />")
            Next
            display = sb.ToString
        End If

        Return display
    End Function
#End Region
#Region "EkContent wrapper for Discussion Board"



#Region "Get Topics and replies"

''' <summary>
''' Same as the two-argument overload with moderation off and language 0.
''' </summary>
Public Function GetTopic(ByVal topicid As Long) As DiscussionBoard
    Return GetTopic(topicid, False)
End Function

''' <summary>
''' Passes language 0 through to the edit lookup.
''' </summary>
Public Function GetTopicForEdit(ByVal topicid As Long) As DiscussionBoard
    Return GetTopicForEdit(topicid, 0)
End Function

Public Function GetTopicForEdit(ByVal topicid As Long, ByVal langID As Integer) As DiscussionBoard
    Dim ret_topic As DiscussionBoard = Nothing
    Try
        ret_topic = EkContentRef.GetTopicbyIDForEdit(topicid, langID)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return (ret_topic)
End Function

Public Function GetTopic(ByVal topicid As Long, ByVal bModerate As Boolean) As DiscussionBoard
    Return GetTopic(topicid, bModerate, 0)
End Function

Public Function GetTopic(ByVal topicid As Long, ByVal bModerate As Boolean, ByVal langID As Integer) As DiscussionBoard
    Dim ret_topic As DiscussionBoard = Nothing
    Try

        ret_topic = EkContentRef.GetTopicbyID(topicid, bModerate, langID)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return (ret_topic)
End Function

''' <summary>
''' Passes -1 as the board id, so the search is not tied to one board by this wrapper.
''' </summary>
Public Function SearchReplies(ByVal ForumIDs() As Long, ByVal SearchTerms() As String, ByVal stType As Jallavik.Cms.Common.EkEnumeration.SearchTypes) As Jallavik.Cms.Content.EkTasks
    Dim tasks As Jallavik.Cms.Content.EkTasks = Nothing
    Try
        tasks = EkContentRef.SearchReplies(-1, ForumIDs, SearchTerms, stType)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return (tasks)
End Function

Public Function SearchReplies(ByVal boardid As Long, ByVal ForumIDs() As Long, ByVal SearchTerms() As String, ByVal stType As Jallavik.Cms.Common.EkEnumeration.SearchTypes) As Jallavik.Cms.Content.EkTasks
    Dim tasks As Jallavik.Cms.Content.EkTasks = Nothing
    Try
        tasks = EkContentRef.SearchReplies(boardid, ForumIDs, SearchTerms, stType)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return (tasks)
End Function

#End Region

#Region "Categories, forums"

Public Function BoardCategories(ByVal boardID As Long) As DiscussionCategory()
    Dim arr_data As DiscussionCategory() = Nothing
    Try
        arr_data = EkContentRef.GetCategoriesforBoard(boardID)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return (arr_data)
End Function
Public Function BoardForums(ByVal boardID As Long) As DiscussionForum()
    Dim arr_data As DiscussionForum() = Nothing
    Try
        arr_data = EkContentRef.GetForumsforBoard(boardID)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return (arr_data)
End Function

''' <summary>
''' The empty ArrayList is only a placeholder; the content layer's result replaces it.
''' </summary>
Public Function GetRepliesForTopics(ByVal ForumID As Long) As ArrayList
    Dim reps As New ArrayList
    Try
        reps = EkContentRef.GetRepliesForTopics(ForumID)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return (reps)
End Function

''' <summary>
''' Fetches every forum id and then loads each folder one by one, so the cost grows with the number
''' of forums.
''' </summary>
Public Function GetAllForums() As FolderData()
    Dim arr_data As FolderData()
    Try
        Dim arr_ids() As Long = EkContentRef.GetAllForums()
        ' When no ids come back the range is 0 To -1, which gives a zero-length array rather than
        ' Nothing.
        ReDim arr_data(0 To arr_ids.Length - 1)
        Dim i As Integer = 0

        For i = 0 To arr_ids.Length - 1
            arr_data(i) = GetFolderById(arr_ids(i))
        Next
        Return arr_data
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
        ' Reached only if ThrowException returns without throwing.
        Return (Nothing)
    End Try
End Function

#End Region

#Region "Security / Accounting"

Public Sub DoMoveThreadAccounting(ByVal TopicID As Long, ByVal SourceForumID As Long, ByVal TargetForumID As Long)
    Try
        EkContentRef.DoMoveThreadAccounting(TopicID, SourceForumID, TargetForumID)

    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
End Sub

#End Region

#End Region

#Region "Content Templates"

''' <summary>
''' contentid is typed Object and handed through unchanged.
''' </summary>
Public Function GetMultiTemplateASPX(ByVal contentid As Object) As TemplateData
    Try
        Return EkContentRef.GetMultiTemplateASPX(contentid)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
        Return Nothing
    End Try
End Function

''' <summary>
''' The folder's current TemplateId is looked up and passed as the default template, so only the XML
''' default changes here.
''' </summary>
Public Sub UpdateFolderMultiConfig(ByVal folder_id As Long, ByVal default_xml_id As Long, ByVal template_list As Collection, ByVal xml_list As Collection)
    EkContentRef.UpdateFolderMultiConfig(folder_id, GetFolderById(folder_id).TemplateId, default_xml_id, template_list, xml_list)
End Sub

''' <summary>
''' Unlike UpdateFolderMultiConfig, the caller supplies the default template id directly.
''' </summary>
Public Sub UpdateForumFolderMultiConfig(ByVal folder_id As Long, ByVal default_xml_id As Long, ByVal default_template_id As Long, ByVal template_list As Collection, ByVal xml_list As Collection)
    EkContentRef.UpdateFolderMultiConfig(folder_id, default_template_id, default_xml_id, template_list, xml_list)
End Sub

Public Sub CreateMulticonfigEntry(ByVal content_id As Long, ByVal folder_id As Long, ByVal language_id As Long, ByVal template_id As Long, ByVal xml_id As Long)
    EkContentRef.CreateMulticonfigEntry(content_id, folder_id, language_id, template_id, xml_id)
End Sub

Public Function GetEnabledTemplatesByFolder(ByVal folder_id As Long) As TemplateData()
    Return EkContentRef.GetEnabledTemplatesByFolder(folder_id)
End Function

Public Function GetEnabledXmlConfigsByFolder(ByVal folder_id As Long) As XmlConfigData()
    Return EkContentRef.GetEnabledXmlConfigsByFolder(folder_id)
End Function

Public Function IsInheritingXmlMultiConfig(ByVal folder_id As Long) As Boolean
    Return EkContentRef.IsInheritingXmlMultiConfig(folder_id)
End Function

Public Function IsInheritingTemplateMultiConfig(ByVal folder_id As Long) As Boolean
    Return EkContentRef.IsInheritingTemplateMultiConfig(folder_id)
End Function

Public Function GetSelectedTemplateByContent(ByVal content_id As Long, ByVal language_id As Integer) As Long
    Return EkContentRef.GetSelectedTemplateByContent(content_id, language_id)
End Function

#End Region

#Region "Breadcrumb and Website Map"

''' <summary>
''' Defaults to a content path with the trailing content-title node removed.
''' </summary>
Public Function GetFolderBreadcrumbPath(ByVal id As Long) As Jallavik.Cms.Common.SitemapPath()
    Return GetFolderBreadcrumbPath(id, False, False)
End Function
Public Function GetFolderBreadcrumbPath(ByVal id As Long, ByVal isFolder As Boolean) As Jallavik.Cms.Common.SitemapPath()
    Return GetFolderBreadcrumbPath(id, isFolder, False)
End Function
''' <summary>
''' The last node is trimmed only when both isFolder and addContentTitleToBreadcrumb are False and
''' the array is non-empty. A content path of four nodes comes back as three; folder paths and calls
''' that ask for the title keep every node.
''' </summary>
Public Function GetFolderBreadcrumbPath(ByVal id As Long, ByVal isFolder As Boolean, ByVal addContentTitleToBreadcrumb As Boolean) As Jallavik.Cms.Common.SitemapPath()

    Dim retv As Jallavik.Cms.Common.SitemapPath() = Nothing
    Dim nodeColl As System.Collections.Generic.List(Of Jallavik.Cms.Common.SitemapPath)
    Try
        retv = EkContentRef.GetFolderBreadcrumbPath(id, isFolder)
        If (Not (retv Is Nothing) AndAlso ((isFolder = False) And (addContentTitleToBreadcrumb = False)) AndAlso (retv.Length > 0)) Then
            nodeColl = New System.Collections.Generic.List(Of Jallavik.Cms.Common.SitemapPath)(retv)
            If (nodeColl.Count > 0) Then
                nodeColl.RemoveAt(nodeColl.Count - 1) ' Remove last item, which is content title
                retv = nodeColl.ToArray()
            End If
        End If
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return retv
End Function

''' <summary>
''' nodes must not be Nothing, because the loop reads its Length. Nothing entries are skipped.
''' </summary>
Public Function RenderFolderBreadcrumbHtml(ByVal nodes As Jallavik.Cms.Common.SitemapPath(), ByVal pathSeparator As String, ByVal linkNodes As Boolean, ByVal linkTarget As String, ByVal displayVertical As Boolean, ByVal pageUrl As String) As String
    Dim retvString As String = String.Empty
    Dim node As Jallavik.Cms.Common.SitemapPath
    Dim i As Integer = 0
    Dim isLast As Boolean
    For i = 0 To nodes.Length - 1
        isLast = False
        node = nodes(i)
        If (Not (node Is Nothing)) Then
            ' "Last" is decided by array position, so if the final entry is Nothing, no rendered
            ' node is treated as last.
            If (i = nodes.Length - 1) Then
                isLast = True
            End If
            ' A separator goes in only after some markup has already been produced, so output
            ' never starts with a separator. With displayVertical, a line break replaces
            ' pathSeparator.
            If (retvString = String.Empty) Then
                retvString = CreateSitemapNode(node, linkNodes, linkTarget, isLast, pageUrl)
            Else
                If (displayVertical = True) Then
                    retvString = retvString & "<br/>"
                Else
                    retvString = retvString & pathSeparator
                End If
                retvString = retvString & CreateSitemapNode(node, linkNodes, linkTarget, isLast, pageUrl)
            End If
        End If
    Next
    Return retvString
End Function
''' <summary>
''' Returns an anchor, or plain encoded title text when linking is off, when the URL holds
''' "javascript:", or when the last node points at the page being shown. A Nothing node yields an
''' empty string.
''' </summary>
Private Function CreateSitemapNode(ByVal node As Jallavik.Cms.Common.SitemapPath, ByVal linkNodes As Boolean, ByVal linkTarget As String, ByVal isLastNode As Boolean, ByVal pageUrl As String) As String
    Dim retvString As String = ""
    Dim isNotFormatted As Boolean = False
    Dim pos As Integer = 0, urlValue As String = String.Empty, node_url As String = String.Empty
    If (Not (node Is Nothing)) Then
        If (Not linkNodes) Then
            isNotFormatted = True
        End If

        urlValue = node.Url
        ' The URL is decoded, trimmed and lower-cased before the check, so encoded or upper-case
        ' "javascript:" forms are caught too. Such nodes lose their link and are shown as text.
        If (HttpUtility.HtmlDecode(urlValue).Trim().ToLower.IndexOf("javascript:") = -1) Then
            node_url = Jallavik.Cms.Common.EkFunctions.FixExternalHyperlink(urlValue)
        Else
            node_url = ""
            isNotFormatted = True
        End If

        ' An unchanged URL with no "://" is treated as site-relative. It gets SitePath prepended
        ' unless it already starts with "/". For example, "page.aspx" becomes SitePath &
        ' "page.aspx", while "/page.aspx" is left as it is.
        If (node_url = urlValue) And (node_url.IndexOf("://") = -1) Then
            If (urlValue.IndexOf("/") <> 0) Then
                urlValue = RequestInformationRef.SitePath & urlValue
            End If
        ElseIf (Not (node_url = String.Empty)) Then
            ' When FixExternalHyperlink changed the URL, its result is used as is.
            urlValue = node_url
        End If

        If (isLastNode) Then
            ' The match is case-insensitive. It counts only when the node URL reaches the very end
            ' of pageUrl, so a last node whose URL ends the current page address shows as text
            ' instead of a link to itself.
            pos = pageUrl.ToLower.IndexOf(HttpUtility.HtmlDecode(urlValue.ToLower))
            If (pos <> -1 AndAlso ((pos + urlValue.Length) = pageUrl.Length)) Then
                isNotFormatted = True
            End If
        End If

        ' Title and URL are HtmlDecoded before HtmlEncode, so input already holding "&amp;" is
        ' not encoded twice.
        If (Not isNotFormatted) Then
            retvString = "<a target=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(linkTarget.ToString) & """ href=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(HttpUtility.HtmlDecode(urlValue)) & """ title=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(node.Description) & """>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(HttpUtility.HtmlDecode(node.Title)) & "</a>"
        Else
            retvString = Jallavik.Cms.Common.EkFunctions.HtmlEncode(HttpUtility.HtmlDecode(node.Title))
        End If
    End If
    Return retvString
End Function

''' <summary>
''' Defaults to folder 0 without same-level nodes.
''' </summary>
Public Function GetWebsiteMap(Optional ByVal folderId As Long = 0, Optional ByVal getSameLevelNodes As Boolean = False) As Jallavik.Cms.Common.WebsiteMap
    Dim retv As Jallavik.Cms.Common.WebsiteMap = Nothing
    Try
        retv = EkContentRef.GetWebsiteMap(folderId, getSameLevelNodes)
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return retv
End Function

Public Function RenderWebsiteMap(ByVal webSitemap As Jallavik.Cms.Common.WebsiteMap, ByVal displayType As String, Optional ByVal className As String = "tellaraSitemap", Optional ByVal maxLevel As Integer = 0, Optional ByVal startLevel As Integer = 0, Optional ByVal PageUrl As String = "") As String
    Dim retvalue As String = String.Empty
    ' Passes an empty stylesheet, so this overload never prepends the stylesheet link.
    Return RenderWebsiteMap(webSitemap, displayType, className, maxLevel, startLevel, PageUrl, "")
End Function

''' <summary>
''' displayType is matched case-insensitively. Any unrecognized value falls through to the plain
''' list.
''' </summary>
Public Function RenderWebsiteMap(ByVal webSitemap As Jallavik.Cms.Common.WebsiteMap, ByVal displayType As String, ByVal className As String, ByVal maxLevel As Integer, ByVal startLevel As Integer, ByVal PageUrl As String, ByVal stylesheet As String) As String
    Dim retvalue As String = String.Empty

    Try
        Dim _Contentapi As Content.EkContent = EkContentRef
        Select Case displayType.ToLower
            Case "listwithdescriptions"
                retvalue = _Contentapi.GetWebsiteMapListHTML(webSitemap, True, maxLevel, startLevel, 0, className, True, PageUrl)
                ' Only whether stylesheet is non-empty matters. The link always points to
                ' csslib/sitemap.css under ApplicationPath, and it is added only when there is
                ' markup to style.
                If ((retvalue <> "") And (stylesheet <> "")) Then
                    retvalue = "<link href=""" & RequestInformationRef.ApplicationPath & "csslib/sitemap.css"" rel=""stylesheet"" type=""text/css"" />" & retvalue
                End If
            ' These types produce no output here and return an empty string.
            Case "googlexml", "aspnetsitemap"
                ' don't do anything.
            Case "rawxml"
                ' The XML variant gets the same level and class arguments as the list HTML, with
                ' the description flag set to True.
                retvalue = _Contentapi.GetWebsiteMapRawXML(webSitemap, True, maxLevel, startLevel, 0, className, True, PageUrl)
            Case Else ' "list"
                ' Same as "listwithdescriptions", except the description flag is False.
                retvalue = _Contentapi.GetWebsiteMapListHTML(webSitemap, False, maxLevel, startLevel, 0, className, True, PageUrl)
                If ((retvalue <> "") And (stylesheet <> "")) Then
                    retvalue = "<link href=""" & RequestInformationRef.ApplicationPath & "csslib/sitemap.css"" rel=""stylesheet"" type=""text/css"" />" & retvalue
                End If
        End Select
    Catch exconApi As Exception
        EkException.ThrowException(exconApi)
    End Try
    Return retvalue
End Function
#End Region

#Region "Business Rules - Classic"


Public Function ecmBusinessRulesByID(ByVal httpHost As String, ByVal urlRest As String, ByVal cookies As String, ByVal formValues As String, ByVal queryValues As String, ByVal serverValues As String, ByVal paramValues As String, ByVal iRuleID As Long) As String
    Return Nothing
End Function


Public Function ecmBusinessRulesByIdentifier(ByVal httpHost As String, ByVal urlRest As String, ByVal cookies As String, ByVal formValues As String, ByVal queryValues As String, ByVal serverValues As String, ByVal paramValues As String, ByVal sRuleID As String) As String
    Return Nothing
End Function

''' <summary>
''' Walks the XML and pairs the text of each "name" element with the text of the following "data"
''' element. Both values are HTML-decoded.
''' </summary>
Private Function TransformXMLToNVC(ByVal sXml As String) As System.Collections.Specialized.NameValueCollection
    Dim nvcResult As New System.Collections.Specialized.NameValueCollection
    Dim strKey As String = ""
    Dim strValue As String = ""
    Dim objStringReader As System.IO.StringReader = Nothing
    Dim reader As System.Xml.XmlReader = Nothing

    Try
        objStringReader = New System.IO.StringReader(sXml)
        reader = System.Xml.XmlReader.Create(objStringReader)
        ' After a start tag, the extra Read moves onto its text node, so reader.Value is the
        ' element's content. An empty element therefore gives an empty value.
        Do While (reader.Read())
            Select Case reader.Name

                Case "name"
                    If (reader.IsStartElement()) Then
                        'Get the name. 
                        reader.Read()
                        strKey = HttpUtility.HtmlDecode(reader.Value)
                    End If
                Case "data"
                    If (reader.IsStartElement()) Then
                        'Get the data. 
                        reader.Read()
                        strValue = HttpUtility.HtmlDecode(reader.Value)
                    End If
            End Select
            ' A pair is stored only when both parts are non-empty, and both are then cleared for
            ' the next pair. A name without data stays pending until some data arrives.
            ' NameValueCollection.Add appends to an existing key, so repeated names collect
            ' several values.
            If ((strKey.Length > 0) And (strValue.Length > 0)) Then
                nvcResult.Add(strKey, strValue)
                strKey = ""
                strValue = ""
            End If
        Loop
    Finally
        ' Both readers are closed in Finally, so they are released even when parsing throws on
        ' malformed XML.
        If (reader IsNot Nothing) Then
            reader.Close()
            reader = Nothing
        End If
        If (objStringReader IsNot Nothing) Then
            objStringReader.Dispose()
            objStringReader = Nothing
        End If
    End Try
    Return (nvcResult)
End Function

#End Region

#Region "Folders"

''' <summary>
''' Keys added to a VB Collection must be unique, so each key below is added at most once. On
''' success the new folder id is written back to request.FolderId.
''' </summary>
Public Sub AddFolder(ByVal request As Jallavik.Cms.FolderRequest)

    Dim folderData As New Collection
    folderData.Add(request.FolderName.Trim, "FolderName")
    folderData.Add(request.FolderDescription, "FolderDescription")
    folderData.Add(request.ParentId, "ParentID")
    folderData.Add(request.TemplateFileName, "TemplateFileName")
    folderData.Add(request.StyleSheet, "StyleSheet")
    folderData.Add(request.SiteMapPathInherit, "SitemapPathInherit")
    folderData.Add(request.SiteMapPath, "SitemapPath")
    folderData.Add(request.MetaInherited, "InheritMetadata")
    folderData.Add(request.MetaInheritedFrom, "InheritMetadataFrom")

    Dim library As Jallavik.Cms.Library.EkLibrary = Me.EkLibraryRef
    ' Load-balance image paths are numbered from 1 under keys "LoadBalanceImagePath_n", and the
    ' count is stored separately. Two paths give keys _1 and _2 plus LoadBalanceImageCount = 2.
    ' Files follow the same scheme.
    Dim arypaths As Collection = library.GetAllLBPaths("images")
    Dim intImagePathCount As Integer = 0
    Dim filePathCount As Integer = 0
    If arypaths.Count <> 0 Then
        Dim value As Collection
        For Each value In arypaths
            intImagePathCount += 1
            folderData.Add(EkFunctions.TellaraMapPath(value("LoadBalancePath")), ("LoadBalanceImagePath_" & intImagePathCount))
        Next
    End If
    folderData.Add(intImagePathCount, "LoadBalanceImageCount")
    arypaths = Nothing
    arypaths = library.GetAllLBPaths("files")
    If arypaths.Count <> 0 Then
        Dim value As Collection
        For Each value In arypaths
            filePathCount += 1
            folderData.Add(EkFunctions.TellaraMapPath(value("LoadBalancePath")), ("LoadBalanceFilePath_" & filePathCount))
        Next
    End If
    folderData.Add(filePathCount, "LoadBalanceFileCount")
    ' Each FolderType code maps to exactly one flag key. A code not listed here adds no type flag.
    If (request.FolderType = 1) Then
        folderData.Add(True, "IsBlog")
    ElseIf (request.FolderType = 6) Then
        folderData.Add(True, "IsCommunityFolder")
    ElseIf (request.FolderType = 3) Then
        folderData.Add(True, "IsDiscussionBoard")
    ElseIf (request.FolderType = 4) Then
        folderData.Add(True, "IsDiscussionForum")
    ElseIf (request.FolderType = 2) Then
        folderData.Add(True, "IsDomain")
    ElseIf (request.FolderType = 9) Then
        folderData.Add(True, "IsCatalog")
    End If
    Dim settings_data As Collection = Me.EkLibraryRef.GetLibrarySettingsv2_0()
    Dim strVal As String = settings_data("ImageDirectory")
    folderData.Add((EkFunctions.TellaraMapPath(strVal)), "AbsImageDirectory")
    strVal = settings_data("FileDirectory")
    folderData.Add((EkFunctions.TellaraMapPath(strVal)), "AbsFileDirectory")
    Dim tempColl As New Collection
    Dim Pack As New Collection
    ' ContentSubAssignments is split on spaces. Mid(token, 10) drops each token's first nine
    ' characters and the rest must convert to an Integer, so "abcdefghi42" yields ID 42.
    If (Len(Trim(request.ContentSubAssignments)) <> 0) Then
        Dim restriction_groups() As String = Split(Trim(request.ContentSubAssignments))
        If (restriction_groups.Length > 0) Then
            For i As Integer = 0 To restriction_groups.Length - 1
                tempColl = New Collection
                tempColl.Add(CInt(Mid(restriction_groups(i), 10)), "ID")
                Pack.Add(tempColl)
            Next
        End If
    Else
        ' With no assignments, Pack is Nothing rather than an empty Collection.
        Pack = Nothing
    End If
    tempColl = Nothing
    ' Subscription keys are added only when properties exist and break inheritance; otherwise
    ' neither key is present.
    If (Not request.SubscriptionProperties Is Nothing) Then ' check the subscriptions
        If (request.SubscriptionProperties.BreakInheritance) Then
            ' Suppression changes NotificationType on the caller's request object itself and sends
            ' Nothing as the subscription list.
            If (request.suppressNotification) Then
                request.SubscriptionProperties.NotificationType = Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes.Suppress
                folderData.Add(request.SubscriptionProperties, "SubscriptionProperties")
                folderData.Add(Nothing, "Subscriptions")
            Else
                folderData.Add(request.SubscriptionProperties, "SubscriptionProperties")
                folderData.Add(Pack, "Subscriptions")
            End If
        End If
    End If
    folderData.Add(request.XmlInherited, "XmlInherited")
    folderData.Add(request.XmlConfiguration, "XmlConfiguration")


    ' A non-empty PublishActive other than the two known names adds neither publish key.
    If (request.PublishActive <> "") Then
        If (request.PublishActive = "PublishPdfActive") Then
            folderData.Add(True, "PublishPdfActive")
            folderData.Add(False, "PublishHtmlActive")
        ElseIf (request.PublishActive = "PublishHtmlActive") Then
            folderData.Add(False, "PublishPdfActive")
            folderData.Add(True, "PublishHtmlActive")
        End If
    Else
        folderData.Add(False, "PublishPdfActive")
        folderData.Add(False, "PublishHtmlActive")
    End If


    folderData.Add(request.FolderCfldAssignments, "folder_cfld_assignments")

    ' Domain settings apply only when a non-empty production domain is given. Otherwise just the
    ' IsDomainFolder flag is stored.
    If (request.IsDomainFolder AndAlso Not (request.DomainProduction Is Nothing) AndAlso (request.DomainProduction.Length > 0)) Then
        folderData.Add(True, "IsDomainFolder")
        Dim domainStaging As String = request.DomainStaging
        Dim domainProduction As String = request.DomainProduction
        If (domainStaging Is Nothing) Then
            domainStaging = ""
        End If
        ' Only one trailing slash is removed, so "a//" becomes "a/".
        If (domainStaging.EndsWith("/")) Then
            domainStaging = domainStaging.Substring(0, domainStaging.Length - 1)
        End If
        If (domainProduction.EndsWith("/")) Then
            domainProduction = domainProduction.Substring(0, domainProduction.Length - 1)
        End If

        ' An empty staging domain falls back to the production domain.
        If (domainStaging = "") Then
            folderData.Add(domainProduction, "DomainStaging")
        Else
            folderData.Add(domainStaging, "DomainStaging")
        End If
        folderData.Add(domainProduction, "DomainProduction")

    Else
        folderData.Add(request.IsDomainFolder, "IsDomainFolder")
    End If

    'taxonomy
    folderData.Add(request.TaxonomyInherited, "InheritTaxonomy")
    folderData.Add(request.TaxonomyInheritedFrom, "InheritTaxonomyFrom")
    folderData.Add(request.CategoryRequired, "CategoryRequired")
    folderData.Add(request.TaxonomyIdList, "TaxonomyList")

    'content flagging
    folderData.Add(request.FlagInherited, "InheritFlag")
    folderData.Add(request.FlagInheritedFrom, "InheritFlagFrom")
    folderData.Add(request.FlagDefIdList, "FlagList")
    folderData.Add(request.BreakInheritButton, "break_inherit_button")

    'Alias
    folderData.Add(request.AliasInherited, "InheritAlias")
    folderData.Add(request.AliasInheritedFrom, "InheritAliasFrom")
    folderData.Add(request.AliasRequired, "AliasRequired")

    'Search
    folderData.Add(request.IscontentSearchable, "IscontentSearchable")
    folderData.Add(request.IsContentSearchableInherited, "IsContentSearchableInherited")
    folderData.Add(request.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")

    'Display Settings
    folderData.Add(request.DisplaySettings, "DisplaySettings")
    folderData.Add(request.DisplaySettingsInheritedFrom, "DisplaySettingsInheritedFrom")
    folderData.Add(request.IsDisplaySettingsInherited, "IsDisplaySettingsInherited")


    ' The new folder's id is read from the same folderData collection, which this method never
    ' fills with "FolderID", so the content layer must put it there. This happens only when
    ' AddContentFolderv2_0 returns False.
    If (EkContentRef.AddContentFolderv2_0(folderData) = False) Then
        If request.BreakInheritButton Then
            Dim BreakdataInput As New Collection
            ' Breaking inheritance is a separate call made after the folder exists, keyed by the
            ' new folder id.
            BreakdataInput.Add(folderData("FolderID"), "ItemID")
            BreakdataInput.Add("folder", "RequestType")
            EkContentRef.DisableItemInheritancev2_0(BreakdataInput)
        End If
        request.FolderId = folderData("FolderID")
    End If
End Sub

''' <summary>
''' Unlike the other wrappers, exceptions go straight to the caller instead of through EkException.
''' </summary>
Public Sub MoveFolder(ByVal sourceFolder As Long, ByVal destinationFolder As Long, ByVal breakInheritance As Boolean)
    Try
        EkContentRef.MoveFolder(sourceFolder, destinationFolder, breakInheritance)
    Catch ex As Exception
        Throw ex
    End Try
End Sub

''' <summary>
''' copyItems is passed through to say whether folder items are copied along with the folder;
''' exceptions reach the caller directly.
''' </summary>
Public Sub CopyFolder(ByVal sourceFolder As Long, ByVal destinationFolder As Long, ByVal breakInheritance As Boolean, ByVal copyItems As Boolean)
    Try
        EkContentRef.CopyFolder(sourceFolder, destinationFolder, breakInheritance, copyItems)
    Catch ex As Exception
        Throw ex
    End Try
End Sub


#End Region

End Class
