' Extends the content API class with collection-list, syndication, metadata-matching and URL
' helpers that sit over the lower data layer in EkContentRW. Most public methods follow one
' pattern: check the caller's role or login state, fetch raw rows from EkContentRW, then keep only
' rows in folders where the caller has the "Collections" permission. Collection templates are
' rewritten through AppendSitePathToFile, which uses the shared m_strSite, before rows are
' returned. Failures are passed to EkException.ThrowException, and Finally blocks clear locals
' only after the return value has already been taken.
Imports System.Web
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Content.Resource
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.ContentAPIExtensions
Imports Jallavik.Cms.LanguageCodeExtensions
Imports Jallavik.Cms.Modules.Extensions
Imports Jallavik.Cms.Modules
Imports Jallavik.Cms.BusinessObject
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Twitter
Imports Jallavik.Cms.Analytics
Imports Jallavik.Cms.Common.DependencyInjection
Imports Jallavik.Cms.Framework.Cache
Imports Jallavik.Cms.Framework.Notifications.Models
Imports Jallavik.Cms.Notifications.RegistrationQueue
Imports Jallavik.Cms.Notifications
Imports Jallavik.Cms.Framework.SearchValues
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports ContentType = Jallavik.Cms.ContentType

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Members"

#End Region

#Region "Private"

#Region "Private  NOT USED!!! - backup function"

    ''' <summary>
    ''' Keeps only the metadata items whose MetaTypeID matches a custom field that is assigned to
    ''' the folder in the current content language. For example, if fields 4 and 7 are assigned and
    ''' the items have types 4, 5 and 7, only items 4 and 7 are kept. If the folder has no assigned
    ''' fields, an empty collection is returned.
    ''' </summary>
    Private Function FilterContentMetadataByFolder(ByVal MetaCollection As Collection, ByVal FolderId As Long) As Collection
        Dim resultColl As Collection
        Dim objPermissions As Collection
        Dim hashFolderFields As Hashtable
        Try
            resultColl = New Collection
            ' Each returned row must expose "CustomFieldID" and "Assigned". Rows whose ID is zero
            ' or negative are ignored.
            objPermissions = GetFieldsByFolder(FolderId, m_RequestInfo.ContentLanguage)
            '   Populate hashtable : ContentMetadataId - CustomFieldId
            If (objPermissions.Count <> 0) Then
                Dim CustomFieldItem As Collection
                Dim CustomFieldID As Long
                hashFolderFields = New Hashtable
                For Each CustomFieldItem In objPermissions
                    CustomFieldID = CType(CustomFieldItem("CustomFieldID"), Long)
                    If (CustomFieldID > 0 AndAlso CType(CustomFieldItem("Assigned"), Boolean)) Then
                        ' Hashtable.Add throws when the same CustomFieldID appears twice in the
                        ' folder rows. Keys are boxed Long values, so the Contains lookup below
                        ' must also pass a Long to find them.
                        hashFolderFields.Add(CustomFieldID, True)
                    End If
                Next
                '   Filter collection of metadata
                If (hashFolderFields.Count) Then
                    Dim metaItem As Collection
                    For Each metaItem In MetaCollection
                        If (hashFolderFields.Contains(CType(metaItem("MetaTypeID"), Long))) Then
                            ' Keyed by the MetaTypeID string, so two metadata items of the same
                            ' type make Collection.Add throw.
                            resultColl.Add(metaItem, CStr(metaItem("MetaTypeID")))
                        End If
                    Next
                End If
            End If
            ' The Finally block clears resultColl after this value has already been captured, so
            ' the caller still gets the collection.
            Return resultColl
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return Nothing
        Finally
            hashFolderFields = Nothing
            objPermissions = Nothing
            resultColl = Nothing
        End Try
    End Function

#End Region

