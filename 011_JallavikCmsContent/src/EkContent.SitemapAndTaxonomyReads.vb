' Exposes content, template, sitemap and taxonomy operations on the EkContent class. Almost every
' method creates a fresh EkContentRW from m_RequestInfo for each call and delegates to it, so no
' data-layer state is kept between calls. Failures go either to EkException.ThrowException or are
' rethrown, and a few methods swallow them and return Nothing. The sitemap code renders a
' WebsiteMap tree to nested HTML lists or XML by recursion, carrying level counters down through
' parameters. The sitemap path editors read a folder's path, rebuild the array, and hand it to
' AddFolderSitemapPath.
#Region "Imports"

Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Search
Imports Newtonsoft.Json
Imports Jallavik.Cms.Settings.UrlAliasing

Imports System.Collections.Generic
Imports System.Linq
Imports System.Security.Permissions
Imports System.Web
Imports System.Web.Caching
Imports System.Web.HttpContext
Imports System.Xml
Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Interfaces.Context
Imports CookieAuth = Jallavik.Cms.Common.EkFunctions

#End Region

Partial Public Class EkContent
    Implements IPermission

#Region "Members"

#End Region

#Region "Supporting Methods"

#Region "XrmFramework: Get Enabled XmlConfigs By Folder Id"

    ''' <summary>
    ''' Resolves the XML configurations that apply to a folder. If the folder has no enabled
    ''' configs, it returns a one-element array holding a blank XmlConfigData. If it has enabled
    ''' configs but none assigned directly, it walks up to the parent folder and repeats. Otherwise
    ''' it completes the configs' paths before returning them. For example, with folder 12 enabled
    ''' but owning no configs, whose parent is 5, the result is whatever folder 5 resolves to.
    ''' </summary>
    Public Overloads Function GetEnabledXmlConfigsByFolder(ByVal folder_id As Long) As XmlConfigData()
        Dim rtn_value(0) As XmlConfigData
        Dim dataObj As EkContentRW
        Try
            dataObj = New EkContentRW(m_RequestInfo)

            ' The enabled-config check only decides between the placeholder and a real lookup; its
            ' own result is discarded.
            If dataObj.GetEnabledXmlConfigsByFolder(folder_id).Length = 0 Then
                rtn_value(0) = New XmlConfigData()
                Return rtn_value
            Else
                rtn_value = dataObj.GetXmlConfigsForFolder(folder_id)
            End If

            ' Folder 0 ends the climb, so an empty result at the root is path-completed and
            ' returned rather than recursing forever.
            If rtn_value.Length = 0 And folder_id <> 0 Then
                rtn_value = GetEnabledXmlConfigsByFolder(GetParentIdByFolderId(folder_id))
            Else
                rtn_value = pCompleteXmlPathsforArray(rtn_value)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Reached only if ThrowException returns instead of raising, so callers then see
            ' Nothing.
            Return Nothing
        End Try
        Return rtn_value
    End Function

#End Region

#Region "IsInheritingTemplateMultiConfig"

    ''' <summary>
    ''' Direct delegation; if ThrowException returns after a failure, the function falls through and
    ''' yields the Boolean default, False.
    ''' </summary>
    Public Function IsInheritingTemplateMultiConfig(ByVal folder_id As Long) As Boolean
        Try
            Return (New EkContentRW(m_RequestInfo)).IsInheritingTemplateMultiConfig(folder_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

#End Region

#Region "IsInheritingXmlMultiConfig"

    Public Function IsInheritingXmlMultiConfig(ByVal folder_id As Long) As Boolean
        Try
            Return (New EkContentRW(m_RequestInfo)).IsInheritingXmlMultiConfig(folder_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

#End Region

#Region "XrmFramework: Get Template Name"

    ''' <summary>
    ''' Returns the template's FileName, or an empty string when GetTemplateInfoByID gives Nothing
    ''' or the lookup fails without raising.
    ''' </summary>
    Public Function GetTemplateNameByID(ByVal template_id As Long) As String
        Try
            Dim dataObj As TemplateData = GetTemplateInfoByID(template_id)
            If dataObj IsNot Nothing Then
                Return dataObj.FileName
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ""
    End Function

#End Region

#Region "GetSelectedTemplateByContent"

    Public Function GetSelectedTemplateByContent(ByVal content_id As Long, ByVal language_id As Integer) As Long
        Try
            ' The third argument is fixed, so callers cannot choose it through this method.
            Return (New EkContentRW(m_RequestInfo)).GetSelectedTemplateByContent(content_id, language_id, "content_edit")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

#End Region

#Region "MultiConfigExists"

    Public Function MultiConfigExists(ByVal content_id As Long, ByVal language_id As Integer) As Boolean
        Try
            Return (New EkContentRW(m_RequestInfo)).MultiConfigExists(content_id, language_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

#End Region

#Region "UpdateTemplate"

    Public Sub UpdateTemplate(ByVal content_id As Long, ByVal language_id As Integer, ByVal template_id As Long)
        Try
            Call (New EkContentRW(m_RequestInfo)).UpdateTemplate(content_id, language_id, template_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "GetTemplateDefaultFolderUsage"

    ''' <summary>
    ''' Returns Nothing if the lookup fails and ThrowException does not raise.
    ''' </summary>
    Public Function GetTemplateDefaultFolderUsage(ByVal template_id As Long) As Long()
        Try
            Return (New EkContentRW(m_RequestInfo)).GetTemplateDefaultFolderUsage(template_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region "GetTemplateContentBlockUsage"

    Public Function GetTemplateContentBlockUsage(ByVal template_id As Long) As Collection
        Try
            Return (New EkContentRW(m_RequestInfo)).GetTemplateContentBlockUsage(template_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region "UpdateMultiConfigToXml"

    Public Sub UpdateMultiConfigToXml(ByVal content_id As Long, ByVal language_id As Integer, ByVal xml_id As Long)
        Try
            Call (New EkContentRW(m_RequestInfo)).UpdateMultiConfigToXml(content_id, language_id, xml_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "Sitemap Functions"

#Region "XmlConfigAllowedInFolder"

    ''' <summary>
    ''' Linear scan of the configs returned for the folder. Because GetEnabledXmlConfigsByFolder
    ''' returns a one-element placeholder array when nothing is enabled, the loop then compares
    ''' xml_id against that blank element's Id.
    ''' </summary>
    Private Function XmlConfigAllowedInFolder(ByVal folder_id As Long, ByVal xml_id As Long) As Boolean
        Dim xml_array As XmlConfigData() = GetEnabledXmlConfigsByFolder(folder_id)
        Dim i As Integer = 0

        For i = 0 To xml_array.Length - 1
            If xml_array(i).Id = xml_id Then
                Return True
            End If
        Next

        Return False
    End Function

#End Region

#Region "TemplateAllowedInFolder"

    ''' <summary>
    ''' Same linear membership test as XmlConfigAllowedInFolder, applied to the folder's enabled
    ''' templates.
    ''' </summary>
    Private Function TemplateAllowedInFolder(ByVal folder_id As Long, ByVal template_id As Long) As Boolean
        Dim template_array As TemplateData() = GetEnabledTemplatesByFolder(folder_id)
        Dim i As Integer = 0

        For i = 0 To template_array.Length - 1
            If template_array(i).Id = template_id Then
                Return True
            End If
        Next

        Return False
    End Function

#End Region

#Region "SitemapInheritanceRecursion"

    ''' <summary>
    ''' Writes sitemap inheritance for a folder through the data layer, passing 1 as the setting and
    ''' inheritedFrom as its source. Level 1 is never written. The result is True whenever no
    ''' exception escapes.
    ''' </summary>
    Private Function SitemapInheritanceRecursion(ByVal folderID As Long, ByRef inheritedFrom As Long, _
                                                 ByVal level As Long, _
                                                 Optional ByVal sitemapPath As SitemapPath() = Nothing) As Boolean
        Try
            Dim dataObj As EkContentRW = New EkContentRW(m_RequestInfo)

            If level <> 1 Then
                dataObj.SetItemSitemapInheritance(folderID, 1, inheritedFrom)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Builds the breadcrumb path for a content item or folder. For content, the last entry's Url
    ''' is replaced with the content's URL alias when one exists, and the data layer's Url is kept
    ''' otherwise.
    ''' </summary>
    Public Function GetFolderBreadcrumbPath(ByVal id As Long, Optional ByVal isFolder As Boolean = False) As SitemapPath()
        Try
            ' The data layer returns a general object that is cast to a SitemapPath array; a
            ' different runtime type fails here and is rethrown.
            Dim path As SitemapPath() = CType(New EkContentRW(m_RequestInfo).GetSitemapPath(id, isFolder), SitemapPath())

            ' Add alias to breadcrumb
            If Not isFolder AndAlso path IsNot Nothing AndAlso path.Length > 0 Then
                ' Updating last entry which should exist in the breadcrumb once
                Dim [alias] As String = UrlAliasManager.GetAlias(path(path.Length - 1).ContentId, (path(path.Length - 1)).Language, EkEnumeration.TargetType.Content).Alias

                If Not String.IsNullOrEmpty([alias]) Then
                    path(path.Length - 1).Url = [alias]
                End If
            End If

            Return path
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#Region "Sitemap Related Methods"

    ''' <summary>
    ''' Loads the sitemap tree from the data layer; folderId defaults to 0 and getSameLevelNodes is
    ''' passed through unchanged.
    ''' </summary>
    Public Function GetWebsiteMap(Optional ByVal folderId As Long = 0, Optional ByVal getSameLevelNodes As Boolean = False) As WebsiteMap
        Dim websiteMap As WebsiteMap = Nothing
        Try
            Dim dataObj As EkContentRW = New EkContentRW(m_RequestInfo)
            websiteMap = dataObj.GetWebsiteMap(folderId, getSameLevelNodes)
        Catch ex As Exception
            Throw (ex)
        End Try

        Return (websiteMap)
    End Function

#Region "GetWebsiteMapListHTML"

    ''' <summary>
    ''' Recursively renders a WebsiteMap tree. Every rendered node gets its own ul wrapping one li,
    ''' so siblings come out as consecutive ul elements nested inside the parent's li. The index
    ''' parameter counts titled nodes on the way down, and a node is rendered only when startLevel
    ''' is less than index. With startLevel 1, the top node (index 1) is skipped and rendering
    ''' starts at its children. Untitled nodes neither render nor raise index, but their children
    ''' are still visited.
    ''' </summary>
    Public Function GetWebsiteMapListHTML(ByVal webSitemap As WebsiteMap, ByVal bSummary As Boolean, ByVal maxLevel As Integer, ByVal startLevel As Integer, ByVal index As Integer, Optional ByVal className As String = "", Optional ByVal bRoot As Boolean = True, Optional ByVal pageUrl As String = "") As String
        'Returns <UL><LI><A href=""></A> nested HTML string result of given website map variable
        'If a html string given in pageUrl param, <LI> with className+"_active" added and prev <UL> given className
        Dim result As String = String.Empty
        Dim localWebSiteMap As WebsiteMap = Nothing
        Dim sActiveClass As String = ""
        ' Position of the node's Url inside pageUrl; -1 means not found.
        Dim iActive As Integer = -1

        Try
            If (Not (webSitemap Is Nothing) AndAlso webSitemap.Title <> "") Then
                index = index + 1
                If startLevel < index Then
                    ' Marks the page's own node: pageUrl, lowercased, must contain the decoded,
                    ' lowercased Url and end exactly there. For pageUrl "/site/about.aspx" and Url
                    ' "/about.aspx", IndexOf gives 5, and 5 + 11 = 16 equals the page length, so
                    ' the node is active.
                    iActive = pageUrl.ToLower.IndexOf(HttpUtility.HtmlDecode(webSitemap.Url.ToLower))
                    If iActive <> -1 AndAlso (iActive + webSitemap.Url.Length) = pageUrl.Length Then
                        If className <> "" Then
                            sActiveClass = " class=""" & className & "_active"""
                        End If
                    End If

                    result += "<ul"

                    ' bRoot stays True until the first node is actually rendered, so when top
                    ' levels are skipped by startLevel, the className goes onto the first ul that
                    ' appears.
                    If bRoot Then
                        If className <> "" Then result += " class=""" & className & """"
                    End If

                    result += ">"
                    result += "<li" & sActiveClass & "><a href=""" & EncodeSitemapText(webSitemap.Url) & """ title=""" & EncodeSitemapText(webSitemap.Description) & """>" & EncodeSitemapText(webSitemap.Title) & "</a>"
                    If bSummary Then
                        result += "<div>" & EncodeSitemapText(webSitemap.Description) & "</div>"
                    End If

                    ' On the first rendered node, a maxLevel of 0 becomes -1, meaning no depth
                    ' limit. Positive values then drop by one per rendered level. With maxLevel 2,
                    ' the first node leaves 1 for its children, which drop it to 0, so their
                    ' children are not visited and two levels appear.
                    If bRoot Then
                        If maxLevel = 0 Then
                            maxLevel = -1
                        End If
                        bRoot = False
                    End If
                    If maxLevel > 0 Then
                        maxLevel = maxLevel - 1
                    End If

                End If
            End If

            ' Children are walked while depth remains, when the depth is unlimited, or while
            ' nothing has been rendered yet.
            If (maxLevel > 0 Or maxLevel = -1 Or bRoot) AndAlso webSitemap.childrenNodes IsNot Nothing Then

                For Each localWebSiteMap In webSitemap.childrenNodes
                    result += GetWebsiteMapListHTML(localWebSiteMap, bSummary, maxLevel, startLevel, index, className, bRoot, pageUrl)
                Next
            End If

            ' Closes the elements opened above under the same condition; index is a local copy, so
            ' it matches the value used when opening.
            If webSitemap.Title <> "" AndAlso startLevel < index Then
                result += "</li>"
                result += "</ul>"
            End If

        Catch ex As Exception
            Throw (ex)
        End Try

        Return (result)
    End Function

#End Region

#Region "GetWebsiteMapRawXML"

    ''' <summary>
    ''' Same recursion and depth rules as GetWebsiteMapListHTML, but emits node elements holding
    ''' title, link and optional description. Every titled node is written and marked active="true"
    ''' by the same end-of-pageUrl test. The startLevel, index and className arguments are passed
    ''' down without filtering or changing the output.
    ''' </summary>
    Public Function GetWebsiteMapRawXML(ByVal webSitemap As WebsiteMap, ByVal bSummary As Boolean, ByVal maxLevel As Integer, ByVal startLevel As Integer, ByVal index As Integer, Optional ByVal className As String = "", Optional ByVal bRoot As Boolean = True, Optional ByVal pageUrl As String = "") As String
        'Returns nested <node> XML string result of given website map variable
        'If pageUrl ends with a node's url, that node gets active="true"
        Dim result As String = String.Empty
        Dim localWebSiteMap As WebsiteMap = Nothing
        Dim sActiveClass As String = ""
        Dim iActive As Integer = -1

        Try
            If (Not (webSitemap Is Nothing) AndAlso webSitemap.Title <> "") Then
                iActive = pageUrl.ToLower.IndexOf(HttpUtility.HtmlDecode(webSitemap.Url.ToLower))
                If iActive <> -1 AndAlso (iActive + webSitemap.Url.Length) = pageUrl.Length Then
                    sActiveClass = " active=""true"""
                End If

                result += "<node" & sActiveClass & "><title>" & EncodeSitemapText(webSitemap.Title) & "</title><link><a href=""" & EncodeSitemapText(webSitemap.Url) & """ alt=""" & EncodeSitemapText(webSitemap.Description) & """>" & EncodeSitemapText(webSitemap.Title) & _
                                        "</a></link>"
                If bSummary Then
                    result += "<description>" & EncodeSitemapText(webSitemap.Description) & "</description>"
                End If

                If bRoot Then
                    If maxLevel = 0 Then
                        maxLevel = -1
                    End If
                    bRoot = False
                End If
                If maxLevel > 0 Then
                    maxLevel = maxLevel - 1
                End If

            End If

            ' The depth test mirrors the HTML version: positive maxLevel, -1 for unlimited, or
            ' bRoot before the first titled node.
            If (maxLevel > 0 Or maxLevel = -1 Or bRoot) AndAlso webSitemap.childrenNodes IsNot Nothing Then
                For Each localWebSiteMap In webSitemap.childrenNodes
                    result += GetWebsiteMapRawXML(localWebSiteMap, bSummary, maxLevel, startLevel, index, className, bRoot, pageUrl)
                Next
            End If

            ' Closes the node only for titled nodes, matching the opening condition above.
            If webSitemap.Title <> "" Then
                result += "</node>"
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

        Return (result)
    End Function

#End Region

    Private Shared Function EncodeSitemapText(ByVal value As String) As String
        If value Is Nothing Then Return String.Empty
        ' Decoding first keeps text that is already encoded from being encoded twice. "a &amp;
        ' b" and "a & b" both come out as "a &amp; b". Nothing becomes an empty string.
        Return HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(value))
    End Function

#Region "GetWebsiteMapGoogleXML"

    Public Function GetWebsiteMapGoogleXML(ByVal webSitemap As WebsiteMap) As String
        Dim result As String = String.Empty

        Return (result)
    End Function

#End Region

#Region "GetWebsiteMapASPXML"

    Public Function GetWebsiteMapASPXML(ByVal webSitemap As WebsiteMap, ByVal bSummary As Boolean) As String
        Dim result As String = String.Empty

        Return (result)
    End Function

#End Region

#End Region

#Region "Add/Delete/Update sitemapPath"

    ''' <summary>
    ''' Appends a node to a folder's sitemap path and saves the rebuilt array. The new array has one
    ''' more slot than the stored path. Entries from index 1 onward are copied with the request's
    ''' content language, and slot 0 is neither copied nor filled. With a stored array of 4 (indices
    ''' 0 to 3), entries 1 to 3 are copied and the new node goes into slot 4 with Order 3. Existing
    ''' entries keep their Order values, and nothing is saved when the stored path is Nothing.
    ''' </summary>
    Public Sub AddFolderSitemapPathNode(ByVal folderId As Long, ByVal sitemapPath As SitemapPath)
        'Append new node and update database
        Dim result() As SitemapPath = Nothing
        Dim updatedResult() As SitemapPath = Nothing
        Dim index As Integer = 0

        Try
            Dim dataObj As EkContentRW = New EkContentRW(m_RequestInfo)

            result = CType(dataObj.GetFolderSitemapPath(folderId, m_RequestInfo.ContentLanguage), SitemapPath())
            If Not (result Is Nothing) Then
                ' ReDim takes the upper bound, so this gives result.Length + 1 slots.
                ReDim updatedResult(result.Length)
                For index = 1 To result.Length - 1
                    updatedResult(index) = result(index)
                    updatedResult(index).Language = m_RequestInfo.ContentLanguage
                Next
                sitemapPath.Order = (result.Length - 1)
                updatedResult(result.Length) = sitemapPath
                AddFolderSitemapPath(folderId, updatedResult)
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every entry whose Title and Url both match the given node, then renumbers the
    ''' survivors from 0. Survivors are placed from slot 1, leaving slot 0 empty, and the array is
    ''' trimmed before saving. With stored entries at indices 1 to 3 and index 2 matching, entry 1
    ''' goes to slot 1 with Order 0 and entry 3 to slot 2 with Order 1. The array is then trimmed to
    ''' 3 slots.
    ''' </summary>
    Public Sub DeleteFolderSitemapPathNode(ByVal folderId As Long, ByVal sitemapPath As SitemapPath)
        'Remove node and update database
        Dim result() As SitemapPath = Nothing
        Dim updatedResult() As SitemapPath = Nothing
        Dim index As Integer = 0
        Dim arrIndex As Integer = 0

        Try
            Dim dataObj As EkContentRW = New EkContentRW(m_RequestInfo)
            result = CType(dataObj.GetFolderSitemapPath(folderId, m_RequestInfo.ContentLanguage), SitemapPath())
            If Not (result Is Nothing) Then
                ReDim updatedResult(result.Length - 1)
                For index = 1 To result.Length - 1
                    If Not (result(index).Title = sitemapPath.Title And result(index).Url = sitemapPath.Url) Then
                        updatedResult(arrIndex + 1) = result(index)
                        updatedResult(arrIndex + 1).Language = m_RequestInfo.ContentLanguage
                        updatedResult(arrIndex + 1).Order = arrIndex
                        arrIndex += 1
                    End If
                Next
                ' arrIndex is the survivor count; keeping upper bound arrIndex leaves exactly slot
                ' 0 plus the survivors.
                ReDim Preserve updatedResult(arrIndex)
                AddFolderSitemapPath(folderId, updatedResult)
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

#End Region


#End Region

#Region "GetValue(obj,key)"

    ''' <summary>
    ''' Reads key from a VB Collection, using the type of value to pick the conversion. Nothing
    ''' returns the raw item, a numeric value converts the item with CLng, and anything else
    ''' converts it with CStr. For example, value 0 and item "42" give 42L. Any failure, such as a
    ''' missing key or a bad conversion, leaves the passed value as the result.
    ''' </summary>
    Private Function GetValue(ByRef obj As Collection, ByVal key As String, ByVal value As Object) As Object
        GetValue = value
        Try
            If value Is Nothing Then
                GetValue = obj.Item(key)
            ElseIf EkFunctions.IsNumeric(value) Then
                GetValue = CLng(obj.Item(key))
            Else
                GetValue = CStr(obj.Item(key))
            End If
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "ExecSqlReturnContentData"

    ''' <summary>
    ''' Runs the given SQL text through the data layer. On failure it throws a new Exception whose
    ''' message is the original message followed by a tag naming this method.
    ''' </summary>
    Public Function ExecSqlReturnContentData(ByVal sql As String) As ContentData()
        Try
            Return New EkContentRW(m_RequestInfo).ExecSqlReturnContentData(sql)
        Catch ex As Exception
            Throw New Exception(ex.Message + "[EkContent->ExecSqlReturnContentData(string)]")
        End Try
    End Function

#End Region

#Region "IPermission Implementation"

    ''' <summary>
    ''' Any exception from the data layer is swallowed, so Nothing means either "not found" or
    ''' "failed" and callers must handle it.
    ''' </summary>
    Public Function ReadCollection(ByVal CollectionId As Long) As CollectionBaseData Implements IPermission.ReadCollection
        Dim result As CollectionBaseData = Nothing

        Try
            result = New EkContentRW(m_RequestInfo).ReadCollection(CollectionId)
        Catch
        End Try
        Return (result)
    End Function
    ''' <summary>
    ''' Same swallow-and-return-Nothing pattern as ReadCollection.
    ''' </summary>
    Public Function ReadFolder(ByVal FolderId As Long) As FolderData Implements IPermission.ReadFolder
        Dim result As FolderData = Nothing

        Try
            result = New EkContentRW(m_RequestInfo).ReadFolder(FolderId)
        Catch
        End Try
        Return (result)
    End Function

#End Region

#Region "GetContentSubType"

    ''' <summary>
    ''' Uses the current request's content language.
    ''' </summary>
    Public Function GetContentSubType(ByVal contentId As Long) As EkEnumeration.CMSContentSubtype
        Return GetContentSubType(contentId, m_RequestInfo.ContentLanguage)
    End Function

    Public Function GetContentSubType(ByVal contentId As Long, ByVal languageId As Integer) As EkEnumeration.CMSContentSubtype
        Dim refContent As New EkContentRW(m_RequestInfo)
        ' The data-layer object is used through its EkLibraryRW type to reach GetContentSubType.
        Dim refLibrary As EkLibraryRW = refContent

        ' The data layer's numeric result is cast to the subtype enumeration without range
        ' checking.
        Return CType(refLibrary.GetContentSubType(contentId, languageId), EkEnumeration.CMSContentSubtype)
    End Function

#End Region

#Region "GetContentType"

    Public Overloads Function GetContentType(ByVal contentId As Long) As Long
        ' Uses the current request's content language.
        Return GetContentType(contentId, m_RequestInfo.ContentLanguage)
    End Function

    Public Overloads Function GetContentType(ByVal contentId As Long, ByVal languageId As Integer) As Long
        Dim refContent As New EkContentRW(m_RequestInfo)
        Dim refLibrary As EkLibraryRW = refContent

        Return refLibrary.GetContentType(contentId, languageId)
    End Function

#End Region

#Region "GetContentTitle"

    ''' <summary>
    ''' Reads the title through the EkModuleRW type of the data-layer object, and returns an empty
    ''' string if the call fails and ThrowException does not raise.
    ''' </summary>
    Public Function GetContentTitle(ByVal contentid As Long) As String
        Dim ct As String = ""
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            Dim refModule As EkModuleRW = refContent
            ct = refModule.GetContentTitle(contentid)
        Catch Exp As System.Exception
            EkException.ThrowException(Exp)

        End Try
        GetContentTitle = ct
    End Function

#End Region

#Region "DoesFolderHaveMetadataOrTaxonomy"

    ''' <summary>
    ''' Returns False when the data layer fails and ThrowException does not raise; the two methods
    ''' below follow the same pattern.
    ''' </summary>
    Public Function DoesFolderHaveMetadataOrTaxonomy(ByVal folderId As Long, ByVal languageId As Integer) As Boolean
        Dim output As Boolean = False
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            output = refContent.DoesFolderHaveMetadataOrTaxonomy(folderId, languageId)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return output
    End Function

#End Region

#Region "DoesFolderRequireMetadataOrTaxonomy"

    Public Function DoesFolderRequireMetadataOrTaxonomy(ByVal folderId As Long, ByVal languageId As Integer) As Boolean
        Dim output As Boolean = False
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            output = refContent.DoesFolderRequireMetadataOrTaxonomy(folderId, languageId)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return output
    End Function

#End Region

#Region "DoesFolderRequireTaxonomy"

    Public Function DoesFolderRequireTaxonomy(ByVal folderId As Long, ByVal languageId As Integer) As Boolean
        Dim output As Boolean = False
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            output = refContent.DoesFolderRequireTaxonomy(folderId, languageId)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return output
    End Function

#End Region

#Region "IsOrdered"

    ''' <summary>
    ''' Any value above zero from the data layer counts as ordered; 0 or a negative value gives
    ''' False.
    ''' </summary>
    Public Function IsOrdered(ByVal id As Long) As Boolean
        Dim output As Boolean = False
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            output = (refContent.IsOrdered(id) > 0)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return output
    End Function

#End Region
#Region " LoadLanguageForTaxonomy"
    ''' <summary>
    ''' The list starts empty, so a failed lookup that does not raise returns an empty list rather
    ''' than Nothing.
    ''' </summary>
    Public Function LoadLanguageForTaxonomy(ByVal request As TaxonomyLanguageRequest) As IList(Of LanguageData)
        Dim result As IList(Of LanguageData) = New List(Of LanguageData)
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            result = refContent.LoadLanguageForTaxonomy(request)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return (result)
    End Function

#End Region

#Region " ReadTaxonimyData"
    ''' <summary>
    ''' request is taken ByRef and passed straight to the data layer; the result stays Nothing if
    ''' the read fails without raising.
    ''' </summary>
    Public Function ReadTaxonomy(ByRef request As TaxonomyRequest) As TaxonomyData
        Dim data As TaxonomyData = Nothing

        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            data = refContent.ReadTaxonomy(request)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return (data)


    End Function
#End Region

#Region " ReadAllUnAssignedTaxonomyItems"
    Public Function ReadAllUnAssignedTaxonomyItems(ByVal request As TaxonomyRequest) As ContentData()
        Dim data As ContentData() = Nothing

        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            data = refContent.ReadAllUnAssignedTaxonomyItems(request)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return (data)


    End Function
#End Region

#Region " ReadAllAssignedCategory"
    Public Function ReadAllAssignedCategory(ByVal contentid As Long) As TaxonomyBaseData()
        Dim data As TaxonomyBaseData() = Nothing

        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            ' Always passes -1 as the assigned-type argument, unlike the overload below, which
            ' forwards the caller's type.
            data = refContent.ReadAllAssignedCategory(contentid, -1)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return (data)
    End Function
#End Region

#Region "GetPefaultTaxonomyForFolder"
    Public Function GetDefaultTaxonomyForFolder(ByVal folderId As Long, ByVal languageId As Integer) As Long()
        Dim retval As Long() = Nothing
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            retval = refContent.GetDefaultTaxonomyForFolder(folderId, languageId)
        Catch exp As System.Exception
            EkException.ThrowException(exp)

        End Try
        Return retval
    End Function
#End Region

#Region "GetSynchTaxonomyNodeCount"
    ''' <summary>
    ''' Returns 0 if the data-layer call fails and ThrowException does not raise.
    ''' </summary>
    Public Function GetSynchTaxonomyNodeCount(ByVal taxonomyId As Long, ByVal languageId As Integer) As Long
        Dim retval As Long
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            retval = refContent.GetSynchTaxonomyNodeCount(taxonomyId, languageId)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return retval
    End Function
#End Region

#Region "GetSynchTaxonomyIdsForContent"
    ''' <summary>
    ''' retval is never initialised, so a failure that does not raise returns Nothing.
    ''' </summary>
    Public Function GetSynchTaxonomyIdsForContent(ByVal contentId As Long, ByVal languageId As Integer) As Long()
        Dim retval As Long()
        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            retval = refContent.GetSynchTaxonomyIdsForContent(contentId, languageId)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return retval
    End Function
#End Region

#Region " ReadAllAssignedCategory (contentId , TaxonomyType)"
    Public Function ReadAllAssignedCategory(ByVal contentid As Long, ByVal AssignedType As EkEnumeration.TaxonomyType) As TaxonomyBaseData()
        Dim data As TaxonomyBaseData() = Nothing

        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            data = refContent.ReadAllAssignedCategory(contentid, AssignedType)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return (data)
    End Function
#End Region
#Region " GetAllAssignedTaxonomyItems"
    ''' <summary>
    ''' Starts with an empty list, which is returned if the data-layer call fails without raising.
    ''' The sort request is passed ByRef to the data layer.
    ''' </summary>
    Public Function GetAllAssignedTaxonomyItems(ByVal taxonomyId As Long, ByVal contentType As EkEnumeration.CMSContentType, ByVal depth As Integer, ByRef request As SortRequest) As List(Of ContentData)
        Dim data As List(Of ContentData) = New List(Of ContentData)

        Try
            Dim refContent As New EkContentRW(m_RequestInfo)
            data = refContent.GetAllAssignedTaxonomyItems(taxonomyId, contentType, depth, request)
        Catch exp As System.Exception
            EkException.ThrowException(exp)
        End Try
        Return (data)


    End Function
#End Region

#Region "GetTaxonomyIdByPath"

    ''' <summary>
    '''  Get Category IDDetail by Name
    ''' </summary>
    ''' <param name="path">Taxonomy Path</param>
    ''' <returns>returns category id</returns>
    Public Function GetTaxonomyIdByPath(ByVal path As String) As Long

        ' Uses type 0 for the lookup.
        Return GetTaxonomyIdByPath(path, 0)

    End Function

    ''' <summary>
    '''  Get Category IDDetail by Name
    ''' </summary>
    ''' <param name="path">Taxonomy Path</param>
    ''' <param name="Type">Jallavik.Cms.Common.EkEnumeration.TaxonomyType</param>
    ''' <returns>returns category id</returns>
    Public Function GetTaxonomyIdByPath(ByVal path As String, ByVal Type As Integer) As Long
        Dim catid As Long = 0
        Try
            ' Paths of one character or less after trimming skip the lookup and return 0. A
            ' Nothing path fails on Trim and goes to ThrowException.
            If (path.Trim().Length > 1) Then

                Dim dataObj As New EkContentRW(m_RequestInfo)
                catid = dataObj.GetTaxonomyIdByPath(path, Type)

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (catid)

    End Function


#End Region

#Region "GetPathByCatId"

    ''' <summary>
    '''  Get Path by ID
    ''' </summary>
    ''' <param name="categoryid">Takes category id</param>
    ''' <returns>Returns path of category</returns>
    Public Function GetPathByCatId(ByVal categoryid As Long) As String

        ' Uses type 0 for the lookup.
        Return GetPathByCatId(categoryid, 0)

    End Function
    ''' <summary>
    '''  Get Path by ID
    ''' </summary>
    ''' <param name="categoryid">Takes category id</param>
    ''' <param name="Type">Takes Type</param>
    ''' <returns>Returns path of category</returns>
    Public Function GetPathByCatId(ByVal categoryid As Long, ByVal Type As Integer) As String
        ' Returns an empty string if the lookup fails and ThrowException does not raise.
        Dim path As String = ""
        Try

            Dim dataObj As New EkContentRW(m_RequestInfo)
            path = dataObj.GetPathByCatId(categoryid, Type)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (path)

    End Function

#End Region

#End Region

End Class
