Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Web.Caching
Imports System.Globalization
Imports System.Threading
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common.EkConstants


Partial Public Class CustomFields

#Region "Privs/Perms"

    ''' <summary>
    ''' Builds one HTML table row that edits a single metadata field and returns it in a
    ''' StringBuilder for the caller to place in a form. It first takes the field's settings either
    ''' from fixed values keyed by DataType (when bIsDefault is set) or from the ContentMetaData
    ''' item. It then picks the value to show: the stored Text when ty is "update", and DefaultText
    ''' otherwise. For an editable field it writes hidden inputs that identify the field on
    ''' post-back, then one control chosen by DataType, each followed by script that copies values
    ''' from a mediauploader form in the top window when one exists; fields that cannot be edited
    ''' are rendered read-only. Most control names are built from lValidCounter, so each field on a
    ''' page needs its own counter.
    ''' </summary>
    Public Shared Function WriteMetadataTypeForEditEx(ByVal bIsDefault As Boolean, ByVal cMetadataType As ContentMetaData, ByVal DataType As String, ByVal lValidCounter As Integer, ByVal ty As String, ByVal metaPermsObj As Hashtable, Optional ByVal showName As Boolean = True) As StringBuilder
        Try
            Dim result As New StringBuilder
            ' Holds the tag type of the field, or 100 in default mode; later tests compare it with
            ' 1 (short text), with 100 (whether to offer free-text entry) and pass it to
            ' IsEnhancedMetadataType.
            Dim metacounter As Integer = 0
            Dim metafield As String = ""
            Dim metafieldsel As String = ""
            Dim metaStyle As String = ""
            Dim metaEditable As Boolean = False
            Dim metaSelectOnly As Boolean = False
            Dim metaAllowMulti As Boolean = False
            Dim metaRequired As Boolean = False
            Dim metaTypeName As String = ""
            Dim metaTypeId As Long = 0
            Dim metaDefault As String = ""
            ' Starts as ";" so that the value is still defined when no metadata item is supplied.
            Dim metaSeparator As String = ";"
            Dim metaSelectableText As String = ""
            Dim metaValue As String = ""
            ' Set only for a non-default field whose type name is "description" in any case; it
            ' makes a tag-type-1 field render as a text area instead of the select-list control.
            Dim be_descriptor As Boolean = False
            ' Set when ty begins with "attribute"; it changes how the boolean checkbox reads
            ' "false" and sets the length limit of float inputs.
            Dim be_attribute As Boolean = False
            ' IndexOf returning 0 means ty starts with the prefix. The prefix is then removed, so
            ' "attributeupdate" becomes "update" and still passes the ty = "update" test further
            ' down.
            If ty.IndexOf("attribute") = 0 Then
                be_attribute = True
                ty = ty.Replace("attribute", "")
            End If
            ' Default mode names fields by DataType rather than by counter: for DataType "select"
            ' the field is "frm_metadefault_100_select" and the row gets id
            ' "idSearchPropStyle_select". Only select1, select and boolean are select-only here,
            ' and only select allows several values.
            If bIsDefault Then
                metacounter = 100
                metafield = "frm_metadefault_" & metacounter & "_" & DataType
                metaStyle = " id=""idSearchPropStyle_" & DataType & """"
                metaEditable = True
                metaSelectOnly = (("select1" = DataType) Or ("select" = DataType) Or ("boolean" = DataType))
                metaAllowMulti = ("select" = DataType)
                metaRequired = False
                metaTypeName = "Default"
            Else
                ' A normal field takes every flag from the metadata item, and its field name comes
                ' from the counter, so counter 3 gives "frm_text_3".
                metacounter = cMetadataType.TagType
                metafield = "frm_text_" & lValidCounter
                metaStyle = ""
                metaEditable = cMetadataType.Editable
                metaSelectOnly = cMetadataType.IsSelectableOnly
                metaAllowMulti = cMetadataType.AllowMulti
                metaRequired = cMetadataType.Required
                metaTypeName = cMetadataType.TypeName
                be_descriptor = ("description" = metaTypeName.ToLower())
            End If
            ' This check stands apart from the bIsDefault branch because in default mode no
            ' metadata item may be passed. In that case the type id stays 0, which later also
            ' suppresses the needed_validation input.
            If (cMetadataType Is Nothing) Then
                metaTypeId = 0
                metaDefault = ""
                metaSeparator = ";"
                metaSelectableText = ""
                metaValue = ""
            Else
                metaTypeId = cMetadataType.TypeId
                metaDefault = cMetadataType.DefaultText
                metaSeparator = cMetadataType.Separator
                metaSelectableText = cMetadataType.SelectableText
                ' ty has already lost any "attribute" prefix at this point. An update shows the
                ' saved text, and every other mode starts from the default text.
                If (ty = "update") Then
                    metaValue = cMetadataType.Text
                Else
                    metaValue = cMetadataType.DefaultText
                End If
            End If
            ' The companion control name has no underscore before the counter, so counter 3 gives
            ' "frm_text_sel3".
            metafieldsel = "frm_text_sel" & lValidCounter

            ' metaStyle is empty for normal fields, so only default-mode rows carry an id.
            result.Append("<tr " & metaStyle & ">" & vbCrLf)
            ' With showName False no label cell is written, and the row then has only the value
            ' cell.
            If True = showName Then
                result.Append("<td class=""label"">" & vbCrLf)
                ' A required field shows its label in red, followed by an asterisk inside the same
                ' span.
                If metaRequired Then
                    result.Append("<span style=""color:red"">" & vbCrLf)
                End If
                result.Append(metaTypeName & vbCrLf)
                If metaRequired Then
                    result.Append("*</span>" & vbCrLf)
                End If
                result.Append("</td>" & vbCrLf)
            End If
            ' Everything up to the matching Else writes editable controls; otherwise the value is
            ' only displayed.
            If metaEditable Then
                Dim metaValues() As String
                Dim metaSelectableValues() As String
                Dim metaOptionsCount As Integer
                Dim value As String
                result.Append("<td>" & vbCrLf)
                ' These hidden inputs are keyed by the counter even in default mode. CLng of a VB
                ' Boolean gives -1 for True and 0 for False, so the required flag posts as "-1" or
                ' "0".
                result.Append("<input type=""hidden"" name=""frm_meta_type_id_" & lValidCounter & """ id=""frm_meta_type_id_" & lValidCounter & """ value=""" & metaTypeId & """ />" & vbCrLf)
                result.Append("<input type=""hidden"" name=""frm_meta_required_" & lValidCounter & """ id=""frm_meta_required_" & lValidCounter & """ value=""" & CLng(metaRequired) & """ />" & vbCrLf)
                ' The default text is HTML-encoded into an input named after the field plus
                ' "default", for example "frm_text_3default".
                result.Append("<input type=""hidden"" name=""" & metafield & "default"" id=""" & metafield & "default"" value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(metaDefault) & """ />" & vbCrLf)
                result.Append("<input type=""hidden"" name=""MetaSeparator_" & lValidCounter & """ id=""MetaSeparator_" & lValidCounter & """ value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(metaSeparator) & """ />" & vbCrLf)
                result.Append("<input type=""hidden"" name=""MetaSelect_" & lValidCounter & """ id=""MetaSelect_" & lValidCounter & """ value=""0"" />" & vbCrLf)

                ' The choice list is decoded before it is split so that an entity's own semicolon
                ' is not taken as a separator. For example, "a&amp;b;c" decodes to "a&b;c" and
                ' splits into "a&b" and "c"; each piece is then encoded again for output as
                ' "a&amp;b" and "c".
                metaSelectableText = System.Web.HttpContext.Current.Server.HtmlDecode(metaSelectableText)
                metaSelectableValues = Split(metaSelectableText, metaSeparator)
                For metaItemsCount As Integer = 0 To (metaSelectableValues.Length - 1)
                    metaSelectableValues(metaItemsCount) = System.Web.HttpContext.Current.Server.HtmlEncode(metaSelectableValues(metaItemsCount))
                Next
                ' This equals the array length. VB's Split of an empty string returns one empty
                ' element, so an empty choice list counts as 1, not 0.
                Dim metaSelectableValuesCount As Integer = UBound(metaSelectableValues) - LBound(metaSelectableValues) + 1
                ' metaValue now holds decoded text and is split into the selected values. Every
                ' place that writes it back into HTML encodes it again.
                metaValue = System.Web.HttpContext.Current.Server.HtmlDecode(metaValue)
                metaValues = Split(metaValue, metaSeparator)

                ' A boolean is a checkbox paired with a hidden input that carries the chosen
                ' label, not a true/false value.
                If ("boolean" = DataType) Then
                    Dim out As String
                    Dim checkedvalue As String = ""
                    ' With fewer than two choices, which includes an empty list, the two labels
                    ' from BoolToYesNo are used, with False first and True second.
                    If (metaSelectableValuesCount < 2) Then
                        metaSelectableValues = Split(BoolToYesNo(False) & metaSeparator & BoolToYesNo(True), metaSeparator)
                        metaSelectableValuesCount = 2

                    End If
                    ' The box is unchecked when the value equals the first choice, is empty, or is
                    ' "false" in any case on an attribute field; any other value checks it. With
                    ' choices "No;Yes" and value "Yes", the hidden value becomes "Yes" and the box
                    ' is checked.
                    If ((metaSelectableValues(0) = metaValue) Or ("" = metaValue) Or (be_attribute AndAlso metaValue.ToLower() = "false")) Then
                        out = metaSelectableValues(0)
                        checkedvalue = ""
                    Else
                        out = metaSelectableValues(1)
                        checkedvalue = " checked"
                    End If
                    ' The hidden input under the field name is what posts back; the checkbox's
                    ' onclick calls booleanSelected with both labels to keep that input in step
                    ' with the box.
                    result.Append("<input type=""hidden"" name=""" & metafield & """ value=""" & out & """ />" & vbCrLf)
                    result.Append("<input type=""checkbox"" name=""" & metafieldsel & """ id=""" & metafieldsel & """ " & checkedvalue & " onclick=""booleanSelected(document.forms[0]." & metafieldsel & ",document.forms[0]." & metafield & ",'" & metaSelectableValues(0) & "','" & metaSelectableValues(1) & "');"" />" & vbCrLf)
                    ' Every script block of this kind is wrapped in try/catch, so a missing
                    ' mediauploader frame or form field does nothing instead of raising a script
                    ' error. This one copies the checked state and the hidden value from the
                    ' remote LibraryItem form.
                    result.Append("<script type=""text/javascript"">" & vbCrLf)
                    result.Append("<!--" & vbCrLf)
                    result.Append("try {" & vbCrLf)
                    result.Append("if(top.mediauploader)" & vbCrLf)
                    result.Append(" {" & vbCrLf)
                    result.Append("     var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                    result.Append("     var objForm = document.LibraryItem;" & vbCrLf)
                    result.Append("     if(objRemoteForm && objForm)" & vbCrLf)
                    result.Append("     {" & vbCrLf)
                    result.Append("         if(objRemoteForm." & metafieldsel & ".checked == false)" & vbCrLf)
                    result.Append("         {" & vbCrLf)
                    result.Append("             objForm." & metafieldsel & ".checked = false;" & vbTab & vbCrLf)
                    result.Append("         }" & vbCrLf)
                    result.Append("         else" & vbCrLf)
                    result.Append("         {" & vbCrLf)
                    result.Append("             objForm." & metafieldsel & ".checked = true;" & vbCrLf)
                    result.Append("         }" & vbCrLf)
                    result.Append("         objForm." & metafield & ".value = objRemoteForm." & metafield & ".value;" & vbCrLf)
                    result.Append("     }" & vbCrLf)
                    result.Append("}" & vbCrLf)
                    result.Append("}catch(e){}" & vbCrLf)
                    result.Append("// -->" & vbCrLf)
                    result.Append("</script>" & vbCrLf)
                ElseIf (metaSelectOnly) Then
                    'multi-select
                    If (metaAllowMulti) Then
                        ' The OptionTransfer object is named after the counter, such as opt3, and
                        ' links list1_3 (not included), list2_3 (included) and the myinput3 text
                        ' box. It is created here but only initialised after both lists are
                        ' written.
                        result.Append("<SCRIPT type='text/JavaScript'>" & vbCrLf)
                        result.Append("var opt" + lValidCounter.ToString() + " = new OptionTransfer(""list1_" & lValidCounter & """,""list2_" & lValidCounter & """,""myinput" & lValidCounter & """);" & vbCrLf)
                        result.Append("opt" & lValidCounter & ".setAutoSort(true);" & vbCrLf)
                        ' The client-side delimiter is the same separator the server used to split
                        ' the stored value.
                        result.Append("opt" & lValidCounter & ".setDelimiter(""" & metaSeparator & """);" & vbCrLf)
                        ' Each save call names a hidden input, written just below, where the
                        ' object records changes to the lists. The final right-hand list goes into
                        ' the field name itself, so it posts as the field's value.
                        result.Append("opt" & lValidCounter & ".saveRemovedLeftOptions(""removedLeft" & lValidCounter & """);" & vbCrLf)
                        result.Append("opt" & lValidCounter & ".saveRemovedRightOptions(""removedRight" & lValidCounter & """);" & vbCrLf)
                        result.Append("opt" & lValidCounter & ".saveAddedLeftOptions(""addedLeft" & lValidCounter & """);" & vbCrLf)
                        result.Append("opt" & lValidCounter & ".saveAddedRightOptions(""addedRight" & lValidCounter & """);" & vbCrLf)
                        result.Append("opt" & lValidCounter & ".saveNewLeftOptions(""newLeft" & lValidCounter & """);" & vbCrLf)
                        result.Append("opt" & lValidCounter & ".saveNewRightOptions(""" & metafield & """);" & vbCrLf)
                        result.Append("</SCRIPT>" & vbCrLf)
                        ' This hidden input has a fixed name, not one per counter; the later
                        ' scripts read it as objForm.delimiter.
                        result.Append("<input type=""hidden"" name=""delimiter"" value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(metaSeparator) & """/>" & vbCrLf)
                        result.Append("<input type=""hidden"" name=""autosort"" value=""Y""/>" & vbCrLf)
                        result.Append("<input type=""hidden"" name=""removedLeft" & lValidCounter & """ value=""""/>" & vbCrLf)
                        result.Append("<input type=""hidden"" name=""removedRight" & lValidCounter & """ value=""""/>" & vbCrLf)
                        result.Append("<input type=""hidden"" name=""addedLeft" & lValidCounter & """ value=""""/>" & vbCrLf)
                        result.Append("<input type=""hidden"" name=""addedRight" & lValidCounter & """ value=""""/>" & vbCrLf)
                        result.Append("<input type=""hidden"" name=""newLeft" & lValidCounter & """ value=""""/>" & vbCrLf)
                        ' The field's own hidden value starts empty and is filled by the
                        ' option-transfer object.
                        result.Append("<input type=""hidden"" name=""" & metafield & """ value=""""/>" & vbCrLf)
                        ' This script copies every tracking input and the field value from the
                        ' uploader form when that form is present.
                        result.Append("<SCRIPT type='text/JavaScript'>" & vbCrLf)
                        result.Append("try {" & vbCrLf)
                        result.Append(" if(top.mediauploader)" & vbCrLf)
                        result.Append(" {" & vbCrLf)
                        result.Append("     var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                        result.Append("     var objForm = document.LibraryItem;" & vbCrLf)
                        result.Append("     if(objRemoteForm && objForm)" & vbCrLf)
                        result.Append("     {" & vbCrLf)
                        result.Append("         objForm.removedLeft" & lValidCounter & ".value = objRemoteForm.removedLeft" & lValidCounter & ".value;" & vbCrLf)
                        result.Append("         objForm.removedRight" & lValidCounter & ".value = objRemoteForm.removedRight" & lValidCounter & ".value;" & vbCrLf)
                        result.Append("         objForm.addedLeft" & lValidCounter & ".value = objRemoteForm.addedLeft" & lValidCounter & ".value;" & vbCrLf)
                        result.Append("         objForm.addedRight" & lValidCounter & ".value = objRemoteForm.addedRight" & lValidCounter & ".value;" & vbCrLf)
                        result.Append("         objForm.newLeft" & lValidCounter & ".value = objRemoteForm.newLeft" & lValidCounter & ".value;" & vbCrLf)
                        result.Append("         objForm." & metafield & ".value = objRemoteForm." & metafield & ".value;" & vbCrLf)
                        result.Append("     }" & vbCrLf)
                        result.Append(" }" & vbCrLf)
                        result.Append("}catch(e){}" & vbCrLf)
                        result.Append("</SCRIPT>" & vbCrLf)

                        result.Append("<table border=""0"" width=""100%"">" & vbCrLf)
                        result.Append("<tbody>" & vbCrLf)
                        result.Append("<tr><td>" & GetMessage("lbl not included:") & "</td><td></td><td>" & GetMessage("lbl included:") & "</td></tr>" & vbCrLf)
                        result.Append("<tr>" & vbCrLf)
                        ' The left list holds only the choices that are not already among the
                        ' current values. Each choice is trimmed, CRLF is replaced by a space, and
                        ' blanks are skipped. The list carries the companion id, so metafieldsel
                        ' points here.
                        result.Append("<td width=""50%""><select ondblclick=""opt" & lValidCounter & ".transferRight()"" multiple size=""7"" name=""list1_" & lValidCounter & """ id=""" & metafieldsel & """ style=""width: 100%; Z-INDEX: 1;""> " & vbCrLf)
                        For metaOptionsCount = 0 To UBound(metaSelectableValues)
                            value = Trim(Replace(metaSelectableValues(metaOptionsCount), vbCrLf, " "))
                            If ("" <> value) Then
                                If (False = Testselection(metaValues, value)) Then
                                    result.Append("<option value=""" & value & """>" & value & "</option>" & vbCrLf)
                                End If
                            End If
                        Next
                        result.Append("</select>" & vbCrLf)
                        ' This script only acts when the copied newLeft and field values are both
                        ' non-empty. It overwrites left options by position, and then the second
                        ' loop reuses i, which equals the word count after the first loop, to
                        ' delete the remaining options. For example, 5 options and newLeft "a;b"
                        ' leave options a and b.
                        result.Append("<script type='text/JavaScript'>" & vbCrLf)
                        result.Append("try {")
                        result.Append("if(top.mediauploader)" & vbCrLf)
                        result.Append(" {" & vbCrLf)
                        result.Append("     var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                        result.Append("     var objForm = document.LibraryItem;" & vbCrLf)
                        result.Append("     if(objRemoteForm && objForm)" & vbCrLf)
                        result.Append("     {" & vbCrLf)
                        result.Append("         if(objForm.newLeft" & lValidCounter & ".value != """" && objForm." & metafield & ".value != """")" & vbCrLf)
                        result.Append("         {" & vbCrLf)
                        result.Append("             var wordArray = new Array;" & vbCrLf)
                        result.Append("             wordArray = objForm.newLeft" & lValidCounter & ".value.split(objForm.delimiter.value);" & vbCrLf)
                        result.Append("             var path = objForm.list1_" & lValidCounter & ".options;" & vbCrLf)
                        result.Append("             for(var i=0; i < wordArray.length; i++)" & vbCrLf)
                        result.Append("             {" & vbCrLf)
                        result.Append("                 path[i].value = wordArray[i];" & vbCrLf)
                        result.Append("                 path[i].text = wordArray[i];" & vbCrLf)
                        result.Append("             }" & vbCrLf)
                        result.Append("             for(var j=path.length-1; j >= i; j--)" & vbCrLf)
                        result.Append("             {" & vbCrLf)
                        result.Append("                 path[j]=null;" & vbCrLf)
                        result.Append("             }" & vbCrLf)
                        result.Append("     }" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}catch(e){}" & vbCrLf)
                        result.Append("</script>" & vbCrLf)
                        'Changes required to add new selectable types in UI -Start
                        If metacounter < 100 Then
                            result.Append("<table width=""100%"" class=""jallavikMetadataForm""><tr><td align=""right"" >" & GetMessage("lbl text") & "&#160;" & vbCrLf)
                            ' Changes required for ADA issues -Start
                            result.Append("<input name=""myinput" & lValidCounter & """ type=""text"" size=""15"" />" & vbCrLf)
                            'Changes required for ADA issues -End
                            result.Append("<a onClick=""opt" & lValidCounter & ".newinput()"" type=""button""  name=""newinput"" class=""button buttonEdit greenHover buttonInlineBlock"" />" & GetMessage("btn add") & "</a>" & vbCrLf)
                            result.Append("</td></tr></table>" & vbCrLf)
                        End If
                        result.Append("</td>" & vbCrLf)
                        'Changes required to add new selectable types in UI -End
                        result.Append("<td class=""moveMeta"">" & vbCrLf)
                        result.Append("<a class=""button buttonAdd"" href=""#"" title=""" & m_refMsg.GetMessage("generic add title") & """ onclick=""opt" & lValidCounter & ".transferRight()"" type=""button"" name=""right""></a>" & vbCrLf)
                        result.Append("<a class=""button buttonAddAll"" href=""#"" title=""" & m_refMsg.GetMessage("generic add all title") & """ onclick=""opt" & lValidCounter & ".setAutoSort(false);opt" & lValidCounter & ".transferAllRight()"" name=""right""></a>" & vbCrLf)
                        result.Append("<a class=""button buttonLeftRemove"" href=""#"" title=""" & m_refMsg.GetMessage("generic remove") & """ onclick=""opt" & lValidCounter & ".transferLeft()"" name=""left""></a>" & vbCrLf)
                        result.Append("<a class=""button buttonRemoveAll"" href=""#"" title=""" & m_refMsg.GetMessage("btn remove all") & """ onclick=""opt" & lValidCounter & ".setAutoSort(false);opt" & lValidCounter & ".transferAllLeft()"" name=""left""></a>" & vbCrLf)
                        result.Append("</td>" & vbCrLf)
                        ' The right list shows the current values, trimmed and encoded once, since
                        ' metaValues was decoded earlier. The values are not checked against the
                        ' choice list, so a stored value that is no longer a choice still appears
                        ' here.
                        result.Append("<td width=""50%"" valign=""top"" class=""Left""><select ondblclick=opt" & lValidCounter & ".transferLeft() multiple size=7 name=list2_" & lValidCounter & " style=""width:100%"">" & vbCrLf)
                        For metaOptionsCount = 0 To UBound(metaValues)
                            value = System.Web.HttpContext.Current.Server.HtmlEncode(Trim(metaValues(metaOptionsCount)))
                            If ("" <> value) Then
                                result.Append("<option value=""" & value & """>" & value & "</option>" & vbCrLf)
                            End If
                        Next
                        result.Append("</select>" & vbCrLf)
                        ' This script appends the uploader form's field values after the existing
                        ' right-hand options, starting at index path.length, under the same
                        ' non-empty condition as the left-list script.
                        result.Append("<script type='text/JavaScript'>" & vbCrLf)
                        result.Append("try {" & vbCrLf)
                        result.Append("if(top.mediauploader)" & vbCrLf)
                        result.Append("{" & vbCrLf)
                        result.Append("var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                        result.Append("var objForm = document.LibraryItem;" & vbCrLf)
                        result.Append("if(objRemoteForm && objForm)" & vbCrLf)
                        result.Append("{" & vbCrLf)
                        result.Append("if(objForm.newLeft" & lValidCounter & ".value != """" && objForm." & metafield & ".value != """")" & vbCrLf)
                        result.Append("{" & vbCrLf)
                        result.Append("var wordArray = new Array;" & vbCrLf)
                        result.Append("wordArray = objForm." & metafield & ".value.split(objForm.delimiter.value);" & vbCrLf)
                        result.Append("var path = objForm.list2_" & lValidCounter & ".options;" & vbCrLf)
                        result.Append("var j = path.length;" & vbCrLf)
                        result.Append("for(var i=0; i < wordArray.length; i++)" & vbCrLf)
                        result.Append("{" & vbCrLf)
                        result.Append("path[j + i]=new Option(wordArray[i]);" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}catch(e){}" & vbCrLf)
                        result.Append("</script>" & vbCrLf)
                        result.Append("</td>" & vbCrLf)
                        result.Append("</tr>" & vbCrLf)
                        result.Append("</tbody>" & vbCrLf)
                        result.Append("</table>" & vbCrLf)
                        ' init must run after both select lists exist in the page, which is why it
                        ' comes at the end of the table.
                        result.Append("<script  type=""text/javascript"">" & vbCrLf)
                        result.Append("opt" & lValidCounter & ".init(document.forms[0]);" & vbCrLf)
                        result.Append("</script>" & vbCrLf)
                    Else
                        ' A single-select field is a drop-down. Its onChange calls outputSelected
                        ' with the options, the field name and the separator to fill the hidden
                        ' input under the field name.
                        result.Append("<select name=""" & metafieldsel & """ id=""" & metafieldsel & """ onChange=""outputSelected(document.forms[0]." & metafieldsel & ".options,'" & metafield & "','" & metaSeparator & "');"">" & vbCrLf)
                        ' The first option has an empty value, so a field can be cleared back to
                        ' no selection.
                        result.Append("<option value="""">(No Selection)</option>" & vbCrLf)
                        For metaOptionsCount = 0 To UBound(metaSelectableValues)
                            value = Trim(Replace(metaSelectableValues(metaOptionsCount), vbCrLf, " "))
                            If ("" <> value) Then
                                result.Append("<option value=""" & value & """")
                                ' An option is marked selected when Testselection finds it among
                                ' the current values.
                                If (True = Testselection(metaValues, value)) Then
                                    result.Append(" selected")
                                End If
                                result.Append(">" & value & "</option>" & vbCrLf)
                            End If
                        Next
                        result.Append("</select>" & vbCrLf)
                        ' The hidden input starts with the current value, encoded again, so
                        ' posting without a change resubmits that value.
                        result.Append("<input type=""hidden"" name=""" & metafield & """ value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(metaValue) & """ />" & vbCrLf)
                        result.Append("<script type=""text/javascript"">" & vbCrLf)
                        result.Append("<!--" & vbCrLf)
                        result.Append("try {" & vbCrLf)
                        result.Append("if(top.mediauploader)" & vbCrLf)
                        result.Append("{" & vbCrLf)
                        result.Append("var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                        result.Append("var objForm = document.LibraryItem;" & vbCrLf)
                        result.Append("if(objRemoteForm && objForm)" & vbCrLf)
                        result.Append("{" & vbCrLf)
                        result.Append("objForm." & metafield & ".value = objRemoteForm." & metafield & ".value;" & vbCrLf)
                        result.Append("objForm." & metafieldsel & ".value = objRemoteForm." & metafieldsel & ".value;" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}" & vbCrLf)
                        result.Append("}catch(e){}" & vbCrLf)
                        result.Append("// -->" & vbCrLf)
                        result.Append("</script>" & vbCrLf)
                    End If
                    ' Default mode also gets a link that is rendered disabled and calls
                    ' UpdateSelectList on the drop-down. Its id follows the field name, for
                    ' example "frm_metadefault_100_select_update".
                    If (bIsDefault) Then
                        result.Append("<a href=""#"" id=""frm_metadefault_" & metacounter & "_" & DataType & "_update"" disabled style=""text-decoration:none;"" onclick=""UpdateSelectList(this, '" & metafieldsel & "'); return (false);"">Update list</a>" & vbCrLf)
                    End If
                ElseIf (("number" = DataType) OrElse ("byte" = DataType) OrElse ("double" = DataType) OrElse ("float" = DataType) OrElse ("integer" = DataType) OrElse ("long" = DataType) OrElse ("short" = DataType)) Then
                    result.Append("<input type=""hidden"" name=""" & metafieldsel & """ id=""" & metafieldsel & """ value="""" />" & vbCrLf)
                    result.Append("<span class=""nowrap"">")
                    result.Append("<ul class=""buttonWrapper ui-helper-clearfix"">")
                    result.Append("<li class=""floatLeft"">")
                    ' The length limit is 10 only for float attribute fields and 2000 otherwise.
                    result.Append("<input type=""text"" name=""" & metafield & """ id=""" & metafield & """ size=""10"" maxlength=""" & IIf(be_attribute AndAlso "float" = DataType, "10", "2000") & """ style=""text-align:right;"" value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(metaValue) & """/>" & vbCrLf)
                    result.Append("</li>")
                    ' Normal fields get a default button built by WriteDefaultButton; number boxes
                    ' pass True, while the text areas below pass False.
                    If Not bIsDefault Then
                        result.Append(WriteDefaultButton(metafield, True))
                    End If
                    result.Append("</ul>")
                    result.Append("</span>")

                    result.Append("<script type=""text/javascript"">" & vbCrLf)
                    result.Append("<!--" & vbCrLf)
                    result.Append("try {" & vbCrLf)
                    result.Append("if(top.mediauploader)" & vbCrLf)
                    result.Append("{" & vbCrLf)
                    result.Append("var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                    result.Append("var objForm = document.LibraryItem;" & vbCrLf)
                    result.Append("if(objRemoteForm && objForm)" & vbCrLf)
                    result.Append("{" & vbCrLf)
                    result.Append("objForm." & metafield & ".value = objRemoteForm." & metafield & ".value;" & vbCrLf)
                    result.Append("}" & vbCrLf)
                    result.Append("}" & vbCrLf)
                    result.Append("}catch(e){}" & vbCrLf)
                    result.Append("// -->" & vbCrLf)
                    result.Append("</script>" & vbCrLf)
                ElseIf ("date" = DataType) Then
                    Dim selTxtDate As EkDTSelector
                    ' The date control is parsed and rendered under the site's default content
                    ' language. The thread culture is therefore cloned here and put back once the
                    ' control and its script have been appended.
                    Dim savedCulture As CultureInfo = CType(Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)

                    Thread.CurrentThread.CurrentCulture = New CultureInfo(m_siteRef.DefaultContentLanguage)
                    selTxtDate = m_siteRef.EkDTSelectorRef
                    selTxtDate.RequestInfo.ContentLanguage = GetContentLanguage()
                    selTxtDate.formName = "0"
                    ' TryParse writes straight into the selector's target date and sets
                    ' DateTime.MinValue when the text cannot be parsed, so an unparseable value
                    ' ends up the same as an empty one.
                    If metaValue <> "" Then
                        DateTime.TryParse(metaValue, Thread.CurrentThread.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, selTxtDate.targetDate)
                    Else
                        selTxtDate.targetDate = Date.MinValue
                    End If
                    ' The selector writes the date control, using the field name plus "_span" for
                    ' its display element and the field name for its input.
                    result.Append(selTxtDate.displayCultureDate(True, metafield & "_span", metafield))
                    result.Append("<script type=""text/javascript"">" & vbCrLf)
                    result.Append("<!--" & vbCrLf)
                    result.Append("try {" & vbCrLf)
                    result.Append("if(top.mediauploader)" & vbCrLf)
                    result.Append("{" & vbCrLf)
                    result.Append("var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                    result.Append("var objForm = document.LibraryItem;" & vbCrLf)
                    result.Append("if(objRemoteForm && objForm)" & vbCrLf)
                    result.Append("{" & vbCrLf)
                    result.Append("objForm." & metafield & ".value = objRemoteForm." & metafield & ".value;" & vbCrLf)
                    result.Append("}" & vbCrLf)
                    result.Append("}" & vbCrLf)
                    result.Append("}catch(e){}" & vbCrLf)
                    result.Append("// -->" & vbCrLf)
                    result.Append("</script>" & vbCrLf)
                    Thread.CurrentThread.CurrentCulture = savedCulture
                ElseIf ("text" = DataType) Then
                    ' A text field is a text area with a live character count in the span named
                    ' after the field plus "_len".
                    result.Append("<input type=""hidden"" name=""" & metafieldsel & """ id=""" & metafieldsel & """ value="""" />" & vbCrLf)
                    result.Append("     <textarea name=""" & metafield & """ id=""" & metafield & """ wrap=""soft"" cols=""50"" rows=""3"" style=""width:98%"" ")
                    result.Append("     onclick=""UpdateTextCounter('" & metafield & "', 0)"" onkeyup=""UpdateTextCounter('" & metafield & "', 0)"" onchange=""UpdateTextCounter('" & metafield & "', 0)"" ")
                    result.Append("     >" & System.Web.HttpContext.Current.Server.HtmlEncode(metaValue) & "</textarea><br />" & vbCrLf)
                    result.Append("<ul class=""buttonWrapper ui-helper-clearfix floatLeft"">")
                    If Not bIsDefault Then
                        result.Append(WriteDefaultButton(metafield, False))
                    End If
                    result.Append(" <li>")
                    result.Append("     <label class=""jallavikCaption"">" & GetMessage("lbl current character count") & "&nbsp;<span id=""" & metafield & "_len"">0</span></label>")
                    result.Append(" </li>")
                    result.Append("</ul>")
                    result.Append("<script type=""text/javascript"">" & vbCrLf)
                    result.Append("<!--" & vbCrLf)
                    result.Append("try {" & vbCrLf)
                    result.Append("if(top.mediauploader)" & vbCrLf)
                    result.Append("{" & vbCrLf)
                    result.Append("var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                    result.Append("var objForm = document.LibraryItem;" & vbCrLf)
                    result.Append("if(objRemoteForm && objForm)" & vbCrLf)
                    result.Append("{" & vbCrLf)
                    result.Append("objForm." & metafield & ".value = objRemoteForm." & metafield & ".value;" & vbCrLf)
                    result.Append("}" & vbCrLf)
                    result.Append("}" & vbCrLf)
                    result.Append("}catch(e){}" & vbCrLf)
                    result.Append("// -->" & vbCrLf)
                    result.Append("</script>" & vbCrLf)
                    ' UpdateTextCounter is also called once at load, so the count shows the
                    ' initial length instead of the 0 written into the span.
                    result.Append("<script type=""text/javascript"">" & vbCrLf)
                    result.Append("<!--" & vbCrLf)
                    result.Append("UpdateTextCounter('" & metafield & "', 0);" & vbCrLf)
                    result.Append("// -->" & vbCrLf)
                    result.Append("</script>" & vbCrLf)
                Else
                    ' Enhanced types fall through with no control, so their cell holds only the
                    ' hidden inputs written above.
                    If (Not (IsEnhancedMetadataType(metacounter))) Then 'if the type are string
                        ' A short-text field (tag type 1) that is not a description uses the
                        ' select-list control built by GetSelectListControl from the counter,
                        ' value and separator, instead of a text area.
                        If (1 = metacounter) AndAlso (False = be_descriptor) Then 'if the type is "Short Text"
                            result.Append("<input type=""hidden"" name=""" & metafieldsel & """ id=""" & metafieldsel & """ value="""" />" & vbCrLf)
                            result.Append(GetSelectListControl(lValidCounter, metaValue, metaSeparator))
                        Else
                            'generates textArea controls for "Rich text", "Large text" and "Short Text" (if metaTypeName is "Description") types
                            result.Append("<input type=""hidden"" name=""" & metafieldsel & """ id=""" & metafieldsel & """ value="""" />" & vbCrLf)
                            ' A field whose type name is "title" in any case gets a one-row,
                            ' 40-pixel-high area; any other text area gets three rows.
                            result.Append("     <textarea name=""" & metafield & """ id=""" & metafield & """ wrap=""soft"" cols=""50"" " & IIf(metaTypeName.ToLower() = "title", "rows=""1"" style=""width:98%;height:40px"" ", "rows=""3"" style=""width:98%"" "))
                            result.Append("     onclick=""UpdateTextCounter('" & metafield & "', 0)"" onkeyup=""UpdateTextCounter('" & metafield & "', 0)"" onchange=""UpdateTextCounter('" & metafield & "', 0)"" ")
                            result.Append("     >" & System.Web.HttpContext.Current.Server.HtmlEncode(metaValue) & "</textarea>" & vbCrLf)
                            result.Append("<ul class=""buttonWrapper ui-helper-clearfix floatLeft"">")
                            If Not bIsDefault Then
                                result.Append(WriteDefaultButton(metafield, False))
                            End If
                            result.Append(" <li>")
                            result.Append("     <label class=""jallavikCaption"">" & GetMessage("lbl current character count") & "&nbsp;<span id=""" & metafield & "_len"">0</span></label>")
                            result.Append(" </li>")
                            result.Append("</ul>")
                            If (1 = metacounter) AndAlso (False = be_descriptor) Then 'if the type is "Short Text"
                                result.Append("&nbsp;&nbsp; &nbsp;&nbsp;")
                                result.Append(GetMessage("generic Separator Character") & " """ & metaSeparator & """")
                            End If
                            result.Append("<br /><br />" & vbCrLf)
                            ' As with the text type, the uploader value is copied first, and then
                            ' the counter is refreshed so it matches the shown text.
                            result.Append("<script type=""text/javascript"">" & vbCrLf)
                            result.Append("<!--" & vbCrLf)
                            result.Append("try {")
                            result.Append("if(top.mediauploader)" & vbCrLf)
                            result.Append("{" & vbCrLf)
                            result.Append("var objRemoteForm = top.mediauploader.document.LibraryItem;" & vbCrLf)
                            result.Append("var objForm = document.LibraryItem;" & vbCrLf)
                            result.Append("if(objRemoteForm && objForm)" & vbCrLf)
                            result.Append("{" & vbCrLf)
                            result.Append("objForm." & metafield & ".value = objRemoteForm." & metafield & ".value;" & vbCrLf)
                            result.Append("}" & vbCrLf)
                            result.Append("}" & vbCrLf)
                            result.Append("}catch(e){}" & vbCrLf)
                            result.Append("// -->" & vbCrLf)
                            result.Append("</script>" & vbCrLf)
                            result.Append("<script type=""text/javascript"">" & vbCrLf)
                            result.Append("<!--" & vbCrLf)
                            result.Append("UpdateTextCounter('" & metafield & "', 0);" & vbCrLf)
                            result.Append("// -->" & vbCrLf)
                            result.Append("</script>" & vbCrLf)
                        End If
                    End If
                End If
                ' Only default mode with a known type id adds this input. Its value joins the
                ' field name and DataType, for example "frm_metadefault_100_number,number", and
                ' every such field shares the name needed_validation.
                If ((True = bIsDefault) And (0 <> metaTypeId)) Then
                    result.Append("<input type=""hidden"" name=""needed_validation"" value=""" & metafield & "," & DataType & """ />" & vbCrLf)
                End If
                result.Append("</td>" & vbCrLf)
            Else
                ' A field that cannot be edited gets no hidden inputs, so nothing about it is
                ' posted back; WriteMetadataValue formats its value by DataType.
                result.Append("<td>" & WriteMetadataValue(DataType, metaValue) & "</td>" & vbCrLf)
            End If
            result.Append("</tr>")
            Return (result)
        Catch ex As Exception
            Throw New Exception("[WriteMetadataTypeForEditEx]" & ex.Message)
        End Try
    End Function
#End Region

End Class
