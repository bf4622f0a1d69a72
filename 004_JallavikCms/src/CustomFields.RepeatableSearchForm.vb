' Builds the HTML for a site search form and returns it in a StringBuilder. It shows either a
' basic keyword panel or an advanced panel, chosen by the request's ShowSearchableProperties flag.
' The one shared function reads all its display options from the SearchAssetDispayRequest. It
' first writes hidden inputs and an inline script that set client-side flags, then appends the
' visible table rows. Localized labels come from the shared message reference m_refMsg, which is
' filled on first use; content types, asset types and custom search properties come from the
' content API held by m_siteRef. WriteSearchColumns, WriteSectionSeparator and WriteSearchProp
' supply the repeated row fragments, and any exception is rethrown with the function's location
' prefixed to its message.
Imports System.Text
Imports System.Web
Imports Jallavik.Cms.Common

Partial Public Class CustomFields


#Region " Overloaded: ecmSearchRepeatableForm(2) (full inherit) "


#Region " (Complete) ecmSearchRepeatableForm(2)"

    ''' <summary>
    ''' Builds the whole form in one pass: it copies the request options into locals, works out
    ''' which groups may be searched, writes hidden fields and client flags, then writes either the
    ''' basic or the advanced table. The result is wrapped in an optional font tag and a div. The
    ''' caller receives the builder itself, so it can keep appending before calling ToString.
    ''' </summary>
    Public Shared Function ecmSearchAllAssets(ByVal sadReq As SearchAssetDispayRequest) As StringBuilder
        ' Every failure below, from the content API, the message lookups or late-bound member
        ' access, is caught at the end and replaced by a plain Exception that carries only the
        ' message text.
        Try
            Dim sReturnHTML As New StringBuilder
            ' m_refMsg is Shared, so once a throwaway CommonApi has filled it, every later call in
            ' the process reuses the same message reference for the label lookups below.
            If m_refMsg Is Nothing Then ' make sure we have reference to Msg object
                Dim apiAsset As New CommonApi
                m_refMsg = apiAsset.EkMsgRef
                apiAsset = Nothing
            End If

            ' This single flag picks the panel that is rendered. It also sets the posted
            ' ecmsearchmode value ("advanced" or "basic") and the client variable
            ' g_AdvancedGroupSelected.
            Dim showAdvancedSearchPanel As Boolean = sadReq.ShowSearchableProperties
            Dim strStartingFolder As String = sadReq.StartingFolder
            Dim recursive As Boolean = sadReq.Recursive
            Dim szTargetPage As String = sadReq.TargetPage
            Dim szButtonImageSrc As String = sadReq.ButtonImageSrc
            Dim szButtonText As String = sadReq.ButtonText
            Dim szFontName As String = sadReq.FontFace
            Dim szFontColor As String = sadReq.FontColor
            Dim szFontsize As String = sadReq.FontSize
            ' Held at zero, so the branch further down always takes the content type list from the
            ' request's CmsTypes rather than querying GetCmsTypes.
            Dim nSPbindingForWizard As Integer = 0
            Dim szCMSTypes As String = sadReq.CmsTypes
            Dim dynamicIncludeAssetTypes As Boolean = sadReq.DynamicIncludeAssetTypes
            Dim szAssetType As String = sadReq.AssetTypes
            Dim formMode As Integer = sadReq.FormMode
            Dim customSearchId As Long = sadReq.CustomSearchId
            Dim bIncludeFile As Boolean = sadReq.IncludeFile
            Dim strSearchInstance As String = sadReq.SearchInstance
            Dim iSearchTextBoxSize As Integer = sadReq.TextBoxSize
            Dim iSearchTextBoxMaxChars As Integer = sadReq.TextBoxMaxChars
            Dim strSearchHeaderText As String = sadReq.SearchHeaderText

            'basic search config
            Dim isSearchFormSearchable As Object = Len(szTargetPage) > 0
            ' Fixed to "checkbox", which makes the Select Case in the advanced panel render the
            ' checkbox document type selectors.
            Dim dynamicIncludeDocTypeSelTypes As Object = "checkbox"
            ' This flag, the shared flag below and the form flag above are all True exactly when
            ' TargetPage is non-empty. Len returns 0 for Nothing, so a missing TargetPage turns
            ' all three off. For example, TargetPage "results.aspx" gives Len 12, which is greater
            ' than 0, so all three are True.
            Dim isKeywordGroupSearchable As Object = Len(szTargetPage) > 0
            Dim isSharedSearchable As Object = Len(szTargetPage) > 0

            'advanced search config
            Dim isContentSearchable As Object = isSharedSearchable
            ' Assigned only after the asset type list is built: True when that list ends up
            ' non-empty.
            Dim isAssetSearchable As Object
            ' Always True here, so the client variable g_enableFormReInitializing is written as
            ' true.
            Dim dynamicInsertFormReInitializing As Object = True

            Dim i As String = 1
            Dim previewGroupId As String
            ' The content API supplies the CMS type list, the asset super types and the custom
            ' search property definitions used further down.
            Dim ContentApi As Jallavik.Cms.Content.EkContent = m_siteRef.EkContentRef
            Dim MsgApi As EkMessageHelper = m_siteRef.EkMsgRef
            Dim objTypes As Object
            Dim szTypeList As Object
            Dim ct As Collection
            Dim startFont As Object
            Dim closeFont As Object
            startFont = ""
            closeFont = ""
            ' The font wrapper is built only from the options that were given. For example,
            ' FontName "Arial" and FontSize "2" with no color give "<font face='Arial' size='2'
            ' >". When all three are empty, both startFont and closeFont stay empty and nothing
            ' wraps the form.
            If szFontColor <> "" Or szFontsize <> "" Or szFontName <> "" Then
                startFont = "<font "
                If szFontName <> "" Then
                    startFont = startFont & "face='" & szFontName & "' "
                End If
                If szFontColor <> "" Then
                    startFont = startFont & "color='" & szFontColor & "' "
                End If
                If szFontsize <> "" Then
                    startFont = startFont & "size='" & szFontsize & "' "
                End If
                startFont = startFont & ">"
                closeFont = "</font>"
            End If
            sReturnHTML.Append(startFont)

            ' HttpContext.Current is read only when the context check passes. Otherwise the object
            ' type field is written with an empty value. The ObjectType query string value is
            ' attribute-encoded before it goes inside the quotes.
            If Jallavik.Cms.Common.EkFunctions.IsContextValid Then
                'show doc type code
                sReturnHTML.Append("<input type=""hidden"" name=""frm_object_type"" value=""" & HttpUtility.HtmlAttributeEncode(System.Web.HttpContext.Current.Request.QueryString.Item("ObjectType")) & """ size=""30"" maxlength=""255"" ID=""frm_object_type"" />")
            Else
                sReturnHTML.Append("<input type=""hidden"" name=""frm_object_type"" value="""" size=""30"" maxlength=""255"" ID=""frm_object_type"" />")
            End If
            sReturnHTML.Append("<input type=""hidden"" name=""ecmsearchtext"" size=""30"" maxlength=""255"" />")
            ' The starting folder is written into the value attribute exactly as the request
            ' supplied it, so the posted ecmstartingfolder matches the request option.
            sReturnHTML.Append("<input type=""hidden"" name=""ecmstartingfolder"" id=""ecmstartingfolder"" value=""" & strStartingFolder & """ size=""30"" maxlength=""255"" />")
            ' Concatenating the Boolean yields the text "True" or "False" as the posted
            ' ecmrecursive value.
            sReturnHTML.Append("<input type=""hidden"" name=""ecmrecursive"" id=""ecmrecursive"" value=""" & recursive & """ size=""30"" maxlength=""255"" />")

            ' Both IIf branches are literals, so evaluating both is harmless. The form posts
            ' "advanced" when the advanced panel is shown and "basic" otherwise.
            sReturnHTML.Append("<input type=""hidden"" name=""ecmsearchmode"" id=""ecmsearchmode"" value=""" & IIf(showAdvancedSearchPanel, "advanced", "basic") & """ size=""30"" maxlength=""32"" />")
            ' The search instance name is passed through unchanged in ecmsearchinstance, with the
            ' same 32-character limit as the mode field.
            sReturnHTML.Append("<input type=""hidden"" name=""ecmsearchinstance"" id=""ecmsearchinstance"" value=""" & strSearchInstance & """ size=""30"" maxlength=""32"" />")

            szTypeList = ""
            ' The wizard branch would join the SystemName of each type collection returned by
            ' GetCmsTypes. Because the binding value is zero, the request's CmsTypes string is
            ' used as is.
            If nSPbindingForWizard <> 0 Then
                objTypes = ContentApi.GetCmsTypes()
                For Each ct In objTypes
                    ' The comma goes in front of every name except the first, because the list is
                    ' still empty then. For example, names A and B give "A", then "A,B".
                    szTypeList &= IIf(Len(szTypeList) > 0, ",", "")
                    szTypeList &= ct.Item("SystemName")
                Next ct
            Else
                szTypeList = szCMSTypes
            End If

            ' ecmContentTypes carries the content type list to the search target page.
            sReturnHTML.Append("<input type=""hidden"" name=""ecmContentTypes"" id=""ecmContentTypes"" value=""" & szTypeList & """ size=""30"" maxlength=""32"" />" & vbCrLf)

            ' The same variable is reused for the asset type list, so it is cleared first;
            ' otherwise the content types would be prefixed to the asset types.
            szTypeList = ""
            ' With dynamic asset types, the list is taken from the PluginType of each asset super
            ' type, skipping empty entries and the "*" wildcard. For example, the types "", "*",
            ' "x" and "y" produce "x,y". Without dynamic types, the request's AssetTypes string is
            ' used unchanged.
            If dynamicIncludeAssetTypes Then
                objTypes = ContentApi.GetAssetSuperTypes()
                ' objTypes is declared as Object, so length, indexing and PluginType are resolved
                ' late at run time. The Nothing and zero-length check keeps the loop from running
                ' on an empty or missing result.
                If objTypes IsNot Nothing AndAlso objTypes.length > 0 Then
                    Dim upperBound As Integer = objTypes.length - 1
                    For ii As Integer = 0 To upperBound
                        Dim assetSuperType As Object = objTypes(ii).PluginType
                        If (0 < Len(assetSuperType) And Not ("*" = assetSuperType)) Then
                            ' A non-zero Len converts to True, so a comma is added only once the
                            ' list already holds a type.
                            If Len(szTypeList) Then
                                szTypeList &= ","
                            End If
                            szTypeList &= assetSuperType
                        End If
                    Next
                End If
            Else
                szTypeList = szAssetType
            End If

            ' Asset search is enabled only when the resulting list has at least one type. This
            ' controls g_enableAssetConstraints and whether the Assets checkbox is drawn.
            isAssetSearchable = Len(szTypeList) > 0

            ' The script publishes four page-level flags that the client code reads.
            ' ReInitializeForm is scheduled through setTimeout rather than called inline, so it
            ' runs after this script block finishes and the inputs written after it are in the
            ' document.
            sReturnHTML.Append("<script type=""text/javascript"">" & vbCrLf)
            sReturnHTML.Append("// <!-- " & vbCrLf)
            sReturnHTML.Append("var g_AdvancedGroupSelected = " & IIf(showAdvancedSearchPanel, "true", "false") & " ; " & vbCrLf)
            sReturnHTML.Append("var g_enableCmsConstraints = " & IIf(isContentSearchable, "true", "false") & " ; " & vbCrLf)
            sReturnHTML.Append("var g_enableAssetConstraints = " & IIf(isAssetSearchable, "true", "false") & " ; " & vbCrLf)
            sReturnHTML.Append("var g_enableFormReInitializing = " & IIf(dynamicInsertFormReInitializing, "true", "false") & " ; " & vbCrLf)
            sReturnHTML.Append("setTimeout('ReInitializeForm()', 10); " & vbCrLf)
            sReturnHTML.Append("// -->")
            sReturnHTML.Append("</script>")

            ' ecmAssetTypes posts the asset list built above. ecmMimeTypes is always written empty
            ' here.
            sReturnHTML.Append("<input type=""hidden"" name=""ecmAssetTypes"" id=""ecmAssetTypes"" value=""" & szTypeList & """ size=""30"" maxlength=""32"" />" & vbCrLf)
            sReturnHTML.Append("<input type=""hidden"" name=""ecmMimeTypes"" id=""ecmMimeTypes"" value="""" size=""30"" maxlength=""32"" />" & vbCrLf)

            ' This div wraps both panels and is closed by the final append before the font close
            ' tag.
            sReturnHTML.Append("<div class=""Left"">" & vbCrLf)

            '
            '----- Show Basic search onlly if showAdvancedSearchPanel is selected as false in Studio---------------
            '
            If Not showAdvancedSearchPanel Then
                ' Only reached when the advanced panel is off, so the display expression always
                ' evaluates to "block" in this branch.
                sReturnHTML.Append("<table width=""100%"" id=""basic_group_panel"" name=""basic_group_panel"" class=""jallavikGrid"" style=""display:" & IIf(showAdvancedSearchPanel, "none", "block") & ";"">" & vbCrLf)
                sReturnHTML.Append("<tbody>" & vbCrLf)
                sReturnHTML.Append("<tr>" & vbCrLf)
                sReturnHTML.Append("<td width=""39%"" class=""label"">" & vbCrLf)
                sReturnHTML.Append("<p align=""right"">&#160;" & strSearchHeaderText & "&#160;</p>" & vbCrLf)
                sReturnHTML.Append("</td>" & vbCrLf)
                ' TextBoxSize goes straight into the size attribute. maxlength is added only for a
                ' positive TextBoxMaxChars, so 0 or a negative value leaves the box without a
                ' length limit.
                sReturnHTML.Append("<td width=""33%""><input size=""" & iSearchTextBoxSize & """ name=""ecmBasicKeywords"" ID=""ecmBasicKeywords"" ")
                If ((iSearchTextBoxMaxChars > 0)) Then
                    sReturnHTML.Append(" maxlength=""" & iSearchTextBoxMaxChars & """")
                End If
                sReturnHTML.Append(" />&nbsp;&nbsp;" & vbCrLf)
                ' An empty button text falls back to the "res_isrch_btn" message. The fallback is
                ' stored back into szButtonText, so the image button's name and title use it too.
                If (Len(szButtonText) = 0) Then
                    szButtonText = m_refMsg.GetMessage("res_isrch_btn")
                End If
                ' A non-empty image source renders an image button that uses the button text as
                ' its name and title. Otherwise a normal submit button named ecmsubmit shows the
                ' text as its value.
                If (Len(szButtonImageSrc) > 0) Then
                    sReturnHTML.Append("<input type=""image"" src=""" & szButtonImageSrc & """ name=""" & szButtonText & """ title=""" & szButtonText & """ border=""0"">" & vbCrLf)
                Else
                    sReturnHTML.Append("<input type=""Submit"" name=""ecmsubmit"" value=""" & szButtonText & """>" & vbCrLf)
                End If
                sReturnHTML.Append("</td>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("</tr>" & vbCrLf)

                sReturnHTML.Append("<tr>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                ' The search type radios share the name ecmsearchtype, and AND is preselected. The
                ' labels are looked up for the request's LangugeID. The advanced panel posts the
                ' same field from a select using upper-case EXACTPHRASE and CONTENTID, so the
                ' receiving page gets either spelling depending on the panel.
                sReturnHTML.Append("<td><input type=""radio"" name=""ecmsearchtype"" value=""AND"" checked=""true"">" & m_refMsg.GetMessageForLanguage("lbl all the words", sadReq.LangugeID) & "</td>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("</tr>" & vbCrLf)

                sReturnHTML.Append("<tr>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("<td><input type=""radio"" name=""ecmsearchtype"" value=""OR"">" & m_refMsg.GetMessageForLanguage("lbl any of the words", sadReq.LangugeID) & "</td>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("</tr>" & vbCrLf)

                sReturnHTML.Append("<tr>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("<td><input type=""radio"" name=""ecmsearchtype"" value=""ExactPhrase"">" & m_refMsg.GetMessageForLanguage("lbl exact phrase", sadReq.LangugeID) & "</td>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("</tr>" & vbCrLf)

                sReturnHTML.Append("<tr>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("<td><input type=""radio"" name=""ecmsearchtype"" value=""ContentId"">" & m_refMsg.GetMessageForLanguage("generic content id", sadReq.LangugeID) & "</td>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("</tr>" & vbCrLf)
                sReturnHTML.Append("<tr>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                ' ecmallowfragments is posted only when ticked, as with any HTML checkbox. The
                ' advanced panel uses the same field name, so both panels set the same option.
                sReturnHTML.Append("<td class=""label left"" style=""border-right: none;""><input type=""checkbox"" name=""ecmallowfragments"" />" & m_refMsg.GetMessageForLanguage("lbl match partial words", sadReq.LangugeID) & "</td>" & vbCrLf)
                sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                sReturnHTML.Append("</tr>" & vbCrLf)

                sReturnHTML.Append("<tr><td>&nbsp;</td><br /><td>&nbsp;</td><td>&nbsp;</td></tr>" & vbCrLf)
                ' The advanced search link is optional. It calls the client function
                ' showAdvancedGroupPanel(true) and cancels the link's navigation by returning
                ' false.
                If (sadReq.EnableAdvancedSearchLink) Then
                    sReturnHTML.Append("<tr>" & vbCrLf)
                    sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                    sReturnHTML.Append("<td class=""center"" colspan=""2"">" & vbCrLf)
                    sReturnHTML.Append("<a href=""#"" onclick=""showAdvancedGroupPanel(true);return false;"">Click&nbsp;for&nbsp;Advanced&nbsp;Search</a></td>" & vbCrLf)
                    sReturnHTML.Append("</tr>" & vbCrLf)
                    sReturnHTML.Append("<tr><td>&nbsp;</td><td>&nbsp;</td><td>&nbsp;</td></tr>" & vbCrLf)
                End If
                sReturnHTML.Append("</tbody>" & vbCrLf)
                sReturnHTML.Append("</table>" & vbCrLf)
            Else
                ' Only reached when the advanced panel is on, so the display expression always
                ' evaluates to "block" here.
                sReturnHTML.Append("<table width=""100%"" id=""advanced_group_panel"" name=""advanced_group_panel"" class=""jallavikMetadataForm"" style=""display:" & IIf(showAdvancedSearchPanel, "block", "none") & ";"">")
                sReturnHTML.Append("<tbody>" & vbCrLf)
                '-----------------------------------------------------------------------------------------
                '----- show the checkbox doc type selector group to select asset type and Content.-------
                '-----------------------------------------------------------------------------------------
                If (isSearchFormSearchable) Then
                    'Create drop down selector and search props tables placeholders, row:
                    sReturnHTML.Append("<tr><td>" & vbCrLf)
                    ' The document type selector group is drawn only when a target page was given,
                    ' because isSearchFormSearchable follows the TargetPage length.
                    sReturnHTML.Append("<table width=""100%"" id=""document_type_selector_group"" name=""document_type_selector_group"" class=""jallavikGrid"" >" & vbCrLf)
                    sReturnHTML.Append("<tbody>" & vbCrLf)
                    previewGroupId = dynamicIncludeDocTypeSelTypes.ToString
                    ' The selector style was fixed to "checkbox" above, so that case is the one
                    ' taken; Case Else writes nothing.
                    Select Case previewGroupId
                        Case "checkbox" ' enable buttons to choose Content or Assets:
                            sReturnHTML.Append("<tr><td>" & vbCrLf)
                            sReturnHTML.Append("<table width=""100%"" id=""checkbox_document_type_selectors"" name=""checkbox_document_type_selectors"" class=""jallavikGrid"" >" & vbCrLf)
                            sReturnHTML.Append("<tbody>")

                            ' WriteSearchColumns is appended before the selector rows, as in every
                            ' other group table in this panel.
                            sReturnHTML.Append(WriteSearchColumns())
                            sReturnHTML.Append("<tr>" & vbCrLf)
                            sReturnHTML.Append("<td style=""border-right: none;"">&#160;</td>" & vbCrLf)
                            sReturnHTML.Append("<td nowrap=""nowrap"">")
                            ' The content and forms checkboxes depend on the same flag and are
                            ' both checked at first. Each click is passed to the client function
                            ' CheckboxSelectorClicked with the clicked element.
                            If isContentSearchable Then
                                sReturnHTML.Append("<input type=""checkbox"" name=""ecmCheckboxDocTypeSelectorIncludeContent"" id=""ecmCheckboxDocTypeSelectorIncludeContent"" ")
                                sReturnHTML.Append("checked=""true"" onclick=""CheckboxSelectorClicked(this)""/><label for=""ecmCheckboxDocTypeSelectorIncludeContent"" class=""label"">" & m_refMsg.GetMessage("content button text") & "</label>&nbsp;")
                                sReturnHTML.Append("<input type=""checkbox"" name=""ecmCheckboxDocTypeSelectorIncludeForms"" id=""ecmCheckboxDocTypeSelectorIncludeForms"" ")
                                sReturnHTML.Append("checked=""true"" onclick=""CheckboxSelectorClicked(this)""/><label for=""ecmCheckboxDocTypeSelectorIncludeForms"" class=""label"">" & m_refMsg.GetMessage("forms button text") & "</label>&nbsp;")
                            End If
                            ' The Assets checkbox appears only when the asset type list built
                            ' earlier is non-empty.
                            If isAssetSearchable Then
                                sReturnHTML.Append("<input type=""checkbox"" name=""ecmCheckboxDocTypeSelectorIncludeAssets"" id=""ecmCheckboxDocTypeSelectorIncludeAssets"" ")
                                sReturnHTML.Append("checked=""true"" onclick=""CheckboxSelectorClicked(this);""/><label for=""ecmCheckboxDocTypeSelectorIncludeAssets"" class=""label"">" & m_refMsg.GetMessage("lbl assets") & "</label>")
                            End If
                            sReturnHTML.Append("</td></tr>")
                            ' The library and archived row is written only when at least one of
                            ' its two options is enabled, so no empty row is left behind.
                            If (sadReq.EnableShowLibrary Or sadReq.EnableShowArchived) Then
                                sReturnHTML.Append("<tr><td style=""border-right: none;"">&#160;</td><td nowrap=""nowrap"">&#160;&#160;&#160;" & vbCrLf)
                                If sadReq.EnableShowLibrary Then
                                    sReturnHTML.Append("&#160;&#160;&#160;" & vbCrLf)
                                    ' The posted name (ecmIncludeLibrary) differs from the element
                                    ' id (IncludeLibrary); the label's for attribute points at the
                                    ' id.
                                    sReturnHTML.Append("<input type=""checkbox"" name=""ecmIncludeLibrary"" id=""IncludeLibrary""/>")
                                    sReturnHTML.Append("<label for=""IncludeLibrary"" class=""label"">" & m_refMsg.GetMessage("library button text") & "</label>")
                                End If
                                If sadReq.EnableShowArchived Then
                                    sReturnHTML.Append("&#160;&#160;&#160;" & vbCrLf)
                                    sReturnHTML.Append("<input type=""checkbox"" name=""ecmIncludeArchived"" id=""IncludeArchived""/>")
                                    sReturnHTML.Append("<label for=""IncludeArchived"" class=""label"">" & m_refMsg.GetMessage("lbl include archived") & "</label>")
                                End If
                                sReturnHTML.Append("</td></tr>")
                            End If
                            sReturnHTML.Append("</tbody></table></td></tr>") ' End "checkbox_document_type_selectors" table
                        Case Else
                    End Select
                End If
                sReturnHTML.Append("</td></tr></tbody></table></td></tr>")  ' End "document_type_selector_group" table

                '----------------------------------------------------------------------------------------
                '----- Show the keyword group of advanced search section
                '----------------------------------------------------------------------------------------
                If (isKeywordGroupSearchable) Then
                    ' The keyword group repeats the basic panel's keyword inputs, but posts
                    ' ecmKeywords instead of ecmBasicKeywords, offers the search type as a
                    ' drop-down, and sets no size on the text box.
                    sReturnHTML.Append("<tr><td><table width=""100%"" id=""keyword_group"" name=""keyword_group"" class=""jallavikGrid"" >")
                    sReturnHTML.Append(WriteSearchColumns())
                    sReturnHTML.Append("<tbody>" & vbCrLf)
                    sReturnHTML.Append(vbCrLf & "<tr>")
                    sReturnHTML.Append("<td class=""label""><p align=""right"">&#160;<label for=""ecmKeywords"">" & strSearchHeaderText & "</label>&#160;</p></td>")
                    sReturnHTML.Append("<td nowrap=""nowrap"" class=""value""><input name=""ecmKeywords"" type=""text"" ID=""ecmKeywords"" ")
                    If ((iSearchTextBoxMaxChars > 0)) Then
                        sReturnHTML.Append(" maxlength=""" & iSearchTextBoxMaxChars & """")
                    End If
                    sReturnHTML.Append(" />&nbsp;&nbsp;" & vbCrLf)
                    ' Only one of the two panels runs per call, so this fallback is the first and
                    ' only place the default button text is set in the advanced branch.
                    If (Len(szButtonText) = 0) Then
                        szButtonText = m_refMsg.GetMessage("res_isrch_btn")
                    End If
                    If (Len(szButtonImageSrc) > 0) Then
                        sReturnHTML.Append("<input type=""image"" src=""" & szButtonImageSrc & """ name=""" & szButtonText & """ title=""" & szButtonText & """ border=""0"" />" & vbCrLf)
                    Else
                        sReturnHTML.Append("<input class=""button buttonInline blueHover buttonSearch"" type=""Submit"" name=""ecmsubmit"" value=""" & szButtonText & """/>" & vbCrLf)
                    End If
                    sReturnHTML.Append("</td>")
                    sReturnHTML.Append("</tr>")
                    sReturnHTML.Append("<tr>")
                    sReturnHTML.Append("<td>&nbsp;</td>")
                    ' The select reuses the name ecmsearchtype with AND selected by default, and
                    ' its labels come from the request's language like the basic radios.
                    sReturnHTML.Append("<td><select style=""width:205px;"" size=""1"" name=""ecmsearchtype"" ID=""ecmsearchtype"">" & vbCrLf)
                    sReturnHTML.Append("<option value=""AND"" selected=""selected"">" & m_refMsg.GetMessageForLanguage("lbl all the words", sadReq.LangugeID) & "</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""OR"">" & m_refMsg.GetMessageForLanguage("lbl any of the words", sadReq.LangugeID) & "</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""EXACTPHRASE"">" & m_refMsg.GetMessageForLanguage("lbl exact phrase", sadReq.LangugeID) & "</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""CONTENTID"">" & m_refMsg.GetMessageForLanguage("generic content id", sadReq.LangugeID) & "</option>" & vbCrLf)
                    sReturnHTML.Append("</select></td>")
                    sReturnHTML.Append("</tr>")

                    sReturnHTML.Append("<tr>")
                    sReturnHTML.Append("<td>&nbsp;</td>")
                    sReturnHTML.Append("<td class=""label left""  style=""border-right: none;""><input type=""checkbox"" name=""ecmallowfragments"" />" & m_refMsg.GetMessageForLanguage("lbl match partial words", sadReq.LangugeID) & "</td>" & vbCrLf)
                    sReturnHTML.Append("</tr>")
                    sReturnHTML.Append("</tbody>")
                    sReturnHTML.Append("</table>")
                    sReturnHTML.Append("</td></tr>")
                End If

                '----------------------------------------------------------------------------------------
                '----- show the shared group of advanced search section
                '----------------------------------------------------------------------------------------
                If (isSharedSearchable) Then
                    'Create search props table placeholders, row, and column:
                    sReturnHTML.Append("<tr><td>")
                    ' Each shared property row comes from WriteSearchProp with a first argument of
                    ' 0, a "text" or "date" type, a localized caption, the posted field name, no
                    ' item collection and right-aligned labels.
                    sReturnHTML.Append("<table width=""100%"" id=""shared_group"" name=""shared_group"" class=""jallavikGrid"" >")
                    sReturnHTML.Append(WriteSearchColumns())
                    sReturnHTML.Append("<tbody>" & vbCrLf)
                    sReturnHTML.Append(WriteSearchProp(0, "text", m_refMsg.GetMessage("generic title"), "ecmTitle", Nothing, "right", "", ""))
                    sReturnHTML.Append(WriteSearchProp(0, "text", m_refMsg.GetMessage("comments label"), "ecmComments", Nothing, "right", "", ""))
                    sReturnHTML.Append(WriteSearchProp(0, "date", m_refMsg.GetMessage("generic datecreated"), "ecmDateCreated", Nothing, "right", "", ""))
                    sReturnHTML.Append(WriteSearchProp(0, "date", m_refMsg.GetMessage("generic date modified"), "ecmDateModified", Nothing, "right", "", ""))
                    sReturnHTML.Append(WriteSearchProp(0, "text", m_refMsg.GetMessage("lbl editor lstname"), "ecmCMSLastEditorsLastName", Nothing, "right", "", ""))
                    sReturnHTML.Append("<tr>")
                    ' The status filter posts an empty value for any status, or one of the single
                    ' letters A, O, I, S, M, P, T or D. The first option's label is the "lbl
                    ' abbreviation for any of the words" message.
                    sReturnHTML.Append("<td class=""label""><p align=""right"">&#160;<label for=""ecmCMSStatus"">" & m_refMsg.GetMessage("lbl linkcheck status") & "</label>&#160;</p></td>")
                    sReturnHTML.Append("<td><select style=""width:150px;"" name=""ecmCMSStatus"" ID=""ecmCMSStatus"">")
                    sReturnHTML.Append("<option value="""" selected=""selected"">" & m_refMsg.GetMessage("lbl abbreviation for any of the words") & "</option>")
                    sReturnHTML.Append("<option value=""A"">A - " & m_refMsg.GetMessage("lbl approved") & "</option>")
                    sReturnHTML.Append("<option value=""O"">O - " & m_refMsg.GetMessage("status:checked out") & "</option>")
                    sReturnHTML.Append("<option value=""I"">I - " & m_refMsg.GetMessage("status:checked in") & "</option>")
                    sReturnHTML.Append("<option value=""S"">S - " & m_refMsg.GetMessage("lbl submitted") & "</option>")
                    sReturnHTML.Append("<option value=""M"">M - " & m_refMsg.GetMessage("lbl mark for delete") & "</option>")
                    sReturnHTML.Append("<option value=""P"">P - " & m_refMsg.GetMessage("lbl pending date") & "</option>")
                    sReturnHTML.Append("<option value=""T"">T - " & m_refMsg.GetMessage("lbl task assign") & "</option>")
                    sReturnHTML.Append("<option value=""D"">D - " & m_refMsg.GetMessage("lbl pending delete") & "</option>")
                    sReturnHTML.Append("</select></td>")
                    sReturnHTML.Append("</tr></tbody></table></td></tr>")
                End If

                '===
                '===Custom form group 
                '===
                'Defect      : Custom properties do not appear in Metadata URL Tags
                'Description: Custom inputs have been removed from the form, so when the search form is passed as qs parameter, no "custom_" parameters are mapped to form
                'Fix         : Retrived all Custom property definitions even though they were not assigned to current folder.
                'Date        : 06/04/2012
                Dim customPropDefColl As New Collection
                ' customPropDefs serves only as the loop variable; each definition in the returned
                ' collection is itself a Collection.
                Dim customPropDefs As New Collection
                ' The folder id is read from the query string only when the context is valid.
                ' Otherwise customPropDefColl stays the empty collection created above and the
                ' custom group is left out.
                If EkFunctions.IsContextValid Then
                    customPropDefColl = ContentApi.GetCustomSearchProperties(HttpContext.Current.Request.QueryString("folderid"), Nothing, True)
                End If

                ' The custom group table is written only when at least one property definition
                ' came back.
                If customPropDefColl.Count > 0 Then
                    sReturnHTML.Append("<tr><td>" & vbCrLf)
                    sReturnHTML.Append("<table width=""100%"" id=""custom_group"" class=""jallavikGrid"" >" & vbCrLf)
                    sReturnHTML.Append("<tbody>" & vbCrLf)

                    sReturnHTML.Append(WriteSearchColumns())
                    sReturnHTML.Append(WriteSectionSeparator())

                    'Process all the Custom Fields
                    For Each customPropDefs In customPropDefColl
                        ' Each definition's DataType, Caption and Items are passed to
                        ' WriteSearchProp with a first argument of 2, unlike the 0 used for the
                        ' shared fields. The posted field name is "ecmCustom_" plus the
                        ' definition's ID, so an ID of 12 gives "ecmCustom_12".
                        sReturnHTML.Append(WriteSearchProp(2, CStr(customPropDefs.Item("DataType")),
                                                            CStr(customPropDefs.Item("Caption")),
                                                            CStr("ecmCustom_" & customPropDefs.Item("ID")),
                                                            CType(customPropDefs.Item("Items"), Collection), "right", "", "") & vbCrLf)
                    Next
                    sReturnHTML.Append("</tbody></table></td></tr>")
                End If

                '----------------------------------------------------------------------------------------
                '----- show the Jallavik CMS group of advanced search section
                '----------------------------------------------------------------------------------------
                If (False And isContentSearchable) Then 'suppress this group of items, leaving logic/space intact in case it's ever needed.
                    'Create search props table placeholders, row, and column:
                    sReturnHTML.Append("<tr><td>" & vbCrLf)
                    sReturnHTML.Append("<table width=""100%"" id=""cms_group"" name=""cms_group"" class=""jallavikGrid"" >" & vbCrLf)
                    sReturnHTML.Append("<tbody>")
                    sReturnHTML.Append(WriteSearchColumns())
                    sReturnHTML.Append(WriteSectionSeparator())
                    sReturnHTML.Append(WriteSearchProp(0, "text", "Last Editor's Last Name", "ecmCMSLastEditorsLastName", Nothing, "right", "", ""))
                    sReturnHTML.Append(WriteSearchProp(0, "text", "Summary", "ecmCMSTeaser", Nothing, "right", "", ""))
                    sReturnHTML.Append("<tr>")
                    sReturnHTML.Append("<td class=""label""><p align=""right"">&#160;<label for=""ecmCMSStatus"">Status:</label>&#160;</p></td>" & vbCrLf)
                    sReturnHTML.Append("<td style=""border-top:1px solid #79B7E7;""><select style=""width:150px;"" name=""ecmCMSStatus"" ID=""ecmCMSStatus"">" & vbCrLf)
                    sReturnHTML.Append("<option value="""" selected=""selected"">Any</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""A"">A - Approved</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""O"">O - Checked Out</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""I"">I - CheckedIn</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""S"">S - Saved</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""M"">M - Marked</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""P"">P - Pending</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""T"">T - Submitted</option>" & vbCrLf)
                    sReturnHTML.Append("<option value=""D"">D - Delete</option>" & vbCrLf)
                    sReturnHTML.Append("</select></td>" & vbCrLf)
                    sReturnHTML.Append("</tr>" & vbCrLf)
                    sReturnHTML.Append("</tbody>" & vbCrLf)
                    sReturnHTML.Append("</table>" & vbCrLf)
                    sReturnHTML.Append("</td></tr>" & vbCrLf)
                End If

                ''----- End of multiple column form rows, header, keyword, share and cms
                If sadReq.EnableBasicSearchLink Then
                    ' The link back to basic search is optional. It calls
                    ' showAdvancedGroupPanel(false) on the client, and it sits inside its own
                    ' table with the standard columns and a separator row.
                    sReturnHTML.Append("<tr><td>" & vbCrLf)
                    sReturnHTML.Append("<table width=""100%"" id=""link_to_basic_search_group"" name=""link_to_basic_search_group"" class=""jallavikMetadataForm"" >" & vbCrLf)
                    sReturnHTML.Append("<tbody>" & vbCrLf)
                    sReturnHTML.Append(WriteSearchColumns() & vbCrLf)
                    sReturnHTML.Append(WriteSectionSeparator() & vbCrLf)
                    sReturnHTML.Append("<tr>" & vbCrLf)
                    sReturnHTML.Append("<td>&nbsp;</td>" & vbCrLf)
                    sReturnHTML.Append("<td>" & vbCrLf)
                    sReturnHTML.Append("<a href=""#"" onclick=""showAdvancedGroupPanel(false);return false;"">Click&nbsp;for&nbsp;Basic&nbsp;Search</a></td>" & vbCrLf)
                    sReturnHTML.Append("</tr>" & vbCrLf)
                    sReturnHTML.Append("<tr><td>&nbsp;</td><td>&nbsp;</td></tr>" & vbCrLf)
                    sReturnHTML.Append("</tbody>" & vbCrLf)
                    sReturnHTML.Append("</table>" & vbCrLf)
                    sReturnHTML.Append("</td></tr>" & vbCrLf)
                End If
            End If

            ' Closes the wrapper div that both panels are written inside.
            sReturnHTML.Append("</tbody></table></div>")
            ' Closes the font wrapper when one was opened; when no font options were given,
            ' closeFont is empty and nothing is added.
            sReturnHTML.Append(closeFont)
            ' The builder itself is returned rather than a string, so the caller decides when to
            ' call ToString.
            Return (sReturnHTML)
        Catch ex As Exception
            ' The message is prefixed with the function's location. The original exception is not
            ' attached as InnerException, so its type and stack trace do not reach the caller.
            Throw New Exception("[code/CustomFields->ecmSearchAllAssets] : " & ex.Message)
        End Try
    End Function

#End Region
#End Region



End Class
