Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports Jallavik.Cms.Common

''' <summary>
''' ApplicationAPI members that its own files call and none of them defines: the border rule, the
''' search term highlighting, the content block, the collection displays that ecmCollection names
''' and the form script overloads of the form block that takes a form id.
''' </summary>
Partial Public Class ApplicationAPI
    Inherits ApiSupport

    ''' <summary>
    ''' True when the editing borders and toolbars are drawn: a signed-in user, outside site
    ''' preview, who has the borders on (the TellaraToolbar setting, SetShowBorders).
    ''' </summary>
    Protected Function GenerateBorder() As Boolean
        Return UserId > 0 AndAlso SitePreview = 0 AndAlso RequestInformationRef.ShowBorders
    End Function

    ''' <summary>
    ''' The HTML with each search term marked by a span of class "searchHighlight", in text only:
    ''' never inside a tag, a character reference, a script or a style. The terms are the
    ''' parameters' "terms" and "SearchType" (what the search result links carry), else the
    ''' request's query string; with none the HTML is returned as it is. The exact phrase type
    ''' ("exactphrase" or 2) marks the whole phrase, the others each word.
    ''' </summary>
    Protected Function FindHighlight(ByVal Html As String, ByVal SearchHighlightParams As Collection) As String
        Dim terms As String = ""
        Dim searchType As String = ""
        If SearchHighlightParams IsNot Nothing Then
            terms = Convert.ToString(EkFunctions.GetSafeValue(SearchHighlightParams, "terms", ""))
            searchType = Convert.ToString(EkFunctions.GetSafeValue(SearchHighlightParams, "SearchType", ""))
        ElseIf EkFunctions.IsContextValid() Then
            terms = Convert.ToString(HttpContext.Current.Request.QueryString("terms"))
            searchType = Convert.ToString(HttpContext.Current.Request.QueryString("SearchType"))
        End If
        terms = terms.Replace("""", " ").Replace("*", " ").Trim()
        If String.IsNullOrEmpty(Html) OrElse terms.Length = 0 Then
            Return Html
        End If

        Dim words As IEnumerable(Of String)
        If LCase(searchType) = "exactphrase" OrElse searchType = "2" Then
            words = {Regex.Replace(terms, "\s+", " ")}
        Else
            words = terms.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries).Distinct(StringComparer.OrdinalIgnoreCase).OrderByDescending(Function(w) w.Length)
        End If
        Dim pattern As New Regex("(?<!&#?\w*)(" & String.Join("|", words.Select(Function(w) Regex.Escape(w).Replace("\ ", "\s+"))) & ")", RegexOptions.IgnoreCase)

        Dim result As New StringBuilder
        Dim rawText As String = Nothing
        For Each part As String In Regex.Split(Html, "(<[^>]*>)")
            If part.StartsWith("<") Then
                Dim element As Match = Regex.Match(part, "^<(/?)(script|style)\b", RegexOptions.IgnoreCase)
                If element.Success Then
                    rawText = If(element.Groups(1).Value = "/", Nothing, element.Groups(2).Value)
                End If
                result.Append(part)
            ElseIf rawText Is Nothing Then
                result.Append(pattern.Replace(part, "<span class=""searchHighlight"">$1</span>"))
            Else
                result.Append(part)
            End If
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' An asset's output with room above it for the toolbar that a signed-in user's page draws
    ''' over the content.
    ''' </summary>
    Protected Function AddAssetSpaceForToolBar(ByVal Html As String) As String
        Return "<div style=""padding-top:24px;"">" & Html & "</div>"
    End Function

    ''' <summary>
    ''' A content block: the content's HTML through the XSLT named (Xslt), else its stylesheet
    ''' Override (1 to 5), else its default stylesheet, else its design package; assets as they
    ''' are. Search terms are highlighted, and a signed-in user outside site preview gets the
    ''' block in the toolbar. A failure gives its message.
    ''' </summary>
    Public Function ecmContentBlockEx(ByVal ContentId As Long, ByVal Xslt As String, ByVal Override As Integer, ByVal SearchHighlightParams As Collection) As String
        Try
            InitEcm()
            Dim result As ShowContentResult = ShowContent(ContentId, CmsPreview)
            If result.ErrorMessage.Length > 0 Then
                Throw New Exception(result.ErrorMessage)
            End If
            Dim item As ShowContentBlock = result.Item
            If String.IsNullOrEmpty(Xslt) Then
                If Override < 1 OrElse Override > 5 Then
                    Override = item.DefaultXslt
                End If
                Xslt = Choose(If(Override < 1 OrElse Override > 5, 6, Override), item.Xslt1, item.Xslt2, item.Xslt3, item.Xslt4, item.Xslt5, "")
            End If
            Dim html As String
            If EkConstants.IsAssetContentType(item.ContentType, True) Then
                html = item.Html
            ElseIf Not String.IsNullOrEmpty(Xslt) Then
                html = FindHighlight(XSLTransform(item.Html, Xslt, False, False, Nothing, False, True), SearchHighlightParams)
            ElseIf Not String.IsNullOrEmpty(item.PackageDisplayXslt) Then
                html = FindHighlight(XSLTransform(item.Html, item.PackageDisplayXslt, False, False, Nothing, False, True), SearchHighlightParams)
            Else
                html = FindHighlight(item.Html, SearchHighlightParams)
            End If

            If UserId > 0 AndAlso SitePreview = 0 Then
                Dim toolbar As Object = CreateToolbarObj()
                toolbar.MenuContent.Append("<!--Jallavik CMS Content Block-->")
                toolbar.MenuContent.Append(html)
                toolbar.MenuContent.Append("<!--/Jallavik CMS Content Block-->")
                toolbar.ObjectInformation.ObjectTitle = item.Title
                toolbar.ObjectInformation.FolderId = item.FolderID
                toolbar.ObjectInformation.ObjectType = item.ContentType
                toolbar.ObjectInformation.ObjectId = ContentId
                toolbar.ObjectInformation.ObjectLanguage = item.ContentLanguage
                toolbar.ObjectInformation.ObjectStatus = item.ContentStatus
                toolbar.DisplayType.DisplayType = toolbar.DisplayType.Content
                html = toolbar.Render()
            End If
            Return html
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

#Region "Collection displays (ecmCollection's DisplayFunction)"

    ''' <summary>Each item's title as a link to it, one a row.</summary>
    Public Function ecmNavigation(ByVal Items As CollectionItem()) As String
        Return CollectionTable(Items, False, False)
    End Function

    ''' <summary>Each item's title as a link to it, with its teaser below.</summary>
    Public Function ecmTeaser(ByVal Items As CollectionItem()) As String
        Return CollectionTable(Items, True, False)
    End Function

    ''' <summary>As ecmNavigation, each link opening the item in a pop-up window.</summary>
    Public Function ecmNavigationPop(ByVal Items As CollectionItem()) As String
        Return ecmGetPopupScript() & CollectionTable(Items, False, True)
    End Function

    ''' <summary>As ecmTeaser, each link opening the item in a pop-up window.</summary>
    Public Function ecmTeaserPop(ByVal Items As CollectionItem()) As String
        Return ecmGetPopupScript() & CollectionTable(Items, True, True)
    End Function

    ''' <summary>
    ''' The display a site writes for itself (ecmCollection's "yourCollectionDisplayFunction"):
    ''' as it ships, the items' titles as a list of links.
    ''' </summary>
    Public Function yourCollectionDisplayFunction(ByVal Items As CollectionItem()) As String
        Dim html As New StringBuilder("<ul>")
        For Each item As CollectionItem In Items
            html.Append("<li><a href=""" & HttpUtility.HtmlAttributeEncode(item.Links) & """>" & item.Title & "</a></li>")
        Next
        Return html.Append("</ul>").ToString()
    End Function

    Private Function CollectionTable(ByVal Items As CollectionItem(), ByVal ShowTeaser As Boolean, ByVal PopUp As Boolean) As String
        Dim html As New StringBuilder("<table border=""0"" cellspacing=""0"" cellpadding=""0"" width=""100%"">")
        For Each item As CollectionItem In Items
            Dim link As String = HttpUtility.HtmlAttributeEncode(item.Links)
            If PopUp Then
                html.Append("<tr><td><a href=""" & link & """ onclick=""ecmPopUpWindow('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(item.Links)) & "', 'Content', 790, 580, 1, 1, event);return false;"">" & item.Title & "</a></td></tr>")
            Else
                html.Append("<tr><td><a href=""" & link & """>" & item.Title & "</a></td></tr>")
            End If
            If ShowTeaser Then
                html.Append("<tr><td>" & item.Teaser & "</td></tr>")
            End If
        Next
        Return html.Append("</table>").ToString()
    End Function

#End Region

#Region "Form scripts of the form block by form id"

    ''' <summary>The form's opening (when the page has no form of its own) and its postback field.</summary>
    Private Function BuildPreScriptForForm(ByVal FormId As Long, ByVal FormTagReqd As Boolean) As String
        Dim content As New StringBuilder
        If FormTagReqd Then
            content.Append("<form id=""myform" & FormId & """ name=""myform" & FormId & """ action=""#""  onsubmit=""return EkFmValidate(this);"" method=""post"">" & vbCrLf)
        End If
        content.Append("<input type=""hidden"" id=""ApplicationAPI" & FormId & """ name=""ApplicationAPI" & FormId & """ value=""postback"" />" & vbCrLf)
        Return content.ToString()
    End Function

    Private Function BuildPostScriptForForm(ByVal FormId As Long, ByVal FormTagReqd As Boolean) As String
        Return If(FormTagReqd, "</form>", "")
    End Function

#End Region

End Class
