Imports System.Text
Imports System.Web
Imports System.Xml
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.ToolBar
Imports Jallavik.Cms.WebSearch
Imports Jallavik.Cms.WebSearch.SearchData

Partial Public Class ApplicationAPI
    Inherits ApiSupport

#Region "Ecm Object"

#Region "Web methods for search"
    ''' <summary>
    ''' Renders CMS search and listing output as HTML strings. ecmSearchV47 builds the search input,
    ''' optionally inside a form that posts to a target page. ecmSearchDisplay then runs the query,
    ''' taking its parameters from either an XML fragment or the current request's posted fields,
    ''' and writes the hits as links. ecmListSummary loads teasers for a folder or a single item and
    ''' renders them as a table; for a logged-in editor outside site preview, it wraps that table in
    ''' a toolbar. ecmSingleSummary reuses it for one content item. m_refMsg supplies the text shown
    ''' when a search finds nothing.
    ''' </summary>
    Private m_refMsg As Jallavik.Cms.Common.EkMessageHelper = EkMsgRef

    ''' <summary>
    ''' Builds the search box markup by filling a SearchAssetDispayRequest from the arguments and
    ''' passing it to CustomFields. With AddFormTag set, the extended writer is used and the result
    ''' is wrapped in a form named ecmsearch that posts to TargetPage. Without it, only the inner
    ''' controls are returned, so the caller's page must provide the enclosing form.
    ''' </summary>
    Public Function ecmSearchV47(ByVal StartingFolder As String, ByVal Recursive As Boolean, ByVal TargetPage As String, ByVal TextBoxSize As Integer, ByVal MaxCharacters As Integer, ByVal ButtonImageSrc As String, ByVal ButtonText As String, ByVal FontFace As String, ByVal FontColor As String, ByVal FontSize As String, _
                            ByVal Horizontal As Boolean, ByVal ShowExtendedSearch As Object, ByVal AddFormTag As Boolean) As String

        ' Initialises the shared CMS state, such as ContentLanguage, before it is read below.
        InitEcm()
        Dim sbTempStart As String = ""
        Dim sbTempEnd As String = ""

        Dim strTemp As New StringBuilder
        Dim oSearchRequest As New SearchAssetDispayRequest
        oSearchRequest.ButtonText = ButtonText
        oSearchRequest.ButtonImageSrc = ButtonImageSrc
        ' Both font wrappers are always empty strings here, so the writer only gets the separate
        ' FontFace, FontColor and FontSize values.
        oSearchRequest.EndFontInfo = sbTempEnd
        oSearchRequest.BeginFontInfo = sbTempStart
        oSearchRequest.StartingFolder = StartingFolder
        oSearchRequest.TextBoxSize = TextBoxSize
        oSearchRequest.DynamicIncludeAssetTypes = True
        oSearchRequest.LangugeID = ContentLanguage
        oSearchRequest.Recursive = Recursive
        oSearchRequest.Horizontal = Horizontal
        oSearchRequest.FontColor = FontColor
        oSearchRequest.FontSize = FontSize
        oSearchRequest.FontFace = FontFace
        oSearchRequest.TextBoxMaxChars = MaxCharacters
        oSearchRequest.TargetPage = TargetPage
        ' ShowExtendedSearch is an Object so callers can pass a string or a Boolean. An empty
        ' string is first turned into False, so only "1" or True turn on the searchable-properties
        ' section.
        If ShowExtendedSearch = "" Then ShowExtendedSearch = False
        If ShowExtendedSearch = "1" Or ShowExtendedSearch = True Then
            oSearchRequest.ShowSearchableProperties = True
        Else
            oSearchRequest.ShowSearchableProperties = False
        End If

        ' The extended writer takes a long fixed list of switches plus a trailing size and the
        ' name "ecmSearch". Callers change only the request object, never these literals.
        If AddFormTag Then
            strTemp = CustomFields.WritePublicSearchEx(oSearchRequest,
                                                   True, True, True, True, True, True, True,
                                                   True, True, True, True, True, True, True,
                                                   False,
                                                   "", False,
                                                   "", False,
                                                   "", False,
                                                   "", False,
                                                   True,
                                                   100,
                                                   "ecmSearch")

        Else
            strTemp = CustomFields.WritePublicSearch(oSearchRequest)
        End If
        Dim strResult As String = strTemp.ToString()
        ' The opening tag is prepended and the closing tag appended in two separate checks of the
        ' same flag. Either both are added or neither is, so the markup stays balanced.
        If AddFormTag Then
            strResult = "<form name=""ecmsearch"" method=""post"" action='" & TargetPage & "'>" & strResult
        End If
        If AddFormTag Then
            strResult &= "</form>"
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Convenience overload that always reads parameters from the posted form (empty SearchParms)
    ''' and always shows summaries.
    ''' </summary>
    Public Function ecmSearchDisplay(ByVal MaxNumber As Integer, ByVal StyleInfo As String, ByVal ShowDate As Boolean) As String
        Return ecmSearchDisplay(MaxNumber, StyleInfo, ShowDate, True, "", True)
    End Function

    ''' <summary>
    ''' Maps the posted search-type field to the content search enum, case-insensitively. For
    ''' example, "AND" or "1" gives AndWords, and "or" or "0" gives OrWords. Any other value,
    ''' including "2" or an unknown word, falls to ExactPhrase.
    ''' </summary>
    Private Function GetSearchType(ByVal strType As String) As EkEnumeration.SearchTypes
        Dim mySearchType As EkEnumeration.SearchTypes

        Select Case LCase(strType)
            Case "orwords"
                mySearchType = Common.EkEnumeration.SearchTypes.OrWords
            Case "0"
                mySearchType = Common.EkEnumeration.SearchTypes.OrWords
            Case "or"
                mySearchType = Common.EkEnumeration.SearchTypes.OrWords
            Case "andwords"
                mySearchType = Common.EkEnumeration.SearchTypes.AndWords
            Case "1"
                mySearchType = Common.EkEnumeration.SearchTypes.AndWords
            Case "and"
                mySearchType = Common.EkEnumeration.SearchTypes.AndWords
            Case "exactphrase"
                mySearchType = Common.EkEnumeration.SearchTypes.ExactPhrase
            Case "2"
                mySearchType = Common.EkEnumeration.SearchTypes.ExactPhrase
            Case Else
                mySearchType = Common.EkEnumeration.SearchTypes.ExactPhrase
        End Select
        Return mySearchType
    End Function
    ''' <summary>
    ''' Maps a search-type word from the XML parameter path to WebSearchType, case-insensitively.
    ''' For example, "near" gives Near, and any unrecognised value defaults to And. Only words are
    ''' accepted here, unlike the numeric codes that GetSearchType also takes.
    ''' </summary>
    Private Function GetWebsearchType(ByVal strType As String) As WebSearchType
        Dim mySearchType As WebSearchType

        Select Case LCase(strType)
            Case "none"
                mySearchType = WebSearchType.None
            Case "and"
                mySearchType = WebSearchType.[And]
            Case "or"
                mySearchType = WebSearchType.[Or]
            Case "andnot"
                mySearchType = WebSearchType.AndNot
            Case "near"
                mySearchType = WebSearchType.Near
            Case "weighted"
                mySearchType = WebSearchType.Weighted
            Case Else
                mySearchType = WebSearchType.[And]
        End Select
        Return mySearchType
    End Function

    ''' <summary>
    ''' Runs a site search and returns the hits as HTML links, or a message when nothing matches.
    ''' Parameters come from SearchParms when it is non-empty, and otherwise from the posted form.
    ''' Any exception during parsing or searching is caught, and its message becomes the returned
    ''' text.
    ''' </summary>
    Public Function ecmSearchDisplay(ByVal MaxNumber As Integer, ByVal StyleInfo As String, ByVal ShowDate As Boolean, ByVal RetEmptyMsg As Boolean, Optional ByVal SearchParms As String = "", Optional ByVal ShowSummary As Boolean = True) As String
        Dim hrefstring As String
        Dim i As Integer
        Dim sb As StringBuilder
        ' Receives name/value pairs for fields that the XML path does not recognise. It is filled
        ' but not passed to the search request built here.
        Dim collData As New Specialized.NameValueCollection()
        Dim searchEngine As New SearchManager()
        Dim oSearchRequest As New SearchData.SearchRequestData()
        Dim oFolder As New Jallavik.Cms.API.Folder
        Dim arSearchResults() As SearchData.SearchResponseData
        Dim resultCount As Integer
        Dim allowFragmentSearch As Boolean = False
        Dim objContent As EkContent

        Try
            InitEcm()
            ' EkContentRef is only needed to resolve a folder given by path rather than by number.
            objContent = EkContentRef

            oSearchRequest.MaxResults = MaxNumber
            ' SearchParms is a series of sibling elements. Each formname element holds a field
            ' name, and the element right after it holds the value. For example,
            ' "<formname>ecmsearchtext</formname><v>cats</v>" sets the search text to "cats".
            ' Wrapping the fragment in a root element makes it a single well-formed document.
            If SearchParms <> "" Then
                SearchParms = "<root>" & SearchParms & "</root>"
                Dim xmlSearchData As New XmlDocument
                Dim xmlRoot As XmlNode
                Dim xmlItem As XmlNode
                Dim fieldName As String = ""
                Dim fieldValue As String = ""
                ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by
                ' the fragment.
                xmlSearchData.XmlResolver = Nothing
                xmlSearchData.LoadXml(SearchParms)
                xmlRoot = xmlSearchData.FirstChild
                xmlItem = xmlRoot.FirstChild
                Do Until xmlItem Is Nothing
                    ' Elements not named formname are skipped one at a time. A formname consumes
                    ' its value sibling inside the branch, and the shared advance below then moves
                    ' past that value.
                    If xmlItem.Name.ToString.ToLower = "formname" Then
                        If xmlItem.InnerText.ToString.ToLower = "ecmstartingfolder" Then
                            xmlItem = xmlItem.NextSibling
                            ' The starting folder may be given as a numeric id or as a folder
                            ' path, which GetFolderID resolves.
                            If EkFunctions.IsNumeric(xmlItem.InnerText) Then
                                oSearchRequest.FolderID = CInt(xmlItem.InnerText)
                            Else
                                oSearchRequest.FolderID = objContent.GetFolderID(xmlItem.InnerText)
                            End If
                        ElseIf xmlItem.InnerText.ToString.ToLower = "ecmrecursive" Then
                            xmlItem = xmlItem.NextSibling
                            oSearchRequest.Recursive = xmlItem.InnerText
                        ElseIf xmlItem.InnerText.ToString.ToLower = "ecmsearchtype" Then
                            xmlItem = xmlItem.NextSibling
                            oSearchRequest.SearchType = GetWebsearchType(xmlItem.InnerText)
                        ElseIf xmlItem.InnerText.ToString.ToLower = "ecmsearchtext" Then
                            xmlItem = xmlItem.NextSibling
                            ' Search text and basic keywords accumulate, each prefixed with a
                            ' space. Several entries of either kind are joined, and the leading
                            ' space is trimmed later.
                            oSearchRequest.SearchText = oSearchRequest.SearchText & " " & xmlItem.InnerText
                        ElseIf xmlItem.InnerText.ToString.ToLower = "ecmbasickeywords" Then
                            xmlItem = xmlItem.NextSibling
                            oSearchRequest.SearchText = oSearchRequest.SearchText & " " & xmlItem.InnerText
                        ElseIf xmlItem.InnerText.ToString.ToLower = "ecmallowfragments" Then
                            xmlItem = xmlItem.NextSibling
                            If xmlItem.InnerText.ToLower() = "on" Then
                                allowFragmentSearch = True
                            End If
                        Else
                            ' Any other field name is paired with its value and kept in collData;
                            ' entries with an empty name are dropped.
                            fieldName = ""
                            fieldValue = ""
                            fieldName = xmlItem.InnerText.ToString()
                            xmlItem = xmlItem.NextSibling
                            fieldValue = xmlItem.InnerText
                            If fieldName <> "" Then
                                collData.Add(fieldName, fieldValue)
                            End If
                        End If
                    End If
                    xmlItem = xmlItem.NextSibling
                Loop
                xmlRoot = xmlRoot.NextSibling
                xmlRoot = Nothing
                xmlItem = Nothing
            Else
                ' Populate the parameters based on the form
                If EkFunctions.IsContextValid() AndAlso (HttpContext.Current.Request.Form.Count = 0 OrElse HttpContext.Current.Request.Form.GetValues("ecmstartingfolder") Is Nothing) Then  ' if we don't have data, don't do any work.
                    Return ""
                Else
                    ' With no valid context, both branches are skipped and the search runs with
                    ' the request's default values.
                    If EkFunctions.IsContextValid() Then
                        If EkFunctions.IsNumeric(HttpContext.Current.Request.Form.GetValues("ecmstartingfolder")(0)) Then
                            oSearchRequest.FolderID = CInt(HttpContext.Current.Request.Form.GetValues("ecmstartingfolder")(0))
                        Else
                            oSearchRequest.FolderID = objContent.GetFolderID(HttpContext.Current.Request.Form.GetValues("ecmstartingfolder")(0))
                        End If
                        ' Each field is read with GetValues(...)(0). If one is absent, GetValues
                        ' returns Nothing and indexing it throws, and the Catch returns that
                        ' message as the output. The string value of ecmrecursive is converted to
                        ' Boolean on assignment.
                        oSearchRequest.Recursive = HttpContext.Current.Request.Form.GetValues("ecmrecursive")(0)
                        oSearchRequest.SearchType = GetSearchType(HttpContext.Current.Request.Form.GetValues("ecmsearchtype")(0))
                        oSearchRequest.SearchText = HttpContext.Current.Request.Form.GetValues("ecmsearchtext")(0).Trim()

                        ' Only the exact value "on" enables fragment search; any other value, or
                        ' none, disables it.
                        If HttpContext.Current.Request.Form("ecmallowfragments") = "on" Then
                            allowFragmentSearch = True
                        Else
                            allowFragmentSearch = False
                        End If
                    End If
                End If
            End If

            'Trim out empty spaces sent by client
            oSearchRequest.SearchText = Trim(oSearchRequest.SearchText)

            'If the search text does not contain a wildcard char(*) then append it to the end of the SearchText.
            If allowFragmentSearch AndAlso oSearchRequest.SearchText.IndexOf("*") = -1 Then
                oSearchRequest.SearchText += "*"
            End If

            ' Results come back ranked by relevance in one unpaged batch, limited to MaxNumber.
            ' Only HTML documents in the current content language are returned.
            oSearchRequest.EnablePaging = False
            oSearchRequest.OrderBy = SearchData.WebSearchOrder.Rank
            oSearchRequest.LanguageID = ContentLanguage
            oSearchRequest.SearchFor = SearchDocumentType.html

            sb = New System.Text.StringBuilder

            ' resultCount is passed by reference for the engine to fill; the loop below relies
            ' only on the returned array.
            arSearchResults = searchEngine.Search(oSearchRequest, HttpContext.Current, resultCount)

            If Not (arSearchResults Is Nothing) AndAlso arSearchResults.Length > 0 Then
                For i = 0 To arSearchResults.Length - 1
                    ' A result with a QuickLink uses it directly. Otherwise, a link is built whose
                    ' query string carries the search type and URL-encoded terms, with doubled
                    ' single quotes collapsed first. The separator is "&" if a "?" is already
                    ' present and "?" if not.
                    If arSearchResults(i).QuickLink <> "" Then
                        hrefstring = arSearchResults(i).QuickLink
                    Else
                        hrefstring = ""
                        If hrefstring.IndexOf("window.open") = -1 Then
                            If InStr(1, hrefstring, "?") > 0 Then
                                hrefstring = hrefstring & "&SearchType=" & oSearchRequest.SearchType & "&terms=" & HttpUtility.UrlEncode(oSearchRequest.SearchText.Replace("''", "'"))
                            Else
                                hrefstring = hrefstring & "?SearchType=" & oSearchRequest.SearchType & "&terms=" & HttpUtility.UrlEncode(oSearchRequest.SearchText.Replace("''", "'"))
                            End If
                        End If
                    End If

                    ' Each hit is an anchor styled with StyleInfo, followed by the modified date
                    ' in italics or a plain line break, then the summary if requested.
                    sb.Append("<a style=""" & StyleInfo & """ href=""" & hrefstring & """>" & arSearchResults(i).Title & "</a>")
                    If ShowDate Then
                        sb.Append("&nbsp;<i>(" & arSearchResults(i).DateModified & ")</i><br/>")
                    Else
                        sb.Append("<br>")
                    End If
                    If ShowSummary Then sb.Append(arSearchResults(i).Summary & "<br/>")
                Next
            Else
                ' Reached for both a null result array and an empty one.
                sb.Append(m_refMsg.GetMessage("The search resulted in zero matches"))
            End If
        Catch ex As Exception
            ' A new builder is created because the exception may have happened before sb was
            ' assigned on the line before the search.
            sb = New StringBuilder()
            sb.Append(ex.Message)
        Finally
            arSearchResults = Nothing
            oSearchRequest = Nothing
        End Try

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Renders a teaser list for a folder, or for one content item when ObjType is "content", as a
    ''' table of links with optional info and summaries. OrderBy is "field[,direction]",
    ''' OptionList's first entry is the link target window, and SummaryType selects the content
    ''' kind. Errors from loading, including a returned ErrorMessage, are turned into the returned
    ''' text.
    ''' </summary>
    Public Function ecmListSummary(ByVal Folder As String, ByVal Recursive As Boolean, ByVal ShowSummary As Boolean, ByVal StyleInfo As String, ByVal OrderBy As String, ByVal ShowInfo As String, ByVal MaxNumber As Integer, ByVal ObjType As String, ByVal OptionList As String, Optional ByVal SummaryType As String = "alltypes") As String
        Dim TeaserData As ApiSupport.TeaserResult
        Dim teaserArgs As Common.TeasersRequest
        Try
            InitEcm()
            Dim strHTML As New StringBuilder
            Dim tempStr As String
            Dim TempArr() As String
            Dim TargetStr As String
            teaserArgs = New Common.TeasersRequest()
            teaserArgs.Folder = Folder
            teaserArgs.Recursive = Recursive
            teaserArgs.MaxNumber = MaxNumber
            teaserArgs.PreviewMode = CmsPreview
            teaserArgs.RetrieveSummary = ShowSummary
            If (ObjType.ToLower() = "content") Then
                teaserArgs.ObjectType = EkEnumeration.TeasersObjects.Content
            Else
                teaserArgs.ObjectType = EkEnumeration.TeasersObjects.Folder
            End If
            ' Both sort settings start as None, so an unrecognised or empty OrderBy leaves the
            ' loader's own ordering in place.
            teaserArgs.OrderBy = EkEnumeration.TeasersOrderBy.None
            teaserArgs.OrderByDirection = EkEnumeration.OrderByDirection.None
            Dim ArrTmp() As String = OrderBy.Split(",")
            If ArrTmp.Length > 0 Then
                Select Case ArrTmp(0).ToLower()
                    Case "title"
                        teaserArgs.OrderBy = EkEnumeration.TeasersOrderBy.Title
                    Case "datecreated"
                        teaserArgs.OrderBy = EkEnumeration.TeasersOrderBy.Date
                    Case "datemodified"
                        teaserArgs.OrderBy = EkEnumeration.TeasersOrderBy.LastEdited
                    Case "authorfname"
                        teaserArgs.OrderBy = EkEnumeration.TeasersOrderBy.AuthorFName
                    Case "authorlname"
                        teaserArgs.OrderBy = EkEnumeration.TeasersOrderBy.AuthorLName
                End Select
                ' Only the ascending spellings change direction. For example, "title,asc" sorts by
                ' Title ascending, while "datemodified,desc" sets LastEdited and leaves the
                ' direction at None.
                If ArrTmp.Length > 1 Then
                    Select Case ArrTmp(1).ToLower()
                        Case "asc"
                            teaserArgs.OrderByDirection = EkEnumeration.OrderByDirection.Ascending
                        Case "1"
                            teaserArgs.OrderByDirection = EkEnumeration.OrderByDirection.Ascending
                        Case "ascending"
                            teaserArgs.OrderByDirection = EkEnumeration.OrderByDirection.Ascending
                    End Select
                End If
            End If
            tempStr = ""
            ' Split always yields at least one element, even for an empty string. An empty first
            ' entry therefore leaves tempStr empty and no target attribute is written. For
            ' example, "_blank,x" gives target='_blank'.
            TempArr = OptionList.Split(",")
            If UBound(TempArr) > -1 Then
                If Len(TempArr(0)) > 0 Then
                    tempStr = TempArr(0)
                Else
                    tempStr = ""
                End If
            End If

            Dim ourSummaryType As EkEnumeration.CMSContentType

            ' Matching is case-insensitive. "alltypes" (the default), "archived_content",
            ' "archived_forms", "forms" and "assets" map to their types, and anything else gives
            ' plain Content.
            If SummaryType.ToLower() = "alltypes" Then
                ourSummaryType = EkEnumeration.CMSContentType.All
            ElseIf SummaryType.ToLower() = "archived_content" Then
                ourSummaryType = EkEnumeration.CMSContentType.ArchivedContent
            ElseIf SummaryType.ToLower() = "archived_forms" Then
                ourSummaryType = EkEnumeration.CMSContentType.ArchivedForms
            ElseIf SummaryType.ToLower() = "forms" Then
                ourSummaryType = EkEnumeration.CMSContentType.LibraryForms
            ElseIf SummaryType.ToLower = "assets" Then
                ourSummaryType = EkEnumeration.CMSContentType.Assets
            Else
                ourSummaryType = EkEnumeration.CMSContentType.Content
            End If

            teaserArgs.ContentType = ourSummaryType
            TeaserData = LoadTeasers(teaserArgs, Nothing)

            ' A non-empty error from LoadTeasers is raised so the Catch below returns it as the
            ' output instead of a partial table.
            If TeaserData.ErrorMessage.Length > 0 Then Throw New Exception(TeaserData.ErrorMessage)
            If TeaserData.Item.Length > 0 Then
                strHTML.Append("<table border=""0"" cellspacing=""0"" cellpadding=""0"" width=""100%"">")
                For i As Integer = 0 To TeaserData.Item.Length - 1

                    'Asset content is linked through DownloadAsset.aspx since we know where the file is.
                    If (Common.EkConstants.IsAssetContentType(TeaserData.Item(i).ContentType, True)) Then
                        TargetStr = Me.ApplicationPath & "DownloadAsset.aspx?id=" & TeaserData.Item(i).Id

                        strHTML.Append("<tr><td>" & _
                               "<a style='" & StyleInfo & "' href=""" & TargetStr & """>" & TeaserData.Item(i).Title & "</a>")
                    Else
                        If TeaserData.Item(i).QuickLink <> "" Then
                            TargetStr = TeaserData.Item(i).QuickLink
                        Else
                            TargetStr = TeaserData.Item(i).TemplateLink
                        End If
                        If tempStr <> "" Then
                            strHTML.Append("<tr><td>" & _
                                           "<a style='" & StyleInfo & "' href='" & TargetStr & "' target='" & tempStr & "'>" & TeaserData.Item(i).Title & "</a>")
                        Else
                            strHTML.Append("<tr><td>" & _
                                           "<a style='" & StyleInfo & "' href='" & TargetStr & "'>" & TeaserData.Item(i).Title & "</a>")
                        End If
                    End If

                    ' ShowInfo adds one bracketed detail after the title. An unrecognised value
                    ' still writes empty "( )" brackets, while empty or "title" closes the cell
                    ' with nothing added.
                    If ShowInfo <> "" And ShowInfo <> "title" Then
                        strHTML.Append("&nbsp;<i>(")
                        Select Case ShowInfo.ToLower()
                            Case "datecreated"
                                strHTML.Append(TeaserData.Item(i).DisplayDateCreated)
                            Case "datemodified"
                                strHTML.Append(TeaserData.Item(i).DisplayDateModified)
                            Case "authorfname"
                                strHTML.Append(TeaserData.Item(i).LastEditorFname)
                            Case "authorlname"
                                strHTML.Append(TeaserData.Item(i).LastEditorLname)
                        End Select
                        strHTML.Append(")</i></td></tr>")
                    Else
                        strHTML.Append("</td></tr>")
                    End If
                    If ShowSummary Then
                        strHTML.Append("<tr><td>" & TeaserData.Item(i).Teaser & "</td></tr>")
                    End If
                    ' Each item is followed by a blank spacer row.
                    strHTML.Append("<tr><td>&nbsp;</td></tr>")
                Next
                strHTML.Append("</table>")
            ElseIf (Me.UserId > 0 And Me.SitePreview = 0) Then
                strHTML.Append("No Items")
            End If
            If (Me.UserId > 0 And Me.SitePreview = 0) Then
                ' The toolbar is held as Object, so its members are resolved at run time. The
                ' rendered list is placed between marker comments, and the toolbar's own Render
                ' result becomes the return value.
                Dim webMenu As Object
                webMenu = CreateToolbarObj()
                webMenu.MenuContent.Append("<!--Jallavik CMS Summary Block-->")
                webMenu.MenuContent.Append(strHTML.ToString())
                webMenu.MenuContent.Append("<!--/Jallavik CMS Summary Block-->")
                ' For content mode, Folder carries the content id and is passed as ObjectId. For
                ' folders, it is passed as a path, and the display type follows Recursive.
                If (ObjType.ToLower() = "content") Then
                    webMenu.DisplayType.DisplayType = webMenu.DisplayType.SingleSummary
                    webMenu.ObjectInformation.ObjectId = Folder
                Else
                    webMenu.ObjectInformation.ObjectPath = Folder
                    If (Recursive = True) Then
                        webMenu.DisplayType.DisplayType = webMenu.DisplayType.ListSummaryRecursive
                    Else
                        webMenu.DisplayType.DisplayType = webMenu.DisplayType.ListSummary
                    End If
                End If

                webMenu.ObjectInformation.ObjectLanguage = OriginalLanguageId()
                ecmListSummary = webMenu.Render()
            Else
                ecmListSummary = strHTML.ToString()
            End If
        Catch ex As Exception
            Dim strHTML As New StringBuilder
            strHTML.Append(ex.Message)
            ecmListSummary = strHTML.ToString()
        Finally
            TeaserData = Nothing
            teaserArgs = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Renders one content item by calling ecmListSummary in content mode. The integer id is passed
    ''' as the Folder string, with no ordering and MaxNumber 0. Spare1 serves as the option list, so
    ''' its first comma-separated entry becomes the link target window.
    ''' </summary>
    Public Function ecmSingleSummary(ByVal ContentID As Integer, ByVal ShowSummary As Boolean, _
                                     ByVal StyleInfo As String, ByVal ShowInfo As String, ByVal Spare1 As String) As String

        InitEcm()
        Dim strHtml As String
        strHtml = ecmListSummary(ContentID, False, ShowSummary, StyleInfo, "", ShowInfo, 0, "content", Spare1, "alltypes")
        Return strHtml
    End Function

#End Region

#End Region

End Class
