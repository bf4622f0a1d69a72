' Builds HTML fragments as strings for metadata fields on create/edit forms and on search forms.
' GetSelectListControl turns a packed, separator-delimited value into an editable multi-select
' list whose client handlers are tied together by a numeric suffix, and it keeps the packed value
' in a hidden field. WriteMetadataValue formats a stored value for display and switches the thread
' culture while it renders dates. WriteSearchProp emits one table row of search inputs whose field
' names depend on the moniker style and the data type. BoolToYesNo, WriteDefaultButton,
' WriteMetadataValue and WriteSearchProp rethrow any error as a plain Exception, with their method
' name put in front of the message.
Option Explicit On
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports System.Globalization
Imports System.Text
Imports System.Web
' Name: Customfields
'
' Description: Manage metadata
Partial Public Class CustomFields

#Region "Locals"
#End Region

#Region "Forms to Populate Metadate Properties during Create/Edit User-Controls"


    '*************************************************************************************
    '
    ' Summary
    '   Format the disaplay of a metadata field in a create/edit html form. 
    '(_AppPath)/Web_Service/utilityservices.asmx/getMetafieldControl in AjaxMetadataSelectList.js applies the same HTML to support an 
    '		Ajax call and result of the code below.
    '*************************************************************************************
    Public Shared Function GetSelectListControl(ByVal ControlCounter As Integer, ByVal PackedMetaValue As String, ByVal MetaSeperator As String) As String
        ' ControlCounter is added to every id and name so that several lists on one page stay
        ' apart. A counter of 3, for example, gives the select frm_text_metasel_3, the text box
        ' ItemText3, the buttons btnAdd3, btnChange3, btnRemove3 and btnDefault3, and the hidden
        ' field frm_text_3.
        Dim sb As New StringBuilder
        ' The packed value is HTML-decoded before it is split, so entities in the stored string
        ' become raw text, and each piece is encoded again when it is written. With separator ";"
        ' and the value "red;blue", the result is two options.
        Dim aMetadata As String() = HttpContext.Current.Server.HtmlDecode(PackedMetaValue).Split(MetaSeperator)
        Dim metadata As String
        ' Nothing ever sets this, so it adds an empty string to each option and no option is
        ' rendered pre-selected.
        Dim selected As String = ""
        sb.Append("<table width=""100%"" class=""jallavikTopSpace"">" & vbCrLf)
        ' The script tag is written inside every control this method builds, so each list carries
        ' its own include of the select-list script.
        sb.Append("     <script type=""text/javascript"" src=""" & m_siteRef.AppPath & "java/metadata_selectlist.js"" id=""JallavikMEtadatalistSelectJS""></script>" & vbCrLf)
        sb.Append("    <tr>" & vbCrLf)
        sb.Append("        <td>" & vbCrLf)
        sb.Append("            <table class=""Left"" class=""jallavikMetadataForm"">" & vbCrLf)
        sb.Append("		            <tr>" & vbCrLf)
        sb.Append("		                <td>" & vbCrLf)
        sb.Append("			                <label class=""label"">" & GetMessage("lbl text") & "</label>" & vbCrLf)
        sb.Append("			            </td>" & vbCrLf)
        sb.Append("			            <td>" & vbCrLf)
        sb.Append("		                    <input type=""text"" id=""ItemText" & ControlCounter & """ name=""ItemText" & ControlCounter & """ value="""" size=""30""/>" & vbCrLf)
        sb.Append("			            </td>" & vbCrLf)
        sb.Append("                     <td>" & vbCrLf)
        sb.Append("                         <a title=""" & m_refMsg.GetMessage("btn add personal tag") & """ style=""z-index:9999;"" class=""buttonAddTag"" href=""#"" id=""btnAdd" & ControlCounter & """ name=""btnAdd" & ControlCounter & """ value=" & GetMessage("btn add") & " onclick=""addItemToSelectList('frm_text_metasel_" & ControlCounter & "','ItemText" & ControlCounter & "','ItemText" & ControlCounter & "','" & ControlCounter & "');"">" & GetMessage("btn add personal tag") & "</a>" & vbCrLf)
        sb.Append("                     </td>" & vbCrLf)
        sb.Append("                 </tr>" & vbCrLf)
        sb.Append("             </table>" & vbCrLf)
        sb.Append("         </td>" & vbCrLf)
        sb.Append("     </tr>" & vbCrLf)
        sb.Append("     <tr style=""border: none;"">" & vbCrLf)
        sb.Append("         <td>" & vbCrLf)
        sb.Append("             <table class=""center"" class=""jallavikMetadataForm jallavikMetadataFormBumpDown"" width=""100%"">" & vbCrLf)
        sb.Append("                 <tr>" & vbCrLf)
        sb.Append("                     <td width=""100%"">" & vbCrLf)
        sb.Append("                         <table width=""100%"" >" & vbCrLf)
        sb.Append("                             <tr>" & vbCrLf)
        sb.Append("                                 <td width=""100%"">" & vbCrLf)
        ' The select id frm_text_metasel_N is the first argument to every list handler in this
        ' fragment, which is how the add, edit, remove, reorder and default actions find the same
        ' list.
        sb.Append("                                     <select class=""jallavikTopSpaceSmall"" onchange=""editSelectList('frm_text_metasel_" & ControlCounter & "','ItemText" & ControlCounter & "','" & ControlCounter & "','" & ControlCounter & "');"" name=""frm_text_metasel_" & ControlCounter & """" & vbCrLf)
        sb.Append("                                         id=""frm_text_metasel_" & ControlCounter & """ multiple=""true""  size=""5"" style=""width: 100%"">" & vbCrLf)
        For Each metadata In aMetadata
            ' Empty pieces are skipped, so a leading, trailing or doubled separator adds no blank
            ' option, and an empty packed value yields an empty list.
            If (metadata.Length > 0) Then
                ' The option value and its visible text are both encoded from the same decoded
                ' piece, so markup characters in a value show as text.
                sb.Append("										<option value=""" & HttpContext.Current.Server.HtmlEncode(metadata) & """ " & selected & ">" & vbCrLf)
                sb.Append("											" & HttpContext.Current.Server.HtmlEncode(metadata) & vbCrLf)
                sb.Append("										</option>" & vbCrLf)
            End If
        Next
        sb.Append("										</select>" & vbCrLf)
        sb.Append("									</td>" & vbCrLf)
        sb.Append("									<td align=""right"">" & vbCrLf)
        sb.Append("										<table class=""jallavikMetadataForm"">" & vbCrLf)
        sb.Append("											<tr>" & vbCrLf)
        sb.Append("												<td>" & vbCrLf)
        ' The up and down arrows pass only the select id and the counter, so reordering works on
        ' whichever options the client script treats as chosen.
        sb.Append("													<a onclick=""moveItemUp('frm_text_metasel_" & ControlCounter & "','" & ControlCounter & "')"">" & vbCrLf)
        sb.Append("														<img src=""" & m_siteRef.AppPath & "Images/ui/icons/arrowHeadUp.png"" border=""0""/>" & vbCrLf)
        sb.Append("													</a>" & vbCrLf)
        sb.Append("												</td>" & vbCrLf)
        sb.Append("											</tr>" & vbCrLf)
        sb.Append("											<tr>" & vbCrLf)
        sb.Append("												<td>" & vbCrLf)
        sb.Append("													<a onclick=""moveItemDown('frm_text_metasel_" & ControlCounter & "','" & ControlCounter & "')"">" & vbCrLf)
        sb.Append("														<img src=""" & m_siteRef.AppPath & "Images/ui/icons/arrowHeadDown.png"" border=""0""/>" & vbCrLf)
        sb.Append("													</a>" & vbCrLf)
        sb.Append("												</td>" & vbCrLf)
        sb.Append("											</tr>" & vbCrLf)
        sb.Append("										</table>" & vbCrLf)
        sb.Append("									</td>" & vbCrLf)
        sb.Append("								</tr>" & vbCrLf)
        sb.Append("							</table>" & vbCrLf)
        sb.Append("						</td>" & vbCrLf)
        sb.Append("					</tr>" & vbCrLf)
        sb.Append("             </table>" & vbCrLf)
        sb.Append("				<ul class=""buttonWrapper ui-helper-clearfix floatLeft"">" & vbCrLf)
        sb.Append("                 <li class=""floatLeft"">" & vbCrLf)
        sb.Append("                     <a class=""button buttonLeft greenHover buttonEdit"" href=""#"" type=""button"" id=""btnChange" & ControlCounter & """ name=""btnChange" & ControlCounter & """ value=" & GetMessage("generic edit title") & " onclick=""updateItemToSelectList('frm_text_metasel_" & ControlCounter & "','ItemText" & ControlCounter & "','ItemText" & ControlCounter & "','" & ControlCounter & "');"">" & vbCrLf)
        sb.Append("                         <span id=""spn_edit"">" & m_refMsg.GetMessage("generic edit title") & "</span>" & vbCrLf)
        sb.Append("                     </a>" & vbCrLf)
        sb.Append("                 </li>" & vbCrLf) 'end edit button
        sb.Append("                 <li class=""floatLeft"">" & vbCrLf)
        sb.Append("                     <a class=""button buttonLeft redHover buttonRemove"" href=""#"" type=""button"" id=""btnRemove" & ControlCounter & """ name=""btnRemove" & ControlCounter & """ value=" & GetMessage("btn remove") & " onclick=""removeItemsFromSelectList('frm_text_metasel_" & ControlCounter & "','" & ControlCounter & "');"">" & vbCrLf)
        sb.Append("                         <span>" & m_refMsg.GetMessage("btn remove") & "</span>" & vbCrLf)
        sb.Append("                     </a>" & vbCrLf)
        sb.Append("                 </li>" & vbCrLf) 'end remove button
        sb.Append("                 <li class=""floatLeft"">" & vbCrLf)
        ' Besides the list id and counter, the default handler also receives a localized
        ' confirmation message as its third argument.
        sb.Append("                     <a class=""button buttonLeft blueHover buttonDefault"" href=""#"" type=""button"" id=""btnDefault" & ControlCounter & """ name=""btnDefault" & ControlCounter & """ value=" & GetMessage("lbl default") & " onclick=""SetSelectListDefault('frm_text_metasel_" & ControlCounter & "','" & ControlCounter & "','" & GetMessage("js: confirm restore default text") & "');"">" & vbCrLf)
        sb.Append("                         <span>" & m_refMsg.GetMessage("lbl default") & "</span>" & vbCrLf)
        sb.Append("                     </a>" & vbCrLf)
        sb.Append("                 </li>" & vbCrLf) 'end default button
        sb.Append("				</ul>" & vbCrLf)
        sb.Append("			</td>" & vbCrLf)
        sb.Append("		</tr>" & vbCrLf)
        sb.Append("</table>" & vbCrLf)
        ' The hidden frm_text_N holds the packed string as received, encoded once more for the
        ' attribute. The visible select is named frm_text_metasel_N, so the two post as separate
        ' form fields.
        sb.Append("<input type=""hidden"" name=""frm_text_" & ControlCounter & """ id=""frm_text_" & ControlCounter & """ value=""" & HttpContext.Current.Server.HtmlEncode(PackedMetaValue) & """ />" & vbCrLf)
        ' The result is returned through the function-name variable, not with a Return statement.
        GetSelectListControl = sb.ToString
        sb = Nothing
    End Function

    ''' <summary>
    ''' Returns the localized yes or no message text for the flag. A failed lookup is rethrown as a
    ''' new Exception that keeps only the message, so the original type and stack trace are lost.
    ''' </summary>
    Public Shared Function BoolToYesNo(ByVal bValue As Boolean) As String
        Try
            If (bValue = True) Then
                BoolToYesNo = GetMessage("generic Yes")
            Else
                BoolToYesNo = GetMessage("generic No")
            End If
        Catch ex As Exception
            Throw New Exception("[BoolToYesNo]" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a list item holding a default button that calls SetDefault with the given id.
    ''' Passing marginLeft True adds the extra buttonMetadataDefault class. For example,
    ''' WriteDefaultButton("f1", True) gives the class "button blueHover buttonInlineBlock
    ''' buttonDefault buttonMetadataDefault".
    ''' </summary>
    Public Shared Function WriteDefaultButton(ByVal id As String, Optional ByVal marginLeft As Boolean = False) As String
        Try
            Dim sb As New System.Text.StringBuilder
            Dim buttonClass As String = "button blueHover buttonInlineBlock buttonDefault"
            sb.Append("<li class=""floatLeft"">")
            If (marginLeft = True) Then
                buttonClass &= " buttonMetadataDefault"
            End If
            ' "return (false)" after SetDefault cancels the anchor's default action, so the "#"
            ' href is not followed.
            sb.Append("     <a href=""#"" class=""" & buttonClass & """ type=""button"" value=" & GetMessage("lbl default") & " onclick=""SetDefault('" & id & "');return (false);"" title=""" & GetMessage("alt default button text") & """ name=""ek_cf_default_btn"">" & vbCrLf)
            sb.Append("         <span>" & m_refMsg.GetMessage("lbl default") & "</span>" & vbCrLf)
            sb.Append("     </a>")
            sb.Append("</li>")
            WriteDefaultButton = sb.ToString
        Catch ex As Exception
            Throw New Exception("[WriteDefaultButton]" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both parameters are untyped, so comparisons and encoding here are late-bound. The "date"
    ''' type goes through the shared date selector. Every other type is simply HTML-encoded.
    ''' </summary>
    Public Shared Function WriteMetadataValue(ByVal DataType, ByVal Value) As String
        Try
            If ("date" = DataType) Then
                ' The current culture is cloned so it can be put back once the date is rendered.
                ' Between these two points, parsing runs under the site's default content
                ' language.
                Dim currentCulture As CultureInfo = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(m_siteRef.DefaultContentLanguage)

                ' The selector instance comes from the shared site reference, and its request
                ' language is set to the current content language before it renders.
                Dim cdt As Jallavik.Cms.EkDTSelector = m_siteRef.EkDTSelectorRef
                cdt.RequestInfo.ContentLanguage = GetContentLanguage()

                ' A value equal to Nothing clears the selector's target date instead of trying to
                ' parse it.
                If (Value = Nothing) Then
                    cdt.targetDate = Nothing
                Else
                    ' The success flag from TryParse is ignored. If the text does not parse, the
                    ' target date receives the result TryParse gives on failure,
                    ' DateTime.MinValue, and that is what gets displayed.
                    DateTime.TryParse(Value, Threading.Thread.CurrentThread.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, cdt.targetDate)
                End If
                ' The data type string "date" is passed as both name arguments, and the display
                ' text the selector returns replaces Value.
                Value = cdt.displayCultureDate(False, DataType, DataType)
                Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            Else ' Not a date object, so just return the value with HTML encode.
                ' Values of any other type are HTML-encoded, which makes the output fit for direct
                ' insertion into markup.
                Value = System.Web.HttpUtility.HtmlEncode(Value)
            End If

            WriteMetadataValue = Value
        Catch ex As Exception
            Throw New Exception("[WriteMetadataValue]" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds one search-form row: a caption cell, then an input cell chosen by data type. With
    ''' MonikerStyle 0, a text field named "color" gets the hidden colorLogic set to Equals and an
    ''' input named color, and a date field gets colorMin and colorMax. Any other style uses
    ''' color_CompareType, color_MetaDataLowValue and color_MetaDataHighValue.
    ''' </summary>
    Public Shared Function WriteSearchProp(ByVal MonikerStyle As String, ByVal DataType As String, ByVal Caption As String, ByVal Name As String, ByVal Items As Collection, _
                        ByVal AlignCaption As String, ByVal szBeginFontInfo As String, ByVal szEndFontInfo As String)

        Dim sb As New Text.StringBuilder
        Dim NumericDataType As Boolean = False
        Dim TypeField As Object
        Dim LogicField As Object
        Dim LowValueField As Object
        Dim HighValueField As Object
        Dim Item As Object
        Dim Value As Object
        Dim szDisplayText As Object
        Dim itemHtml As Object

        Try
            TypeField = Name & "_DataType"
            ' CDbl requires MonikerStyle to be numeric text. A non-numeric value throws here, and
            ' the catch block wraps that error.
            If (0 = CDbl(MonikerStyle)) Then
                LogicField = Name & "Logic"
                If ("date" = DataType) Then
                    LowValueField = Name & "Min"
                    HighValueField = Name & "Max"
                Else ' no low & high values
                    LowValueField = Name
                    HighValueField = ""
                End If
            Else
                LogicField = Name & "_CompareType"
                LowValueField = Name & "_MetaDataLowValue"
                HighValueField = Name & "_MetaDataHighValue"
            End If

            sb.Append(vbCrLf & "<tr>")
            ' The label's "for" targets LogicField. The caption is HTML-encoded, but the alignment
            ' and font strings are inserted exactly as passed.
            sb.Append("<td nowrap=""nowrap"" class=""label""><p align=""" & AlignCaption & """>" & szBeginFontInfo & "&#160;<label for=""" & LogicField & """>" & HttpUtility.HtmlEncode(Caption) & ":</label>&#160;" & szEndFontInfo)
            ' Styles 1 and 2 also post the data type in a hidden field. A name starting with
            ' ecmCustom_ adds a property-name field: "ecmCustom_color" gives the name
            ' dmsinfo_color_PropertyName with the id ecmCustom_color_PropertyName.
            If (2 = CDbl(MonikerStyle) Or 1 = CDbl(MonikerStyle)) Then
                sb.Append("<input type=""hidden"" name=""" & TypeField & """ id=""" & TypeField & """ value=""" & HttpUtility.HtmlEncode(DataType) & """ />")
                If (Name.StartsWith("ecmCustom_")) Then
                    sb.Append("<input type=""hidden"" name=""dmsinfo_" & Name.Replace("ecmCustom_", "") & "_PropertyName"" id=""" & Name & "_PropertyName"" value=""" & HttpUtility.HtmlEncode(Caption) & """ />")
                End If
            End If
            sb.Append("</p></td>")

            ' The seven numeric types only set a flag here. Their cell is appended after the
            ' Select block, so all of them share one template. Unrecognized types get an empty
            ' cell.
            Select Case DataType
                Case "text"
                    ' Text search is a fixed Equals comparison on a single input named by
                    ' LowValueField.
                    sb.Append("<td nowrap=""nowrap""><input type=""hidden"" name=""" & LogicField & """ value=""Equals"">")
                    sb.Append("<input size=""40"" maxlength=""255"" name=""" & LowValueField & """ id=""" & LowValueField & """></td>")
                Case "number"
                    NumericDataType = True
                Case "byte"
                    NumericDataType = True
                Case "double"
                    NumericDataType = True
                Case "float"
                    NumericDataType = True
                Case "integer"
                    NumericDataType = True
                Case "long"
                    NumericDataType = True
                Case "short"
                    NumericDataType = True
                Case "date"
                    ' A date search posts a range comparison and two date pickers. The shared
                    ' selector is reset to no date with form name "0" before each render, and each
                    ' picker's span id is its field name plus "_span".
                    sb.Append("<td nowrap=""nowrap""><input type=""hidden"" name=""" & LogicField & """ value=""lessThanOrGreaterThanEquals"">")
                    Dim SelectorDate As EkDTSelector = m_siteRef.EkDTSelectorRef
                    SelectorDate.formName = "0"
                    SelectorDate.targetDate = Nothing
                    sb.Append(GetMessage("res_isrch_dbtween") & "&#160;" & SelectorDate.displayCultureDate(True, LowValueField & "_span", CStr(LowValueField)))
                    sb.Append("&#160;<br /><br />" & GetMessage("lbl and") & "&#160;&#160;&#160;&#160;&#160&#160&#160;" & SelectorDate.displayCultureDate(True, HighValueField & "_span", CStr(HighValueField)))
                    sb.Append("</td>")
                Case "select", "select1", "boolean"
                    ' The select is named LogicField, not LowValueField, so the chosen option
                    ' posts under the logic field's name.
                    sb.Append("<td nowrap=""nowrap""><select style=""width:150px;"" name=""" & LogicField & """ id=""" & LogicField & """>")
                    For Each Item In Items
                        Value = CStr(Item("Value"))
                        ' Each item is read by the keys "Value", "Caption" and "Selected". An
                        ' empty caption falls back to the value, for example Caption "" with Value
                        ' "x" shows x, and an item where both are empty is skipped.
                        szDisplayText = CStr(Item("Caption"))
                        If (Len(szDisplayText) = 0) Then
                            szDisplayText = Value
                        End If
                        If (Len(szDisplayText) > 0) Then
                            itemHtml = "<option"
                            itemHtml = itemHtml & " value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(Value) & """"
                            ' A missing or non-Boolean "Selected" entry makes CType throw, and the
                            ' catch block wraps that error.
                            If CType(Item("Selected"), Boolean) Then
                                itemHtml &= " selected"
                            End If
                            itemHtml = itemHtml & ">" & System.Web.HttpContext.Current.Server.HtmlEncode(CStr(szDisplayText)) & "</option>"
                            sb.Append(itemHtml)
                        End If
                    Next
                    sb.Append("</select></td>")
                Case Else
                    sb.Append("<td>&#160;</td>")
            End Select
            ' Numeric types get a range comparison with low and high inputs, right-aligned for
            ' numbers.
            If (NumericDataType) Then
                sb.Append("<td nowrap=""nowrap""><input type=""hidden"" name=""" & LogicField & """ value=""lessThanOrGreaterThanEquals"">")
                sb.Append("between&#160;<input ")
                sb.Append("size=""10"" name=""" & LowValueField & """ id=""" & LowValueField & """ style=""text-align:right;"" />&#160;and&#160;<input ")
                sb.Append("size=""10"" name=""" & HighValueField & """ id=""" & HighValueField & """ style=""text-align:right;"" /></td>")
            End If
            sb.Append("</tr>")
            WriteSearchProp = sb.ToString
        Catch ex As Exception
            ' Errors are rethrown with a path-style prefix and only the original message, not the
            ' original exception.
            Throw New Exception("[code/CustomFields->WriteSearchProp] : " & ex.Message)
        End Try
    End Function

#End Region
End Class
