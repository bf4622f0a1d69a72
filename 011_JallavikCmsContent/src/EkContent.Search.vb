' Provides the search routines of the EkContent class: a library asset search, a search of content
' by title, body text or metadata, a folder-scoped content search that is filtered for visibility,
' and helpers that turn folder paths into ids and decode percent escapes. Each search first turns
' a folder id or path into a folder id list, then passes its parameters to the DataIO readers
' EkLibraryRW or EkContentRW. It then reworks the Collection rows they return, adding a "Link" or
' "FolderPath" key, or copying the visible rows into SearchContentItem objects. All of them read
' the request context in m_RequestInfo and the caller id in m_iCallerId, and send any caught
' exception to EkException.ThrowException.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common

Partial Public Class EkContent : Implements DataIO.IPermission

#Region "Members"
#End Region

#Region "Private Common Functions"

#Region "Private Search"
    ''' <summary>
    ''' Builds a keyed parameter Collection from SearchObj and resolves the folder scope on sar,
    ''' writing the resolved folder id and folder CSV back into sar. It then runs the library search
    ''' limited to the content ids matched by sar's custom properties, and gives each returned row a
    ''' "Link" key whose form depends on the row's file name, library type and content type. When
    ''' IsWorkareaSearch is set, the caller must be logged in.
    ''' </summary>
    Private Function InternalLibrarySearchEx(ByVal SearchObj As Collection, ByVal sar As SearchAssetRequest, ByVal IsWorkareaSearch As Boolean) As Collection
        Dim strLink As String
        Dim rsList As Collection
        Dim rsItem As Collection
        Dim EkLibraryRWObj As New DataIO.EkLibraryRW(Me.m_RequestInfo)
        Dim dataObject As New DataIO.EkContentRW(Me.m_RequestInfo)
        Dim passedAdvancedParams As New Collection
        Dim fldridlist As String
        Dim AssetRecordList As String
        Dim sErrString As String

        Try
            If IsWorkareaSearch Then
                'determine if user is logged into Workarea
                If Not (Me.IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then
                    sErrString = "com: user does not have permission"
                    Throw New Exception(Me.GetMessage(sErrString))
                End If
            End If
            passedAdvancedParams.Add(SearchObj.Item("SearchTerm"), "SearchTerm")
            ' Len is used as a condition, so a missing or empty LibTypeID is sent as 0.
            If Len(SearchObj.Item("LibTypeID")) Then
                passedAdvancedParams.Add(SearchObj.Item("LibTypeID"), "LibTypeID")
            Else
                passedAdvancedParams.Add(0, "LibTypeID")
            End If

            Dim assetSearchOwnerID As Long
            ' When UserOnlyAssets is true, the search is limited to the caller's id; otherwise 0
            ' is passed as the owner id.
            If CBool(SearchObj.Item("UserOnlyAssets")) Then
                assetSearchOwnerID = Me.m_iCallerId
            Else
                assetSearchOwnerID = 0
            End If

            ' A negative FolderID means the folder must come from FolderPath. If both are missing,
            ' the error at the next lines is thrown. If the path does not resolve, GetFolderID
            ' returns -1 and the check below reports the path.
            If (sar.FolderID < 0) Then
                If sar.FolderPath <> "" Then
                    sar.FolderID = GetFolderID(sar.FolderPath)
                Else
                    Throw New Exception("No Folder ID or Folder Path was specified.")
                End If
            End If

            If sar.FolderID = -1 Then
                sErrString = "com: search folder not found"
                Throw New Exception(Me.GetMessage(sErrString) & " """ & sar.FolderPath & """")

            End If
            ' For a recursive search the folder list comes from the child-folder lookup. Otherwise
            ' it is just the single folder id as text.
            If sar.Recursive Then
                fldridlist = ""
                AssetRecordList = dataObject.GetAllChildFoldersIdsForFolderID(sar.FolderID, True, 0, True)
                If AssetRecordList.Length > 0 Then
                    ' Drops the last character of the returned id list before it becomes the
                    ' folder CSV. An empty result leaves fldridlist as "".
                    fldridlist = Left(AssetRecordList, (AssetRecordList.Length - 1)) 'parent and child folder list
                End If
            Else
                fldridlist = CStr(sar.FolderID)
            End If

            ' The CSV is stored on sar so that FindContentIDsByCustomSearchProperties and the
            ' library search below read the same folder scope.
            sar.FolderIdCSVlist = fldridlist

            ' AssetRecordList is reused here. It now holds the content ids matched by sar's custom
            ' properties, which limit the library search.
            AssetRecordList = dataObject.FindContentIDsByCustomSearchProperties(sar)

            ' Each optional flag or date filter gets a default of False or "" when the key is
            ' absent, so the data layer always receives every key.
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeBooleanValue(SearchObj, "SearchLink", False), "SearchLink")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeBooleanValue(SearchObj, "SearchTeaser", False), "SearchTeaser")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeBooleanValue(SearchObj, "SearchTags", False), "SearchTags")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeValue(SearchObj, "LastEditorsLastName", ""), "LastEditorsLastName")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeValue(SearchObj, "DateCreated_SearchType", ""), "DateCreated_SearchType")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeValue(SearchObj, "DateCreated_MinSearchDate", ""), "DateCreated_MinSearchDate")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeValue(SearchObj, "DateCreated_MaxSearchDate", ""), "DateCreated_MaxSearchDate")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeValue(SearchObj, "DateModified_SearchType", ""), "DateModified_SearchType")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeValue(SearchObj, "DateModified_MinSearchDate", ""), "DateModified_MinSearchDate")
            passedAdvancedParams.Add(Jallavik.Cms.Common.EkFunctions.GetSafeValue(SearchObj, "DateModified_MaxSearchDate", ""), "DateModified_MaxSearchDate")
            ' The content language falls back to the language of the current request when the
            ' caller gives none.
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(SearchObj, "ContentLanguage") Then
                passedAdvancedParams.Add(SearchObj("ContentLanguage"), "ContentLanguage")
            Else
                passedAdvancedParams.Add(Me.m_RequestInfo.ContentLanguage, "ContentLanguage")
            End If

            Dim contentWriteRW As New DataIO.EkContentRW(Me.m_RequestInfo)
            rsList = EkLibraryRWObj.GetInternalLibrarySearch(passedAdvancedParams, assetSearchOwnerID, sar.FolderIdCSVlist, AssetRecordList)

            passedAdvancedParams = Nothing
            ' Count is used as a condition, so an empty result is returned unchanged.
            If rsList.Count Then
                For Each rsItem In rsList
                    ' The branches are tried in order and the first match sets Link. For example,
                    ' a file name containing "window.open" is used as-is whatever its LibTypeID. A
                    ' row with LibTypeID 1 and ContentType 50 gets the site path prepended. A row
                    ' with ContentType 500 skips that branch and falls through to the file-name
                    ' and Private checks.
                    If CStr(Convert.ToString(rsItem("FileName"))) <> "" AndAlso Convert.ToString(rsItem("FileName")).IndexOf("window.open") <> -1 Then 'If URL Link then
                        rsItem.Add(rsItem("FileName"), "Link")
                    ElseIf CLng(rsItem("LibTypeID")) <> 3 AndAlso ((rsItem("ContentType") < 100) Or (rsItem("ContentType") > 1099)) Then  'non asset
                        strLink = AppendSitePathToFile(CStr(rsItem("FileName")))
                        rsItem.Add(strLink, "Link")
                    ElseIf Convert.ToInt64(rsItem("LibTypeID")) = 3 Then ' product catalog
                        rsItem.Add(rsItem("FileName"), "Link")
                    ElseIf CStr(Convert.ToString(rsItem("FileName"))) <> "" AndAlso CBool(Convert.ToString(rsItem("FileName").ToString().ToLower().Contains("downloadasset.aspx"))) Then 'a File
                        ' File names that contain "downloadasset.aspx" are made relative to the
                        ' application path rather than the asset path.
                        rsItem.Add(Me.m_RequestInfo.ApplicationPath & rsItem("FileName"), "Link")
                    ElseIf rsItem("Private") = 1 Then
                        ' For private rows, "assets/" in the asset path is replaced with
                        ' "privateassets/" before the file name is appended.
                        rsItem.Add(Me.m_RequestInfo.AssetPath.Replace("assets/", "privateassets/") & rsItem("FileName"), "Link")
                    Else
                        rsItem.Add(Me.m_RequestInfo.AssetPath & rsItem("FileName"), "Link") 'a File
                    End If
                Next
            End If
            Return rsList
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Requires a logged-in caller. It maps SearchType to a column name and searches the requested
    ''' folder and its subfolders, using the forms query, the metadata query or the general
    ''' title/body query. Each row in the result gets a "FolderPath" key.
    ''' </summary>
    Public Function InternalContentTitleSearch(ByVal SearchObj As Collection) As Collection
        Dim rsItem As Collection
        Dim SearchContent As String
        Dim SearchFolderID As Long
        Dim SearchObjectType As String
        Dim SearchStagedContent As Boolean
        Dim assetSearchOwnerID As Long
        Dim subFolderIds As String
        Dim rsList As Collection = Nothing
        Dim dataObject As DataIO.EkContentRW
        Dim tFolder As Long = 0
        Dim tfolderign As String = "\"
        Dim SetColumnName As String
        Try
            If Not (Me.IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then
                Dim am As String = "com: user does not have permission"
                Throw New Exception(Me.GetMessage(am))
            End If
            SearchContent = SearchObj.Item("SearchTitle") 'string searched for
            SearchFolderID = SearchObj.Item("FolderID") 'folder id
            SearchObjectType = SearchObj.Item("ObjectType")
            SearchStagedContent = False

            If CBool(SearchObj.Item("UserOnlyContent")) Then
                assetSearchOwnerID = Me.m_iCallerId
            Else
                assetSearchOwnerID = 0
            End If

            If CBool(SearchObj.Item("SearchStagedContent")) Then
                SearchStagedContent = True
            End If

            ' Unknown or missing search types fall back to searching the title column.
            Select Case LCase(SearchObj.Item("SearchType"))
                Case "content_title"
                    SetColumnName = "ContentTitle"
                Case "html_content"
                    SetColumnName = "HtmlContent"
                Case "text_content"
                    SetColumnName = "TextContent"
                Case "meta_data"
                    SetColumnName = "MetaData"
                Case Else
                    SetColumnName = "ContentTitle"
            End Select

            dataObject = New DataIO.EkContentRW(Me.m_RequestInfo)

            'dont use only subfolder Id because we'll miss the contnet under requesting folder
            subFolderIds = dataObject.GetAllSubFolderIds(SearchFolderID, "")  'get all subfolder search

            ' The forms check comes first, so a forms search with "meta_data" still goes to
            ' QueryFormSearch, with "MetaData" as its column.
            If LCase(SearchObjectType) = "forms" Then
                rsList = dataObject.QueryFormSearch(SearchContent, SetColumnName, subFolderIds, assetSearchOwnerID, SearchStagedContent)
            ElseIf (SetColumnName = "MetaData") Then
                rsList = dataObject.SearchContentMetaData(SearchContent, subFolderIds, assetSearchOwnerID, SearchStagedContent)
            Else
                rsList = dataObject.GetInternalTitleSearch(SearchContent, SetColumnName, subFolderIds, assetSearchOwnerID, SearchStagedContent)
            End If

            ' Remembers the last folder id and its path, so consecutive rows from the same folder
            ' share one GetFolderPath call. Rows with FolderID 0 keep the initial "\" without a
            ' lookup, because tFolder starts at 0.
            tFolder = 0
            tfolderign = "\"
            If rsList.Count Then
                For Each rsItem In rsList
                    'eliminate trip to db each time.
                    If tFolder <> rsItem("FolderID") Then
                        tfolderign = GetFolderPath(rsItem("FolderID"))
                        tFolder = rsItem("FolderID")
                    End If
                    rsItem.Add(tfolderign, "FolderPath")
                Next
            End If
            Return rsList

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            dataObject = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Converts the request's enums into the string tokens used by FindAllChildContentInfo,
    ''' resolves FolderPath to a folder id, builds the folder list for a recursive or single-folder
    ''' search, and returns the raw rows. SearchContent filters and maps these rows.
    ''' </summary>
    Private Function pSearchContent(ByVal SearchRequest As SearchContentRequest) As Collection
        Dim rds As Collection = New Collection
        Dim sErr As String = ""
        Dim SearchType As String = ""
        Dim oWhere As String = ""
        Dim oOrder As String = ""
        Dim dataObject As DataIO.EkContentRW = Nothing
        Dim FolderID As Long = 0
        Dim ALLFolderIds As String = ""
        Try
            sErr = ""
            oOrder = "DESC"
            If SearchRequest.OrderByDirection = EkEnumeration.OrderByDirection.Ascending Then
                oOrder = "ASC"
            End If
            ' oWhere holds the sort column. An OrderBy value not listed here leaves it as "".
            Select Case SearchRequest.OrderBy
                Case EkEnumeration.SearchOrderBy.CreationDate
                    oWhere = "datecreated"
                Case EkEnumeration.SearchOrderBy.LastEditDate
                    oWhere = "editdate"
                Case EkEnumeration.SearchOrderBy.ContentID
                    oWhere = "id"
                Case EkEnumeration.SearchOrderBy.LastEditorFirstName
                    oWhere = "lasteditfname"
                Case EkEnumeration.SearchOrderBy.LastEditorLastName
                    oWhere = "lasteditlname"
                Case EkEnumeration.SearchOrderBy.Title
                    oWhere = "title"
                Case EkEnumeration.SearchOrderBy.AuthorID
                    oWhere = "userid"
            End Select

            Select Case SearchRequest.SearchType
                Case EkEnumeration.SearchTypes.Any_Word
                    SearchType = "or"
                Case EkEnumeration.SearchTypes.All_Words
                    SearchType = "and"
                Case EkEnumeration.SearchTypes.Exact_Phrase
                    SearchType = "exactphrase"
                Case Else
                    SearchType = "or"
            End Select

            dataObject = New DataIO.EkContentRW(Me.m_RequestInfo)
            ' A path that is not found yields -1, which is turned into a "search folder not found"
            ' error that names the path.
            FolderID = GetFolderID(SearchRequest.FolderPath)
            If sErr <> "" Then
                Throw New Exception(sErr)
            End If

            If FolderID = -1 Then
                Throw New Exception("com: search folder not found """ & SearchRequest.FolderPath & """")
            End If

            ' For word searches, commas, periods and exclamation marks become spaces so they split
            ' words. Exact-phrase text is passed on unchanged.
            If (SearchRequest.SearchType = EkEnumeration.SearchTypes.All_Words) Or (SearchRequest.SearchType = EkEnumeration.SearchTypes.Any_Word) Then
                SearchRequest.SearchText = Replace(SearchRequest.SearchText, ",", " ")
                SearchRequest.SearchText = Replace(SearchRequest.SearchText, ".", " ")
                SearchRequest.SearchText = Replace(SearchRequest.SearchText, "!", " ")
            End If

            ' An empty search text is sent as "%". This test runs after punctuation is stripped,
            ' so an All_Words search for "..." becomes three spaces rather than "%".
            If SearchRequest.SearchText = "" Then
                SearchRequest.SearchText = "%"
            End If

            If SearchRequest.Recursive Then
                ALLFolderIds = ""
                ALLFolderIds = dataObject.GetAllSubFolderIds(FolderID, "")    'get all subfolder search

            Else
                ALLFolderIds = CStr(FolderID)
            End If

            rds = dataObject.FindAllChildContentInfo(ALLFolderIds, SearchRequest.SearchText, SearchType, SearchRequest.AllowFragments, oWhere, oOrder, SearchRequest.PreviewMode)

            Return rds
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            dataObject = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows from pSearchContent that the caller may see, up to MaxNumber when it is
    ''' positive. A row is dropped if it is pending go-live with status "D", has passed its end
    ''' date, or is private and the caller lacks read access. Rows with status "P" that pass the
    ''' go-live check get their title and editor names reloaded before being copied.
    ''' </summary>
    Public Function SearchContent(ByVal SearchRequest As SearchContentRequest) As SearchContentItem()
        Dim rds As Collection = Nothing
        Dim rds1 As Collection = New Collection
        Dim dataObject As DataIO.EkContentRW = Nothing
        Dim items() As SearchContentItem
        Dim i As Integer = 0
        Dim index As Integer = 0
        Dim GoLiveVal As Integer = 0
        Dim validToDisplay As Boolean = False
        Dim sErr As String = ""
        Dim ContentTeaser As String = ""
        Try
            rds = pSearchContent(SearchRequest)
            dataObject = New DataIO.EkContentRW(Me.m_RequestInfo)
            index = 0
            ' The array starts with one slot per row, and index counts the rows accepted so far.
            ' When rds is empty, items(-1) gives an empty array and the loop does not run.
            ReDim items(rds.Count - 1)
            For i = 1 To rds.Count
                ' A MaxNumber of 0 or less means no limit. Example: with 5 rows and MaxNumber 2,
                ' the loop exits on the third pass with index 2.
                If ((index >= SearchRequest.MaxNumber) And (SearchRequest.MaxNumber > 0)) Then
                    Exit For
                End If
                validToDisplay = True
                If rds(i)("Status") = "P" Or rds(i)("Status") = "D" Then
                    GoLiveVal = pCheckGoLive(rds(i)("Status"), rds(i)("ID"), rds(i)("GoLive"))
                    If (sErr <> "") Then
                        Throw New Exception(sErr)
                    End If
                    ' A nonzero pCheckGoLive result for a "P" row means the listed fields are
                    ' replaced with values from GetContentByID. For a "D" row, the same result
                    ' hides it.
                    If GoLiveVal And rds(i)("Status") <> "D" Then  'published and dont have the rights to see it.
                        rds1 = dataObject.GetContentByID(rds(i)("ID"), False, False, True)
                        If (sErr <> "") Then
                            Err.Raise(1, "")
                        End If
                        ' Collection keys cannot be overwritten, so each key is removed before its
                        ' replacement value is added.
                        rds(i).Remove("LastEditLName")
                        rds(i).Remove("LastEditFName")
                        rds(i).Remove("Title")
                        rds(i).Add(rds1("EditorLName"), "LastEditLName")
                        rds(i).Add(rds1("EditorFName"), "LastEditFName")
                        rds(i).Add(rds1("ContentTitle"), "Title")
                        validToDisplay = True
                    ElseIf GoLiveVal And rds(i)("Status") = "D" Then 'submitted
                        validToDisplay = False
                    End If
                End If
                If (validToDisplay) Then
                    If (pCheckEndDate(rds(i)("Status"), rds(i)("ID"), rds(i)("EndDate"))) Then
                        If (sErr <> "") Then
                            Throw New Exception(sErr)
                        End If
                        validToDisplay = False
                    End If
                End If
                If (validToDisplay) Then
                    ' Private rows are hidden unless the caller has a positive id and passes the
                    ' content ReadOnly permission check for that row.
                    If rds(i)("PrivateContent") <> 0 Then
                        validToDisplay = False
                        If (EkFunctions.IsNumeric(Me.m_iCallerId)) Then
                            If Me.m_iCallerId > 0 Then
                                If (IsAllowed(rds(i)("ID"), 0, "content", "ReadOnly", 0)) Then
                                    If (sErr <> "") Then
                                        Throw New Exception(sErr)
                                    End If
                                    validToDisplay = True
                                End If
                            End If
                        End If
                    End If
                End If

                If (validToDisplay) Then
                    items(index) = New SearchContentItem
                    With items(index)
                        .ID = rds(i)("ID")
                        .Title = rds(i)("Title")
                        .DateCreated = rds(i)("DateCreated")
                        .DateModified = rds(i)("LastEditDate")
                        .DisplayDateCreated = rds(i)("DisplayDateCreated")
                        .DisplayDateModified = rds(i)("DisplayLastEditDate")
                        .LastEditorFname = rds(i)("LastEditFName")
                        .LastEditorLname = rds(i)("LastEditLName")
                        .QuickLink = rds(i)("QuickLink")
                        .TemplateFileName = rds(i)("TemplateFileName")
                        ContentTeaser = FixContentTeaser(rds(i)("ContentTeaser"))
                        .Teaser = ContentTeaser
                    End With
                    index = index + 1
                Else
                    validToDisplay = False
                End If
            Next
            ' Trims the array to the accepted rows. In the 5-row example it becomes items(1), with
            ' two entries. If no rows are accepted, ReDim items(-1) gives an empty array.
            If (index <> rds.Count) Then
                ReDim Preserve items(index - 1)
            End If
            Return items
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            rds = Nothing
            rds1 = Nothing
            dataObject = Nothing
        End Try
        ' Reached only if EkException.ThrowException returns instead of throwing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a folder path to its id, and turns the -1 not-found result into an error that
    ''' includes the path after a "&lt;br&gt;".
    ''' </summary>
    Public Function GetTopFolderIDFromFolderPath(ByVal Path As String) As Long
        Try
            Dim folderid As Long = Me.GetFolderID(Path)

            If folderid = -1 Then
                Throw New Exception("com: generic folder not found" & "<br>" & Path)
            Else
                Return folderid
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Decodes each "%XX" hex escape in Item into its character by repeatedly finding the first "%"
    ''' and replacing every copy of that three-character escape. Each "%25" is first replaced with
    ''' the placeholder "CHPERCENT", so it is not read as an escape during the loop, and is restored
    ''' to a literal "%" at the end. Example: "a%41%2541" becomes "a%2541" after the placeholder is
    ''' restored, so that "A" is decoded while "%25" is kept as "%".
    ''' </summary>
    Public Function ConvertEscapes(ByVal Item As String) As String
        ' Convert simple Percent Escapes into english letters
        Dim sNew As String
        Dim x As String
        Dim c1 As String
        Dim c2 As String
        Dim digit1 As Int64
        Dim digit2 As Int64
        Dim Digit As Int64

        sNew = Replace(Item, "%25", "CHPERCENT")

        x = InStr(1, sNew, "%")
        While x <> 0
            c1 = Mid(sNew, x, 3)
            c2 = UCase(Mid(c1, 2, 1))
            ' Digits and A to F in either case are read; "%2F" gives 2*16+15 = 47.
            If (c2 >= "0" And c2 <= "9") Then digit1 = Asc(c2) - Asc("0")
            If (c2 >= "A" And c2 <= "F") Then digit1 = Asc(c2) - Asc("A") + 10
            c2 = UCase(Mid(c1, 3, 1))
            If (c2 >= "0" And c2 <= "9") Then digit2 = Asc(c2) - Asc("0")
            If (c2 >= "A" And c2 <= "F") Then digit2 = Asc(c2) - Asc("A") + 10
            Digit = (digit1 * 16) + digit2
            ' Replace changes every copy of this escape at once, so the next InStr finds the next
            ' escape that differs from it.
            sNew = Replace(sNew, c1, Chr(Digit))
            x = InStr(1, sNew, "%")
        End While

        ConvertEscapes = Replace(sNew, "CHPERCENT", "%")

    End Function

#End Region

#End Region

End Class