#Region "Private Content Type Helper"
    ''' <summary>
    ''' Returns True if nMetaTagType is enhanced metadata type
    ''' Other wise returns False
    ''' </summary>
    ''' <param name="nMetaTagType">meta tag type to test</param>
    ''' <returns>Boolean</returns>
    Protected Shared Function IsEnhancedMetadataType(ByVal nMetaTagType As Long) As Boolean
        ' The range is inclusive. A value of 2 or 8 gives True, while 1 or 9 gives False.
        Return IIf(nMetaTagType >= 2 AndAlso nMetaTagType <= 8, True, False)
    End Function
#End Region

#End Region

#Region "Synchronization"

    ''' <summary>
    ''' Renders one content block as a single HTML string for syndication, keyed "ContentHtml". It
    ''' reads "ContentID", "Browser", "ResolveImgPath", "ResolveHrefPath" and "ServerName" from
    ''' jsObj. If no content block comes back, it returns an empty Collection rather than Nothing.
    ''' </summary>
    Public Function jSyndication(ByVal jsObj As Collection) As Collection
        Dim myobj As Collection
        Dim synConBlock As Jallavik.Cms.Common.ShowContentBlock
        Dim mylink As String
        Dim imglink As String

        myobj = New Collection
        jSyndication = Nothing

        Try

            synConBlock = ShowContentv2_0(jsObj("ContentID"), False, False)

            If synConBlock Is Nothing Then
                myobj = Nothing
                synConBlock = Nothing
                Return (New Collection)
            End If

            ' Single quotes are escaped with a backslash, and CR and LF are turned into spaces, so
            ' the HTML fits on one line inside a single-quoted script string.
            Dim output As Object = synConBlock.Html
            output = Replace(output, "'", "\'")
            output = Replace(output, vbLf, " ")
            output = Replace(output, vbCr, " ")

            ' The BLOCKQUOTE rewrite runs only when the user agent lacks "MSIE" and contains
            ' "Mozilla/4", matched without regard to case.
            If InStr(1, jsObj("Browser"), "MSIE") = 0 Then
                If InStr(1, jsObj("Browser"), "Mozilla/4", CompareMethod.Text) Then
                    ' Mozillas wants to suppress pre-formatted Block Quotes -- unless the style is attached in
                    ' the Html. If its style attached then leave intact. Mozilla browsers will handle
                    ' these pre-formatted html content.
                    output = Regex.Replace(CStr(output), "<BLOCKQUOTE[^>]*>", "<BLOCKQUOTE>") ' if the style is attached then do not replace.
                End If
            End If


            If jsObj("ResolveImgPath") Then
                imglink = "src=""http://" & jsObj("ServerName") & "/"
                output = Replace(output, "src=""/", imglink)
            End If

            ' The same rewrite applies to root-relative links. Relative links without a leading
            ' slash are left untouched.
            If jsObj("ResolveHrefPath") Then
                mylink = "href=""http://" & jsObj("ServerName") & "/"
                output = Replace(output, "href=""/", mylink)
            End If

            myobj.Add(output, "ContentHtml")
            jSyndication = myobj
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            myobj = Nothing
            synConBlock = Nothing
        End Try
    End Function

#End Region

#Region "Collection"

    ''' <summary>
    ''' Administrators and site administrators see every collection. Other callers must be logged in
    ''' and only see collections in folders where they hold the "Collections" permission.
    ''' </summary>
    Public Function GetCollectionList() As CollectionListData()
        Dim collectionListArr() As CollectionListData = Nothing
        Dim fdataArr() As CollectionListData = Nothing
        Dim cnt As Integer = 0
        Dim isAdmin As Boolean = False
        Try
            isAdmin = IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.SiteAdmin, m_RequestInfo.CallerId, False)
            If ((False = isAdmin) AndAlso False = IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            Dim dataRw As New EkContentRW(m_RequestInfo)
            collectionListArr = dataRw.GetCollectionList()
            If Not (IsNothing(collectionListArr)) AndAlso collectionListArr.Length > 0 Then
                Dim idx As Integer = 0
                For idx = 0 To collectionListArr.Length - 1
                    If (isAdmin OrElse (IsAllowed(collectionListArr(idx).FolderId, 0, "Folder", "Collections", 0))) Then
                        If collectionListArr(idx).Template.Length > 0 Then
                            collectionListArr(idx).Template = AppendSitePathToFile(collectionListArr(idx).Template)
                        End If
                        ' The result array grows by one slot for each kept item. If no item passes
                        ' the permission check, fdataArr stays Nothing, so callers must handle
                        ' Nothing as well as a filled array.
                        ReDim Preserve fdataArr(cnt)
                        fdataArr(cnt) = New CollectionListData()
                        fdataArr(cnt) = collectionListArr(idx)
                        cnt = cnt + 1
                    End If
                Next idx
            End If
            Return fdataArr
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            collectionListArr = Nothing
        End Try
        ' This is reached only if the exception helper returns normally instead of throwing.
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses the same permission filtering as the parameterless overload, but passes SearchText and
    ''' the paging request down to the data layer. It collects results in a List, so when nothing
    ''' passes it returns an empty array rather than Nothing.
    ''' </summary>
    Public Function GetCollectionList(ByVal SearchText As String, ByRef request As Jallavik.Cms.PageRequestData) As CollectionListData()
        Dim collectionListArr As CollectionListData() = Nothing
        Dim fileList As List(Of CollectionListData) = New List(Of CollectionListData)()
        Dim isAdmin As Boolean = False
        Try
            isAdmin = IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.SiteAdmin, m_RequestInfo.CallerId, False)

            If ((False = isAdmin) AndAlso False = IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            Dim dataRw As New EkContentRW(m_RequestInfo)
            collectionListArr = dataRw.GetCollectionList(SearchText, request)
            If Not IsNothing(collectionListArr) AndAlso collectionListArr.Length > 0 Then
                Dim idx As Integer
                For idx = 0 To collectionListArr.Length - 1
                    If (isAdmin OrElse IsAllowed(collectionListArr(idx).FolderId, 0, "Folder", "Collections", 0)) Then
                        If collectionListArr(idx).Template.Length > 0 Then
                            collectionListArr(idx).Template = AppendSitePathToFile(collectionListArr(idx).Template)
                        End If
                        fileList.Add(collectionListArr(idx))
                    End If
                Next idx
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            collectionListArr = Nothing
        End Try
        Return fileList.ToArray()
    End Function
    ''' <summary>
    ''' Builds a report across all navigation rows, fetched with folder 0. Only login is required
    ''' here, with no administrator bypass, so every row is filtered by the caller's folder
    ''' "Collections" permission. Each kept row gains a "Path" entry holding its folder path.
    ''' </summary>
    Public Function GetCollectionsReport(ByRef ErrString As String) As Collection

        Dim strTmpl As String

        Dim infoColl As Collection = Nothing
        Dim objInfo As Collection = Nothing
        Dim retInfoColl As Collection = New Collection
        Dim ErrorString As String = ""

        GetCollectionsReport = Nothing

        Try

            If False = IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            infoColl = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetAllNavigationInfo(0, False, "")

            For Each objInfo In infoColl
                If (IsAllowed(CType(objInfo("FolderID"), Long), 0, "Folder", "Collections", 0)) Then

                    strTmpl = CType(objInfo("CollectionTemplate"), String)

                    If (Len(strTmpl) <> 0) Then
                        ' A VB Collection item cannot be replaced in place, so the template is
                        ' removed and re-added under the same key. This moves it to the end of the
                        ' row's item order.
                        objInfo.Remove("CollectionTemplate")
                        objInfo.Add(AppendSitePathToFile(strTmpl), "CollectionTemplate")
                    End If
                    ' Collection.Add throws if the row already has a "Path" key.
                    objInfo.Add(GetFolderPath(CType(objInfo("FolderID"), Long)), "Path")
                    retInfoColl.Add(objInfo)

                End If
            Next

            GetCollectionsReport = retInfoColl

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            retInfoColl = Nothing
            infoColl = Nothing
            objInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Retrieves all the CMS collections in the target content language.
    ''' </summary>
    ''' <param name="FoldID">The ID of the folder that holds the collections.</param>
    ''' <param name="OrderBy">The column used for sorting. The default value is id_ASC.</param>
    ''' <returns>A collection of all collections in target content laguage.</returns>
    ''' <remarks>If the target content language is set to [All Languages], the results will contain collections from all languages.</remarks>
    ''' <seealso cref="GetCollectionIdList"/>
    ''' <seealso cref="Jallavik.Cms.Framework.Contentv2_0.IContent.GetList(Criteria(Of ContentProperty))"/>
    Public Function GetAllCollectionsInfo(ByVal FoldID As Long, ByVal OrderBy As String) As Collection
        Dim strTmpl As String

        Dim infoColl As Collection = Nothing
        Dim objInfo As Collection = Nothing

        GetAllCollectionsInfo = Nothing

        Try
            With Me
                Dim tmpFoldID As Long = FoldID

                If ((False = .IsAllowed(tmpFoldID, 0, "Folder", "Collections", 0)) AndAlso (IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False) = False) AndAlso (IsARoleMember(EkEnumeration.CmsRoleIds.SiteAdmin, m_RequestInfo.CallerId, False) = False)) Then
                    Throw (New Exception(.GetMessage("com: user does not have permission")))
                End If

                infoColl = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetAllNavigationInfo(tmpFoldID, True, OrderBy)

                For Each objInfo In infoColl
                    ' Templates are given the site path the same way as in GetCollectionsReport.
                    ' Empty templates are left as they are.
                    strTmpl = CType(objInfo("CollectionTemplate"), String)

                    If (Len(strTmpl) <> 0) Then
                        objInfo.Remove("CollectionTemplate")
                        objInfo.Add(AppendSitePathToFile(strTmpl), "CollectionTemplate")
                    End If
                Next
            End With
            ' The Finally block clears infoColl only after this reference has been returned.
            Return infoColl
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            infoColl = Nothing
            objInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all the CMS collection's ID in the target content language.
    ''' </summary>
    ''' <param name="FolderID">The ID of the folder that holds the collections.</param>
    ''' <param name="OrderBy">The column used for sorting. The default value is id_ASC.</param>
    ''' <returns>A list of all collections in target content laguage.</returns>
    ''' <remarks>If the target content language is set to [All Languages], the results will contain collections from all languages.</remarks>
    ''' <seealso cref="GetAllCollectionsInfo"/>
    ''' <seealso cref="Jallavik.Cms.Framework.Contentv2_0.IContent.GetIdList(Criteria(Of ContentProperty))"/>
    Public Function GetCollectionIdList(ByVal FolderID As Long, Optional ByVal OrderBy As String = "id_asc") As List(Of Long)
        Dim LstID As New List(Of Long)

        Dim infoColl As Collection

        infoColl = GetAllCollectionsInfo(FolderID, OrderBy)

        If (Not (IsNothing(infoColl))) Then
            For Each infoItem As Collection In infoColl
                LstID.Add(CType(infoItem("CollectionID"), Long))
            Next
        End If
        Return LstID
    End Function

    Friend Function AppendSitePathToFile(ByVal fileName As String) As String
        ' The file name is combined with this instance's m_strSite, so results depend on the site
        ' the API was built for.
        Return EkFunctions.AppendSitePathToFile(fileName, m_strSite)
    End Function
    ''' <summary>
    ''' Converts the "Contents" rows of one collection into typed CollectionItem objects. An empty
    ''' result from pGetEcmCollection gives an empty array.
    ''' </summary>
    Public Function GetEcmCollectionItems(ByVal nID As Long, ByVal GetHTML As Boolean, ByVal PreviewMode As Boolean, ByVal type As ContentResultType) As CollectionItem()
        Dim returnList As List(Of CollectionItem) = New List(Of CollectionItem)()
        Dim cont_ar As Collection = Nothing
        Dim content_ar As Collection = Nothing
        Dim content_item_ar As Collection = Nothing
        Try
            cont_ar = pGetEcmCollection(nID, GetHTML, PreviewMode, False, True, type, False, "", False, Nothing, Nothing, "", "")
            If (cont_ar.Count <> 0) Then
                content_ar = CType(cont_ar("Contents"), Collection)
            Else
                content_ar = New Collection
            End If
            If content_ar.Count > 0 Then
                ' VB Collection indexes start at 1, so the loop runs from 1 to Count.
                For i As Integer = 1 To content_ar.Count

                    content_item_ar = content_ar(i)
                    Dim collectionItem As CollectionItem = New CollectionItem()
                    collectionItem.ID = CLng(content_item_ar("ContentID"))
                    collectionItem.Title = CStr(content_item_ar("ContentTitle"))
                    collectionItem.Teaser = CStr(content_item_ar("ContentTeaser"))
                    collectionItem.DateModified = CDate(content_item_ar("DateModified"))
                    collectionItem.DisplayDateModified = CStr(content_item_ar("DisplayDateModified"))
                    collectionItem.LastEditorLname = CStr(content_item_ar("EditorLname"))
                    collectionItem.LastEditorFname = CStr(content_item_ar("EditorFname"))
                    collectionItem.Comment = CStr(content_item_ar("Comment"))
                    ' GoLive and EndDate go through the EkFunctions date helpers, while the other
                    ' date fields are cast directly.
                    collectionItem.StartDate = Jallavik.Cms.Common.EkFunctions.GetStartDate(content_item_ar("GoLive"))
                    collectionItem.DisplayStartDate = CStr(content_item_ar("DisplayGoLive"))
                    collectionItem.EndDate = Jallavik.Cms.Common.EkFunctions.GetEndDate(content_item_ar("EndDate"))
                    collectionItem.DisplayEndDate = CStr(content_item_ar("DisplayEndDate"))
                    collectionItem.Links = CStr(content_item_ar("ContentLinks"))
                    collectionItem.Html = CStr(content_item_ar("ContentHTML"))
                    ' DateCreated is parsed from the display string with the current culture, so
                    ' that string must be parseable as a date.
                    collectionItem.DateCreated = Convert.ToDateTime(content_item_ar("DisplayDateCreated"))
                    collectionItem.DisplayDateCreated = CStr(content_item_ar("DisplayDateCreated"))

                    returnList.Add(collectionItem)
                Next
            End If
            Return returnList.ToArray()
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            content_ar = Nothing
            cont_ar = Nothing
        End Try
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Matches keywords by substring without regard to case. Both sides are trimmed and lowercased
    ''' first, then each keyword piece is searched for inside each metadata value. For example, with
    ''' MetaValue "red;green" and keyword "gre", the keyword is found inside "green" and the result
    ''' is True. An empty keyword piece, such as the trailing piece of "red;", matches any value
    ''' because IndexOf("") returns 0.
    ''' </summary>
    Private Function checkForInPhrase(ByRef cItem As Collection, ByVal KeyWordValue As String, Optional ByVal MetadataValueSeparator As String = ";", Optional ByVal MatchAllValues As Boolean = False) As Boolean
        'This internal function is trying to find the keyword value from the metadata value.

        Dim retValAll As Boolean
        Try
            retValAll = False
            ' In match-all mode the result starts True and is ANDed with each keyword's result.
            ' Otherwise it starts False and becomes True on the first hit.
            If MatchAllValues = True Then
                retValAll = True
            End If
            Dim metaSeparator As String, meData As String(), KeyWordValArr As String()
            Dim contains As Boolean = False

            metaSeparator = CType(cItem("MetaSeparator"), String)
            meData = (CType(cItem("MetaValue"), String)).Split(metaSeparator)
            KeyWordValArr = KeyWordValue.Split(MetadataValueSeparator)
            For Each Keyword As String In KeyWordValArr
                contains = False
                For Each md As String In meData
                    If (md.Trim.ToLower.IndexOf(Keyword.Trim.ToLower) <> -1) Then
                        contains = True
                        Exit For
                    End If
                Next
                If MatchAllValues = False Then
                    If contains = True Then
                        retValAll = True
                        Exit For
                    End If
                Else
                    ' As soon as any keyword fails, the loop stops with False. For example,
                    ' keywords "red;pink" against "red;green" give False in match-all mode but
                    ' True in match-any mode.
                    retValAll = retValAll And contains
                    If retValAll = False Then
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return retValAll

    End Function

    ''' <summary>
    ''' Works like checkForInPhrase, but a keyword must equal a whole metadata value after both are
    ''' trimmed and lowercased. For example, " One " matches "one", but "on" does not.
    ''' </summary>
    Public Function checkforExactPhase(ByRef cItem As Collection, ByVal KeyWordValue As String, Optional ByVal MetadataValueSeparator As String = ";", Optional ByVal MatchAllValues As Boolean = False) As Boolean
        'This function is trying to linearly look into the meta data and the value of the keyword
        'For example the value from the MetaSeparator in DB
        '  Say for example the meta values are "one, two and three"
        '  and the seperator is ","  then by this function you find the exact phase of "one","two","three" values
        '  by the MetadataValueSeparator

        Dim retValAll As Boolean
        Try
            retValAll = False
            If MatchAllValues = True Then
                retValAll = True
            End If
            Dim metaSeparator As String, meData As String(), KeyWordValArr As String()
            Dim contains As Boolean = False

            metaSeparator = CType(cItem("MetaSeparator"), String)
            meData = (CType(cItem("MetaValue"), String)).Split(metaSeparator)
            KeyWordValArr = KeyWordValue.Split(MetadataValueSeparator)
            For Each Keyword As String In KeyWordValArr
                contains = False
                For Each md As String In meData
                    If (md.Trim.ToLower = Keyword.Trim.ToLower) Then
                        contains = True
                        Exit For
                    End If
                Next
                If MatchAllValues = False Then
                    If contains = True Then
                        retValAll = True
                        Exit For
                    End If
                Else
                    retValAll = retValAll And contains
                    If retValAll = False Then
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return retValAll

    End Function

    ''' <summary>
    ''' Builds the URL for a link, using the staging or production domain depending on the request.
    ''' An empty link returns "".
    ''' </summary>
    Private Function QualifyForDomainURL(ByVal host As String, ByVal domainStaging As String, ByVal domainProduction As String, ByVal sitePath As String, ByVal link As String) As String
        Dim retValue As String = ""
        Dim domain As String = ""
        Dim aliasId As String = String.Empty
        If (link <> "") Then
            If (m_RequestInfo.IsStaging) Then
                domain = domainStaging
            Else
                domain = domainProduction
            End If
            If (host <> "") AndAlso (domain <> "") Then
                ' The domain prefix is added only when the host and the chosen domain are both set
                ' and differ. Then the first occurrence of the request's SitePath in the link
                ' becomes "/". For example, with SitePath "/site/", domain "b.test/" and link
                ' "/site/p.aspx", the prefix is the scheme from TellaraGetHttpType plus "b.test",
                ' and the link becomes "/p.aspx".
                If (domain <> host) Then
                    retValue = EkFunctions.TellaraGetHttpType(m_RequestInfo) & domain.TrimEnd("/"c)
                    link = Replace(link, m_RequestInfo.SitePath, "/", 1, 1)
                End If
            End If
            ' A link that is already absolute is returned unchanged and any domain prefix is
            ' dropped. Otherwise sitePath and the link are appended to the prefix, or used alone
            ' if there is no prefix.
            If link.IndexOf("http://") <> -1 OrElse link.IndexOf("https://") <> -1 Then
                retValue = link
            Else
                retValue &= sitePath & link
            End If
        End If

        Return retValue
    End Function

End Class
