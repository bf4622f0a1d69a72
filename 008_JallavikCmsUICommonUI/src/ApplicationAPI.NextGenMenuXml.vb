' Builds page-facing output for the CMS. It produces menu XML from a menu collection, HTML
' drop-downs for redirect extensions and site languages, XSLT-rendered content blocks and page
' metadata requests parsed from a bracketed string, and it passes index searches straight through.
' GetNextGenMenuXML fetches a collection and hands it to p_MenuXML, which calls itself for
' submenus and uses p_ItemTarget to turn numeric targets into frame names; the text is then parsed
' into an XmlDocument. The language selector emits script blocks that depend on one another:
' LoadSiteLanguage calls BuildQueryString and reads its global replaceQueryString. Several methods
' catch exceptions and return the message in place of normal output, while IndexSearchResults lets
' them reach the caller.
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports Jallavik.Cms.Common
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.Search
Imports System.Web
Imports System.Text
Imports Jallavik.Cms
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.ContentAPI
Imports Jallavik.Utilities

Partial Public Class ApplicationAPI
    Inherits ApiSupport
    ''' <summary>
    ''' Returns the menu as XML, passing CmsPreview to the collection fetch so preview and published
    ''' menus can differ. The string from p_MenuXML has no wrapper element of its own, and LoadXml
    ''' needs exactly one root, so any text that fails to parse ends in the catch block below.
    ''' </summary>
    Public Function GetNextGenMenuXML(ByVal MenuID As Integer) As XmlDocument
        Dim retXMLDoc As New XmlDocument
        Try
            ' Late-bound Object; p_MenuXML only needs it to be enumerable and to yield keyed
            ' items.
            Dim result As Object = EkContentRef.GetNextGenMenuColByID(MenuID, CmsPreview)
            Dim menuXML As String = p_MenuXML(result)
            retXMLDoc.LoadXml(menuXML)
        Catch ex As Exception
            ' Failure still yields a loadable document: one item element of type error whose title
            ' holds the message. SecurityElement.Escape turns quotes, ampersands and angle
            ' brackets into entities so the message cannot break the attribute.
            retXMLDoc.LoadXml("<item type=""error"" title=""" & System.Security.SecurityElement.Escape(ex.Message) & """ />")
        End Try
        Return retXMLDoc
    End Function

    ''' <summary>
    ''' Turns a menu collection into concatenated Item elements. Content titles and links are
    ''' escaped, other values are inserted as they are, and the text only has to parse later in LoadXml.
    ''' </summary>
    Private Function p_MenuXML(ByVal inCol As Object) As String
        ' Each element of inCol is read by string key, so it must support the default indexer as
        ' well as DoesKeyExist.
        Dim itemData As Object
        Dim retStr As String = ""
        ' itemTarget and itemLink are reassigned by every case before use, so no value from one
        ' item reaches the next; being locals, recursive calls get their own copies.
        Dim itemTarget As String = ""
        Dim itemLink As String = ""
        ' Elements without an ItemType key are skipped, and ItemType values outside the four cases
        ' below add nothing to the output.
        For Each itemData In inCol
            If EkFunctions.DoesKeyExist(itemData, "ItemType") Then
                Select Case CType(itemData("ItemType"), EkEnumeration.g_CMSMenuItemType)
                    Case EkEnumeration.g_CMSMenuItemType.content
                        ' Content links join SitePath and QuickLink, e.g. "/site/" and
                        ' "page.aspx?id=5&x=1" give "/site/page.aspx?id=5&x=1", which is escaped
                        ' below to "&amp;" so the ampersand parses.
                        itemLink = SitePath & itemData("QuickLink")
                        ' p_ItemTarget takes an Integer, so the stored value is converted on the
                        ' call; a non-numeric value throws and is caught in GetNextGenMenuXML.
                        itemTarget = p_ItemTarget(itemData("ItemTarget"))
                        retStr = retStr & "<Item><ItemType>content</ItemType><ItemID>" & itemData("ItemID") & "</ItemID><ItemTitle>" & System.Security.SecurityElement.Escape(CStr(itemData("ContentTitle"))) & "</ItemTitle>"
                        retStr = retStr & "<ItemImage>" & itemData("ItemImage") & "</ItemImage>"
                        retStr = retStr & "<ItemImageOverride>" & itemData("ImageOverride") & "</ItemImageOverride>"
                        retStr = retStr & "<ItemLink>" & System.Security.SecurityElement.Escape(itemLink) & "</ItemLink><ItemTarget>" & itemTarget & "</ItemTarget>"
                        retStr = retStr & "</Item>"
                    Case EkEnumeration.g_CMSMenuItemType.submenu
                        ' Submenus carry no link or target of their own, but the empty ItemLink
                        ' and ItemTarget keep their element shape the same as other item types.
                        itemLink = ""
                        itemTarget = ""
                        retStr = retStr & "<Item><ItemType>submenu</ItemType><ItemID>" & itemData("ItemID") & "</ItemID><ItemTitle>" & itemData("ContentTitle") & "</ItemTitle>"
                        retStr = retStr & "<ItemLink>" & itemLink & "</ItemLink><ItemTarget>" & itemTarget & "</ItemTarget>"
                        ' Menu metadata comes from the same submenu item; the nested Menu element
                        ' closes only after the recursive call has appended the child items.
                        retStr = retStr & "<Menu><ID>" & itemData("MenuID") & "</ID><Title>" & itemData("MenuName") & "</Title><Template>" & itemData("MenuTemplate") & "</Template>"
                        retStr = retStr & "<MenuImage>" & itemData("MenuImage") & "</MenuImage>"
                        retStr = retStr & "<MenuImageOverride>" & itemData("ImageOverride") & "</MenuImageOverride>"
                        ' Recursion passes the submenu item itself as the collection, so its
                        ' enumerated children become nested Item elements and nesting depth
                        ' follows the data.
                        retStr = retStr & p_MenuXML(itemData)
                        retStr = retStr & "</Menu>"
                        retStr = retStr & "</Item>"
                    Case EkEnumeration.g_CMSMenuItemType.link
                        itemLink = CType(itemData("ItemLink"), String)
                        If InStr(itemLink, "://") = 0 Then
                            itemLink = "http://" & itemLink
                        End If
                        itemTarget = p_ItemTarget(itemData("ItemTarget"))
                        retStr = retStr & "<Item><ItemType>link</ItemType><ItemID>" & itemData("ItemID") & "</ItemID><ItemTitle>" & itemData("ItemTitle") & "</ItemTitle>"
                        retStr = retStr & "<ItemImage>" & itemData("ItemImage") & "</ItemImage>"
                        retStr = retStr & "<ItemImageOverride>" & itemData("ImageOverride") & "</ItemImageOverride>"
                        retStr = retStr & "<ItemLink>" & itemLink & "</ItemLink><ItemTarget>" & itemTarget & "</ItemTarget>"
                        retStr = retStr & "</Item>"
                    Case EkEnumeration.g_CMSMenuItemType.library
                        ' Library links join SitePath with the library file name, and the title
                        ' comes from LibItemTitle rather than ContentTitle.
                        itemLink = SitePath & itemData("LibItemFileName")
                        itemTarget = p_ItemTarget(itemData("ItemTarget"))
                        retStr = retStr & "<Item><ItemType>library</ItemType><ItemID>" & itemData("ItemID") & "</ItemID><ItemTitle>" & itemData("LibItemTitle") & "</ItemTitle>"
                        retStr = retStr & "<ItemImage>" & itemData("ItemImage") & "</ItemImage>"
                        retStr = retStr & "<ItemImageOverride>" & itemData("ImageOverride") & "</ItemImageOverride>"
                        retStr = retStr & "<ItemLink>" & itemLink & "</ItemLink><ItemTarget>" & itemTarget & "</ItemTarget>"
                        retStr = retStr & "</Item>"
                End Select
            End If
        Next
        Return retStr
    End Function

    ''' <summary>
    ''' Maps stored target codes to HTML frame target names: 1 gives _blank, 2 _self, 3 _parent and
    ''' 4 _top. Any other value, including 0 and negatives, gives an empty string, which produces an
    ''' empty ItemTarget element.
    ''' </summary>
    Public Function p_ItemTarget(ByVal ItemTarget As Integer) As String
        Select Case ItemTarget
            Case 1
                Return "_blank"
            Case 2
                Return "_self"
            Case 3
                Return "_parent"
            Case 4
                Return "_top"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' This funtion takes parameter and return the html string for dropdown to be placed on the page that is redirecting
    ''' </summary>
    ''' <param name="DropDownName">This is the name of the dropdown.</param>
    ''' <param name="selectedExt">This is the current page's extension.</param>
    ''' <param name="CommaSeperateList">This is the string of comma seperated redirectable extensions </param>
    Public Function RenderHTML_RedirExtensionDD(ByVal DropDownName As String, ByVal selectedExt As String, ByVal CommaSeperateList As String) As String
        ' Output depends on whether the list contains a comma. "aspx,html" with selectedExt "html"
        ' gives a select with two options, and the second is marked selected; a single value gives
        ' plain text plus a hidden input.
        Dim RedirPages() As String = {""}
        Dim RedirPagesDD As String = ""
        If InStr(CommaSeperateList, ",") > 0 Then
            ' Split keeps the text around each value, so "aspx, html" yields the option " html",
            ' which would not equal a selectedExt of "html".
            RedirPages = Split(CommaSeperateList, ",")
            RedirPagesDD = RedirPagesDD & "<select name=""" & DropDownName & """ id=""" & DropDownName & """>"
            For Idx As Integer = 0 To UBound(RedirPages)
                Dim selected As String = ""
                If (RedirPages(Idx) = selectedExt) Then
                    ' A bare selected attribute is valid HTML; the extra spaces around it do not
                    ' matter.
                    selected = "selected"
                End If
                RedirPagesDD = RedirPagesDD & "<option value=""" & RedirPages(Idx) & """ " & selected & " >" & RedirPages(Idx) & "</option>"
            Next
            RedirPagesDD = RedirPagesDD & "</select>"
        Else
            ' With no comma the value is shown as text and also posted through a hidden input of
            ' the same name, so the form field exists either way; an empty list gives empty text
            ' and an empty value.
            RedirPagesDD = CommaSeperateList & "<input type=""hidden"" name=""" & DropDownName & """ value=""" & CommaSeperateList & """>"
        End If
        Return RedirPagesDD
    End Function

    ''' <summary>
    ''' This funtion takes parameter and return all available languages of the site in HTML select dropdown.
    ''' </summary>
    ''' <param name="FieldName">This is the name of the dropdown ID attribute and title attribute to be used as place holder in case dropdown has no values.</param>
    ''' <param name="LabelName">This is the label shown when no values in dropdown.</param>
    ''' <param name="SelectLanguage">This is the language id of the current selected language.</param>
    Public Function ecmShowSiteLanguage(Optional ByVal FieldName As String = "__selLang", Optional ByVal LabelName As String = "Language", Optional ByVal SelectLanguage As Integer = 0, Optional ByVal ReloadPage As Boolean = True) As String
        Dim retValue As New StringBuilder
        Dim SelectedLangID As Integer

        If EkFunctions.IsContextValid Then
            Dim query_string As String
            query_string = HttpContext.Current.Request.ServerVariables("query_string")
        End If

        ' This script is returned on every path, including when multilingual is off or an error
        ' occurs. It defines BuildQueryString and the global replaceQueryString, which
        ' LoadSiteLanguage below needs, and runs once when the page loads.
        Dim sJavaScript As New StringBuilder
        sJavaScript.Append("<script language=""javascript"" type=""text/javascript"">" & vbCrLf)
        sJavaScript.Append("//<![CDATA[" & vbCrLf)
        sJavaScript.Append("var replaceQueryString = """"" & vbCrLf)
        sJavaScript.Append("function BuildQueryString() {" & vbCrLf)
        sJavaScript.Append("    replaceQueryString = """"" & vbCrLf)
        sJavaScript.Append("    var search;" & vbCrLf)
        ' A URL without "?" splits into one part, so the length check leaves replaceQueryString
        ' empty.
        sJavaScript.Append("    try {search = location.href.split(""?"");} catch(err) {search='';} " & vbCrLf)
        sJavaScript.Append("    if (search.length > 1){ " & vbCrLf)
        sJavaScript.Append("        var vals=search[1].split(""&"");" & vbCrLf)
        sJavaScript.Append("        var request= new Array(); " & vbCrLf)
        sJavaScript.Append("        for (var i in vals) { " & vbCrLf)
        ' Plus signs become spaces before each pair is split on "=", and unescape then decodes
        ' both halves.
        sJavaScript.Append("            vals[i] = vals[i].replace(/\+/g, "" "").split(""=""); " & vbCrLf)
        ' Rebuilds the query without any langtype key, whatever its case, e.g.
        ' "?a=1&LangType=1033&b=x+y" becomes "a=1&b=x y"; decoded values are not re-encoded.
        sJavaScript.Append("            if (unescape(vals[i][0]).toLowerCase() != ""langtype"") { //we just ignore langtype." & vbCrLf)
        sJavaScript.Append("                if (replaceQueryString == """") { replaceQueryString = unescape(vals[i][0]) + ""="" + unescape(vals[i][1]) } " & vbCrLf)
        sJavaScript.Append("                else { replaceQueryString += ""&"" +  unescape(vals[i][0]) + ""="" + unescape(vals[i][1])}" & vbCrLf)
        sJavaScript.Append("            }" & vbCrLf)
        sJavaScript.Append("            request[unescape(vals[i][0])] =unescape(vals[i][1]); " & vbCrLf)
        sJavaScript.Append("        }" & vbCrLf)
        sJavaScript.Append("    }" & vbCrLf)
        sJavaScript.Append("}" & vbCrLf)
        sJavaScript.Append("BuildQueryString();" & vbCrLf)
        sJavaScript.Append("//]]>" & vbCrLf)
        sJavaScript.Append("</script>" & vbCrLf)

        Try
            ' Language precedence: an explicit SelectLanguage, then the SiteLanguage cookie, then
            ' DefaultContentLanguage whenever the earlier steps give 0.
            If SelectLanguage = 0 Then
                SelectedLangID = GetCookieValue("SiteLanguage")
            Else
                SelectedLangID = SelectLanguage
            End If
            If SelectedLangID = 0 Then
                SelectedLangID = DefaultContentLanguage
            End If

            ' Forces a double-underscore prefix, so "selLang" becomes "__selLang" and "__selLang"
            ' is left as it is.
            If FieldName.Substring(0, 2) <> "__" Then
                FieldName = "__" & FieldName
            End If
            Dim Col As LanguageDataSet.LanguageDataTable
            ' Only languages enabled on the site, in ascending ID order; the same table drives
            ' both loops below.
            Col = EkSiteRef.GetLanguages(LanguageDataSet.LanguageState.EnabledOnSite, LanguageDataSet.SortBy.LanguageID, LanguageDataSet.SortDirection.Asc)
            ' Unless multilingual is 1 and at least one language is enabled, retValue stays empty
            ' and only the helper script is returned.
            If EnableMultilingual = 1 AndAlso Col.Count > 0 Then
                Dim Row As LanguageDataSet.LanguageRow
                Dim H As Integer
                Dim SelOptions As String = String.Empty
                ' First pass only finds the local name of the selected language for the label
                ' title; if no row matches, the title is empty.
                For H = 0 To Col.Count - 1
                    Row = CType(Col(H), LanguageDataSet.LanguageRow)
                    If SelectedLangID = Row.LanguageID Then
                        SelOptions = Row.LocalName
                    End If
                Next
                retValue.Append("<label for=""" & FieldName & """ title=""" & SelOptions & """>" & LabelName & "</label><script language=""javascript"" type=""text/javascript"">" & vbCrLf)
                retValue.Append("//<![CDATA[" & vbCrLf)
                retValue.Append("function LoadSiteLanguage(obj) {" & vbCrLf)
                retValue.Append("  BuildQueryString();" & vbCrLf)
                retValue.Append("  if (replaceQueryString != """") { replaceQueryString = replaceQueryString + ""&"" } " & vbCrLf)
                retValue.Append("  var path = '';" & vbCrLf)
                retValue.Append("  try {path = location.pathname} catch(err) {} " & vbCrLf)
                ' Builds the new address as pathname, "?", the kept query, "&" if needed, then
                ' LangType. Path "/news.aspx" with kept query "a=1" and choice 2 gives
                ' "/news.aspx?a=1&LangType=2".
                retValue.Append("  path = path + ""?"" + replaceQueryString + ""LangType="" + obj.options[obj.selectedIndex].value;" & vbCrLf)
                ' A string argument to replace changes only the first "//" in the path.
                retValue.Append("  path = path.replace(""//"", ""/"");" & vbCrLf)
                retValue.Append("  document.location.href= path;" & vbCrLf)
                retValue.Append("}" & vbCrLf)
                retValue.Append("//]]>" & vbCrLf)
                retValue.Append("</script>" & vbCrLf)
                retValue.Append("<select id=""" & FieldName & """ name=""" & FieldName & """ title=""" & LabelName & """ ")
                retValue.Append(">" & vbCrLf)
                For H = 0 To Col.Count - 1
                    Row = CType(Col(H), LanguageDataSet.LanguageRow)
                    ' Option values are numeric language IDs, matching the SelectedLangID
                    ' comparison and the LangType value sent by LoadSiteLanguage.
                    retValue.Append("<option value=""" & Row.LanguageID & """")
                    If SelectedLangID = Row.LanguageID Then
                        retValue.Append(" selected=""selected""")
                    End If
                    retValue.Append(">" & Row.LocalName & "</option>" & vbCrLf)
                Next
                retValue.Append("</select>" & vbCrLf)

                ' Wires handlers so only a deliberate choice triggers a reload. The changed flag
                ' is set by a click, by Enter or Tab after the value moved, or by focus in one
                ' browser; Esc restores the value seen at focus, and other keys clear the flag so
                ' arrow-key browsing does not navigate.
                retValue.Append("<script type=""text/javascript"">" & vbCrLf)
                retValue.Append("//<![CDATA[" & vbCrLf)
                retValue.Append("  function initSelect(){" & vbCrLf)
                retValue.Append("      var theSelect = document.getElementById(""" & FieldName & """);" & vbCrLf)
                retValue.Append("      theSelect.changed = false;" & vbCrLf)
                retValue.Append("      theSelect.onfocus = selectFocused;" & vbCrLf)
                retValue.Append("      theSelect.onchange = selectChanged;" & vbCrLf)
                retValue.Append("      theSelect.onkeydown = selectKeyed;" & vbCrLf)
                retValue.Append("      theSelect.onclick = selectClicked;" & vbCrLf)
                retValue.Append("      return true;" & vbCrLf)
                retValue.Append("  }" & vbCrLf)
                retValue.Append("  function selectChanged(theElement){" & vbCrLf)
                retValue.Append("      var theSelect;" & vbCrLf)
                ' When called from selectKeyed the element is passed in; as an onchange handler
                ' the argument is the event, so this is used instead.
                retValue.Append("      if (theElement && theElement.value) {" & vbCrLf)
                retValue.Append("          theSelect = theElement;" & vbCrLf)
                retValue.Append("      } else {" & vbCrLf)
                retValue.Append("          theSelect = this;" & vbCrLf)
                retValue.Append("      }" & vbCrLf)
                retValue.Append("      if (!theSelect.changed) {" & vbCrLf)
                retValue.Append("          return false;" & vbCrLf)
                retValue.Append("      }" & vbCrLf)
                ' With ReloadPage false, selectChanged still runs but never navigates, so the
                ' choice stays in the form only.
                If (ReloadPage) Then
                    retValue.Append("      //change language here" & vbCrLf)
                    retValue.Append("      LoadSiteLanguage(theSelect);" & vbCrLf)
                End If
                retValue.Append("      return true;" & vbCrLf)
                retValue.Append("  }" & vbCrLf)
                retValue.Append("  function selectClicked(){" & vbCrLf)
                retValue.Append("      this.changed = true;" & vbCrLf)
                retValue.Append("  }" & vbCrLf)
                retValue.Append("  function selectFocused() {" & vbCrLf)
                ' For that browser, focus alone marks the select as changed, so its next change
                ' event reloads the page.
                retValue.Append("      if (parseInt(navigator.appVersion.indexOf('Safari')) > -1) {" & vbCrLf)
                retValue.Append("          this.changed = true;" & vbCrLf)
                retValue.Append("      } " & vbCrLf)
                retValue.Append("      this.initValue = this.value;" & vbCrLf)
                retValue.Append("      return true;" & vbCrLf)
                retValue.Append("  }" & vbCrLf)
                retValue.Append("  function selectKeyed(e){" & vbCrLf)
                retValue.Append("      var theEvent;" & vbCrLf)
                retValue.Append("      var keyCodeTab = ""9"";" & vbCrLf)
                retValue.Append("      var keyCodeEnter = ""13"";" & vbCrLf)
                retValue.Append("      var keyCodeEsc = ""27"";" & vbCrLf)

                retValue.Append("      if (e){" & vbCrLf)
                retValue.Append("          theEvent = e;" & vbCrLf)
                retValue.Append("      } else {" & vbCrLf)
                retValue.Append("          theEvent = event;" & vbCrLf)
                retValue.Append("      }" & vbCrLf)
                ' Key codes are held as strings; == compares them with the numeric keyCode after
                ' type conversion.
                retValue.Append("      if ((theEvent.keyCode == keyCodeEnter || theEvent.keyCode == keyCodeTab) && this.value != this.initValue){" & vbCrLf)
                retValue.Append("          this.changed = true;" & vbCrLf)
                retValue.Append("          selectChanged(this);" & vbCrLf)
                retValue.Append("      } else if (theEvent.keyCode == keyCodeEsc){" & vbCrLf)
                retValue.Append("          this.value = this.initValue;" & vbCrLf)
                retValue.Append("      } else {" & vbCrLf)
                retValue.Append("          this.changed = false;" & vbCrLf)
                retValue.Append("      }" & vbCrLf)
                retValue.Append("      return true;" & vbCrLf)
                retValue.Append("  }" & vbCrLf)
                ' Runs inline after the select has been written, so getElementById finds it;
                ' placing this script before the select would leave theSelect null.
                retValue.Append("  initSelect();" & vbCrLf)
                retValue.Append("//]]>" & vbCrLf)
                retValue.Append("</script>" & vbCrLf)
            End If
        Catch ex As Exception
            ' Partial markup is discarded and the message, tagged with the method name, is
            ' returned after the helper script.
            retValue = New StringBuilder
            retValue.Append(ex.Message & "[ApplicationApi->ecmShowSiteLanguage]")
        End Try
        Return (sJavaScript.ToString & vbCrLf & retValue.ToString)
    End Function
    ''' <summary>
    ''' Get FolderId From text FolderPath
    ''' </summary>
    ''' <param name="FolderPath">path of a folder.</param>
    ''' <returns>FolderId</returns>
    Public Function GetFolderIdFromPath(ByVal FolderPath As String) As Long
        ' Returns 0 when the lookup or the Int64 conversion throws, because the catch leaves ret
        ' at its default.
        Dim ret As Long
        Try
            ret = Convert.ToInt64(EkContentRef.GetFolderID(FolderPath))
        Catch ex As Exception

        End Try
        Return ret
    End Function


    ''' <summary>
    ''' Outputs the next gen frameworkcontent item using XSLT.
    ''' </summary>
    ''' <param name="item">Content item to output</param>
    ''' <param name="Xslt">XSLT to apply to the output</param>
    ''' <param name="Override">XSLT 1-5 to use. Otherwise uses the default XSLT
    ''' content item was configured to use.</param>
    Public Function ecmNextGenContentBlock(ByRef item As ContentBase, ByVal Xslt As String, ByVal Override As Integer) As String
        ' Renders a content item as HTML and picks which XSLT to apply when the caller passes
        ' none. Asset items skip highlighting, and for logged-in users they are wrapped with
        ' toolbar space.
        Dim retValue As New StringBuilder
        Dim html As String = ""
        Dim override_xslt As Boolean = False
        Dim UseDefaultTransform As Boolean
        Try
            InitEcm()
            UseDefaultTransform = True
            ' Slot selection happens only when the caller gives no XSLT. Override above 5 is reset
            ' to 0; 0 uses the item's DefaultXslt slot when it is set; 1 to 5 pick that slot; any
            ' other value, such as a negative, or a DefaultXslt above 5, falls back to Xslt1.
            If (Xslt.Length = 0) Then
                If (Override > 5) Then
                    Override = 0
                End If
                If (Override = 0) Then
                    If (item.DefaultXslt > 0) Then
                        Select Case (item.DefaultXslt)
                            Case 1
                                Xslt = item.Xslt1
                            Case 2
                                Xslt = item.Xslt2
                            Case 3
                                Xslt = item.Xslt3
                            Case 4
                                Xslt = item.Xslt4
                            Case 5
                                Xslt = item.Xslt5
                            Case Else
                                Xslt = item.Xslt1
                        End Select
                        override_xslt = True
                    End If
                Else
                    Select Case (Override)
                        Case 1
                            Xslt = item.Xslt1
                        Case 2
                            Xslt = item.Xslt2
                        Case 3
                            Xslt = item.Xslt3
                        Case 4
                            Xslt = item.Xslt4
                        Case 5
                            Xslt = item.Xslt5
                        Case Else
                            Xslt = item.Xslt1
                    End Select
                    override_xslt = True
                End If
            End If
            ' The default (package) transform is used only when no XSLT was found and Override is
            ' 0. With an empty Xslt and Override 3 but an empty Xslt3, Xslt stays "" with Override
            ' 3, so this is False and the plain-highlight branch runs.
            If ((Xslt.Length = 0) And (Override = 0)) Then
                UseDefaultTransform = True
            Else
                UseDefaultTransform = False
            End If
            ' The package display XSLT wins only under the default transform; asset items then
            ' keep their raw Html, and other items are transformed and then highlighted.
            If ((item.PackageDisplayXslt.Length > 0) And (UseDefaultTransform)) Then
                If ((item.ContentType = EkEnumeration.CMSContentType.Assets) Or EkConstants.IsAssetContentType(item.ContentType, True)) Then
                    html = item.Html
                Else
                    html = FindHighlight(XSLTransform(item.Html, item.PackageDisplayXslt, False, False, Nothing, False, True), Nothing)
                End If
            ElseIf (Xslt <> "") Then
                If ((item.ContentType = EkEnumeration.CMSContentType.Assets) Or EkConstants.IsAssetContentType(item.ContentType, True)) Then
                    html = XSLTransform(item.Html, Xslt, False, False, Nothing, False, override_xslt)
                Else
                    html = FindHighlight(XSLTransform(item.Html, Xslt, False, False, Nothing, False, override_xslt), Nothing)
                End If
            Else
                ' No XSLT at all: the stored Html is highlighted as it is.
                html = FindHighlight(item.Html, Nothing)
            End If
            ' A nonzero UserId means a logged-in user; only then is asset output passed through
            ' AddAssetSpaceForToolBar.
            If (((item.ContentType = EkEnumeration.CMSContentType.Assets) Or EkConstants.IsAssetContentType(item.ContentType, True)) And (RequestInformationRef.UserId <> 0)) Then
                retValue.Append(AddAssetSpaceForToolBar(html))
            Else
                retValue.Append(html)
            End If
        Catch ex As Exception
            ' Clearing Length drops any partial output so only the exception message is returned.
            retValue.Length = 0
            retValue.Append(ex.Message)
        Finally
        End Try
        Return (retValue.ToString)
    End Function

    ''' <summary>
    ''' Parses ItemList into a metadata request and returns GetPageMetadata's result, with any
    ''' failure reported through ErrorMessage rather than thrown.
    ''' </summary>
    Public Function LoadMetaData(ByVal ItemList As String) As PageMetadataItemsResult
        Dim uiData As New PageMetadataItemsResult()
        Try
            InitEcm()
            Dim mdRequestData As New Jallavik.Cms.Common.PageMDRequest
            mdRequestData.PreviewMode = CmsPreview

            ' expected items format : [id;customerfilter],[id;customerfilter],[id;customerfilter]
            If (Not (ItemList Is Nothing)) Then
                ' Splitting "[12;a,b],[34]" on "[" gives "", "12;a,b]," and "34]"; element 0, the
                ' text before the first bracket, is skipped by the loop.
                Dim items() As String = ItemList.Trim().Split("[")
                Dim i As Integer
                If (items.Length > 1) Then
                    ' The upper bound works out to items.Length - 2, one slot per bracket group;
                    ' the three parts above give two request items.
                    mdRequestData.Items = New PageMDRequestItem((items.Length - 2) + 1 - 1) {}
                    For i = 1 To items.Length - 1
                        mdRequestData.Items(i - 1) = New PageMDRequestItem()
                        ' "12;a,b]," loses its "]" and splits into "12" and "a,b,", so
                        ' ExclusionList becomes "a", "b" and an empty string; "34]" gives ID 34
                        ' with no exclusions.
                        Dim item() As String = items(i).Trim().Replace("]", "").Split(";")
                        ' A non-numeric ID makes the Long conversion throw, which the catch turns
                        ' into ErrorMessage.
                        mdRequestData.Items(i - 1).ID = CType(item(0), Long)
                        If (item.Length > 1) Then
                            mdRequestData.Items(i - 1).ExclusionList = item(1).Split(",")
                        End If
                    Next
                End If

                uiData = Me.GetPageMetadata(mdRequestData)

                ' An error reported by GetPageMetadata is rethrown so the single catch sets
                ' ErrorMessage; if GetPageMetadata itself throws, uiData is still the empty result
                ' created above.
                If (uiData.ErrorMessage <> "") Then
                    Throw New Exception(uiData.ErrorMessage)
                End If
            End If
        Catch ex As Exception
            uiData.ErrorMessage = ex.Message
        Finally
        End Try
        Return (uiData)
    End Function

    ''' <summary>
    ''' Runs an index search against the given search configuration.
    ''' </summary>
    ''' <param name="WeightedResults">True returns an ordered collection based on weight. False returns an ordered collection based on score.</param>
    ''' <param name="cSearch">Populated instance of Jallavik.Cms.Common.EkAdvanceSearchCol. This includes all of the fields that affect the outcome of the search</param>
    ''' <param name="XmlConfigID">Index Search is conducted against this collection.</param>
    ''' <param name="folderID">folder index.</param>
    ''' <param name="recursive">recursive Y/N.</param>
    ''' <param name="ShowSummary">include/exclude summary in display.</param>
    ''' <param name="orderby">Determines order of returned items by date, score or title.</param>
    ''' <param name="order">ascending or descending.</param>
    ''' <param name="label_NoResults">Message shown when no items are found.</param>
    ''' <param name="label_hit">For fuzzy search, displays indicator next to asterisk: "*"</param>
    ''' <returns>An array of Jallavik.Cms.Common.IndexSearchItems.</returns>
    Public Function IndexSearchResults(ByVal XmlConfigID As Long, ByVal WeightedResults As Boolean, ByVal folderID As Long, ByVal recursive As Boolean, ByVal ShowSummary As Boolean, ByVal orderby As String, ByVal order As String, ByVal cSearch As EkAdvanceSearchCol, Optional ByVal label_NoResults As String = "<p>Your search did not match any documents.</p>", Optional ByVal label_hit As String = "* ") As IndexSearchItems()
        ' Passes every argument unchanged to the indexing reference; the catch rethrows, so
        ' exceptions reach the caller rather than being turned into text.
        Try
            Return (EkXmlIndexingRef.IndexSearchResults(XmlConfigID, WeightedResults, folderID, recursive, ShowSummary, orderby, order, cSearch, label_NoResults, label_hit))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

End Class
