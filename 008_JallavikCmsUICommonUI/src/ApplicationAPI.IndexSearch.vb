' Builds the HTML for an index search form from an XML index configuration and returns it as one
' string. The configuration entries for XmlConfigID are read in order, and each entry's field is
' looked up by xpath in the field list XML. Each indexed field gets a table row whose controls
' depend on its data type: numeric comparison selects, date pickers, a true/false select, a
' drop-down filled from a data list or an external XML file, or text match options. Every row's
' inputs share a numbered prefix, and the prefixes are also gathered into a hidden list so the
' client script can read each row back on submit. Script includes at the top and submit, clear and
' category controls at the bottom complete the form; after the configuration has loaded, any
' failure yields an empty string.
Imports System.Web
Imports System.Text
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.XPath

Imports Jallavik.Cms
Imports Jallavik.Cms.API
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework.ApiSupportBase

Imports Jallavik.Cms.UI
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Client
Imports Jallavik.Cms.Interfaces.Context

Partial Public Class ApplicationAPI
    Inherits ApiSupport

    ''' <summary>
    ''' XmlConfigID selects both the configuration entries and the field list. formname goes into
    ''' the client variable myformname, which the date rows use to find their inputs through
    ''' document.forms, so it must match the name of the form that hosts this markup. ShowCategories
    ''' is written as true or false into every validateKey and validateindexinput call and also adds
    ''' the category panel. The label arguments become option and button text. A non-empty
    ''' ButtonImageSrc turns the submit control into an image input. The result is the form markup
    ''' or an empty string.
    ''' </summary>
    Public Function ecmIndexSearch(ByVal XmlConfigID As Long, _
                                   ByVal folderID As Long, _
                                   ByVal recursive As Boolean, _
                                   ByVal formname As String, _
                                   ByVal ShowCategories As Boolean, _
                                   Optional ByVal label_Submit As String = "Submit", _
                                   Optional ByVal label_Select As String = "No Selection", _
                                   Optional ByVal label_Equal As String = "Equal", _
                                   Optional ByVal label_Less_Than As String = "Less Than", _
                                   Optional ByVal label_Greater_Than As String = "Greater Than", _
                                   Optional ByVal label_Between As String = "Between", _
                                   Optional ByVal label_Exact_Phrase As String = "Exact Phrase", _
                                   Optional ByVal label_Contains As String = "Contains", _
                                   Optional ByVal label_input_number As String = "Input needs to be a number", _
                                   Optional ByVal label_input_date As String = "Input needs to be a date", _
                                   Optional ByVal label_on As String = "On", _
                                   Optional ByVal label_before As String = "Before", _
                                   Optional ByVal label_after As String = "After", _
                                   Optional ByVal label_date_Between As String = "Between", _
                                   Optional ByVal ButtonImageSrc As String = "") As String
        Dim fieldDef As Collection = New Collection()
        ' Reassigned by the For Each below, so the initial instance is never read; each item is a
        ' Collection keyed by "xpath", "labels", "ID" and "style".
        Dim fieldConfig As Collection = New Collection()
        Dim counter As Integer = 1
        ' Comma-separated row prefixes, built without a leading comma. It stays empty when no
        ' field qualifies, and tellara_list is then written with an empty value.
        Dim fieldList As String = ""
        Dim fields As String = ""
        Dim fieldname As String = ""
        Dim strHTML As New System.Text.StringBuilder

        Dim XmlIndexConfig As EkXmlIndexing
        Dim myConfig As Collection
        ' Looked up outside both Try blocks, so a failure here reaches the caller instead of
        ' producing an empty string.
        Dim ClearAllMsg As String = m_refMsg.GetMessage("generic clear all msg")
        Dim c As New ContentAPI
        Dim xdoc As XmlDocument
        Dim node As XmlNode
        Dim dlNode As XmlNode
        Dim dlFieldNode As XmlNode
        Dim fieldToAdd As String
        Dim lowerCaseFieldType As String
        Dim lowerDatatype As String
        Dim dataType As String
        Dim validType As Boolean

        ' The configuration load has its own handler that passes the exception on, so a bad
        ' XmlConfigID raises to the caller rather than returning an empty string like later
        ' failures.
        Try
            XmlIndexConfig = MyBase.EkXmlIndexingRef
            myConfig = XmlIndexConfig.GetXMLIndexConfig(XmlConfigID)

        Catch ex As Exception
            Throw ex
        End Try


        ' Everything from here on runs inside a Try whose Catch discards the exception. The
        ' function then returns an empty string, and any markup built so far is dropped.
        Try


            ' The rows below call enabledisablefields, EkIndexSearch.validateKey,
            ' validateindexinput, ClearSearch and myInitFunction, and the date rows create
            ' calendar2 objects; none of these is defined in the markup this method writes, so
            ' these included scripts come first.
            strHTML.Append("<script language=""JavaScript"" type=""text/javascript"" src=""" & AppPath & "java/validation.js""></script>" & vbCrLf)
            strHTML.Append("<script language=""JavaScript"" type=""text/javascript"" src=""" & AppPath & "java/calendar1.js"">" & vbCrLf)
            strHTML.Append("</script><!-- Date only with year scrolling -->" & vbCrLf)
            strHTML.Append("<!-- American format mm/dd/yyyy -->" & vbCr)
            strHTML.Append("<script language=""JavaScript"" type=""text/javascript"" src=""" & AppPath & "java/calendar2.js"">" & vbCrLf)
            strHTML.Append("</script><!-- Date only with year scrolling -->" & vbCrLf)

            strHTML.Append("<script type=""text/javascript"" language=""javascript"">" & vbCrLf)
            strHTML.Append("//<!--" & vbCrLf)
            ' The value is placed inside a JavaScript string literal; the date-row scripts pass it
            ' to document.forms to find their inputs.
            strHTML.Append("var myformname = """ & formname & """;" & vbCrLf)
            strHTML.Append("var AppPath = '" & AppPath & "';" & vbCrLf)

            ' Hooks myInitFunction to window load with addEventListener, then with attachEvent,
            ' and otherwise chains it after any existing window.onload handler so that handler
            ' still runs first.
            strHTML.Append("if ( typeof window.addEventListener != ""undefined"" )  {  " & vbCrLf)
            strHTML.Append("    window.addEventListener( ""load"", myInitFunction, false );  " & vbCrLf)
            strHTML.Append("}  " & vbCrLf)
            strHTML.Append("else if ( typeof window.attachEvent != ""undefined"" ) {    " & vbCrLf)
            strHTML.Append("    window.attachEvent( ""onload"", myInitFunction );    " & vbCrLf)
            strHTML.Append("}    " & vbCrLf)
            strHTML.Append("else {    " & vbCrLf)
            strHTML.Append("    if ( window.onload != null ) {    " & vbCrLf)
            strHTML.Append("        var oldOnload = window.onload;    " & vbCrLf)
            strHTML.Append("        window.onload = function ( e ) {    " & vbCrLf)
            strHTML.Append("            oldOnload( e );    " & vbCrLf)
            strHTML.Append("            myInitFunction();    " & vbCrLf)
            strHTML.Append("        }    " & vbCrLf)
            strHTML.Append("    }    " & vbCrLf)
            strHTML.Append("    else {    " & vbCrLf)
            strHTML.Append("        window.onload = myInitFunction;    " & vbCrLf)
            strHTML.Append("    }    " & vbCrLf)
            strHTML.Append("}    " & vbCrLf)

            strHTML.Append("//-->" & vbCrLf)
            strHTML.Append("</script>" & vbCrLf)

            ' Reads field elements with xpath, indexed, name, datatype, basetype and datalist
            ' attributes, and datalist elements. If no document comes back, nothing after the
            ' scripts is built and the function returns an empty string.
            xdoc = GetFieldListXML(XmlConfigID)
            If Not xdoc Is Nothing Then

                ' The wrapper div and table opened here are closed only after the footer row near
                ' the end.
                strHTML.Append("<div id=""div_indexsearch"" class=""ekindexsearch""><table border=""0"" cellpadding=""2"" cellspacing=""2"">" & vbTab & vbCrLf)


                ' Rows follow the configuration order. An entry whose field is missing or not
                ' indexed produces nothing and does not use up a number.
                For Each fieldConfig In myConfig
                    fieldname = ""
                    ' The configured xpath is placed inside a quoted XPath literal, so only a
                    ' field element whose xpath attribute matches it exactly is found; otherwise
                    ' node stays Nothing.
                    node = xdoc.SelectSingleNode("/fieldlist/field[@xpath='" & fieldConfig("xpath") & "']")

                    ' A missing indexed attribute, or any value other than "true" in any letter
                    ' case, skips the entry.
                    If node IsNot Nothing AndAlso node.Attributes("indexed") IsNot Nothing AndAlso node.Attributes("indexed").Value.ToLower() = "true" Then
                        ' The name attribute is required here; without it the lookup throws and
                        ' the whole method returns an empty string.
                        fieldname = node.Attributes("name").Value
                        fieldToAdd = node.Attributes("xpath").Value
                        ' The document's root text node, compared trimmed and ignoring case,
                        ' is skipped entirely: no row, no number and no entry in tellara_list.
                        If fieldToAdd.ToString().Trim.ToLower <> "/root/text()" Then
                            ' Turns the configured xpath into a field name. For example
                            ' "/root/Contact/a/@href" becomes "Contact/a/@href" after this line
                            ' and the leading-slash removal, and then "Contact" once the link
                            ' ending is dropped.
                            fieldToAdd = fieldToAdd.Replace("/root", "")
                            If fieldToAdd.StartsWith("/") Then
                                fieldToAdd = fieldToAdd.Remove(0, 1)
                            End If
                            ' Link and image endings are removed, so a field's href, link text,
                            ' alt and src variants all reduce to the same element path; the label
                            ' suffixes added below keep their rows apart.
                            fieldToAdd = fieldToAdd.Replace("/a/@href", "")
                            fieldToAdd = fieldToAdd.Replace("/a/text()", "")
                            fieldToAdd = fieldToAdd.Replace("/img/@alt", "")
                            fieldToAdd = fieldToAdd.Replace("/img/@src", "")
                            ' Any remaining attribute marker is dropped, so "Item/@code" becomes
                            ' "Item/code".
                            If (fieldToAdd.Contains("@")) Then
                                fieldToAdd = fieldToAdd.Replace("@", "")
                            End If
                            ' "/text()" is replaced before the bare form so an inner step keeps
                            ' its slash: "Address/City/text()" becomes "Address/City/text", and a
                            ' remainder of just "text()" becomes "text".
                            fieldToAdd = fieldToAdd.Replace("/text()", "/text")
                            fieldToAdd = fieldToAdd.Replace("text()", "text")
                            ' The comparison is trimmed and ignores case. When the two match, the
                            ' name attribute keeps its own casing; otherwise the derived path is
                            ' used with slashes turned into underscores, for example
                            ' "Address_City_text".
                            If fieldToAdd.Trim.ToLower <> fieldname.Trim.ToLower Then
                                fieldname = fieldToAdd.Replace("/", "_")
                            End If

                            ' Every input in the row is named from this prefix: _fieldname,
                            ' _xpath, _id, _valuetype, _rangevalue1, _rangevalue2, _type, plus
                            ' the _div1 and _div wrappers. Numbering starts at 1, giving an
                            ' tellara_list value such as "tellara_1,tellara_2,tellara_3".
                            fields = "tellara_" & counter.ToString
                            ' Avoids a leading comma on the first prefix.
                            If fieldList = "" Then
                                fieldList = fields
                            Else
                                fieldList = fieldList & "," & fields
                            End If


                            ' The first cell holds the label and the three hidden inputs that
                            ' identify the field to the submit script.
                            strHTML.Append("<tr>")
                            strHTML.Append("<td>")
                            ' Labels are a nested collection keyed by language code, each holding
                            ' a "label" entry. When the current ContentLanguage has no entry, the
                            ' raw configured xpath is shown instead.
                            If XmlIndexConfig.DoesKeyExist(fieldConfig("labels"), ContentLanguage.ToString()) Then
                                Dim lbl As String = fieldConfig("labels")(ContentLanguage.ToString)("label")
                                ' Show which attribute the field reads when expanded xpaths differ only by attribute.
                                If fieldConfig("xpath").ToString().Contains("img/@alt") Then
                                    lbl = lbl & " (img/@alt) "
                                ElseIf fieldConfig("xpath").ToString().Contains("img/@src") Then
                                    lbl = lbl & " (img/@src) "
                                ElseIf fieldConfig("xpath").ToString().Contains("a/text()") Then
                                    lbl = lbl & " (a/text()) "
                                ElseIf fieldConfig("xpath").ToString().Contains("a/@href") Then
                                    lbl = lbl & " (a/@href) "
                                End If
                                strHTML.Append(lbl)
                            Else
                                strHTML.Append(fieldConfig("xpath"))
                            End If
                            ' _fieldname carries the derived name, _xpath the configured xpath
                            ' unchanged, and _id the configuration entry's ID.
                            strHTML.Append("<input type=""hidden"" name=""" & fields & "_fieldname"" id=""" & fields & "_fieldname"" value=""" & fieldname & """ />")

                            strHTML.Append("<input type=""hidden"" name=""" & fields & "_xpath"" id=""" & fields & "_xpath"" value=""" & fieldConfig("xpath") & """ />")

                            strHTML.Append("<input type=""hidden"" name=""" & fields & "_id"" id=""" & fields & "_id"" value=""" & fieldConfig("ID") & """ />")



                            strHTML.Append("</td>" & vbCrLf)
                            ' Both datatype and basetype must be present on the field element; if
                            ' either is missing the call throws and the method returns an empty
                            ' string. Lowercasing lets the cases below match in any letter case.
                            lowerCaseFieldType = LCase(node.Attributes("datatype").Value)
                            lowerDatatype = LCase(node.Attributes("basetype").Value)
                            dataType = ""
                            validType = True
                            ' Reduces the schema type to one render kind: string, boolean, date,
                            ' selection, decimal, integer or nonnegativeinteger. Otherwise
                            ' validType is cleared. For example "anyType" becomes string only for
                            ' html or richarea base types, "choice" becomes selection, and
                            ' "percent" becomes integer.
                            Select Case lowerCaseFieldType
                                Case "anytype"
                                    If lowerDatatype = "html" OrElse lowerDatatype = "richarea" Then
                                        dataType = "string"
                                    Else
                                        validType = False
                                    End If
                                Case "anysimpletype", "base64binary", "hexbinary"
                                    validType = False
                                Case "anyuri"
                                    dataType = "string"
                                Case "string", "boolean", "date", "selection"
                                    dataType = lowerCaseFieldType
                                Case "choice"
                                    dataType = "selection"
                                Case "decimal", "float", "decnum2", "decnum", "double"
                                    dataType = "decimal"
                                Case "byte", "int", "integer", "long", "negativeinteger", "nonpositiveinteger", "positiveinteger", "short", "unsignedbyte", "unsignedint", "unsignedlong", "unsignedshort", "percent"
                                    dataType = "integer"
                                Case "nonnegativeinteger", "nonnegint", "nonneg"
                                    dataType = "nonnegativeinteger"
                                Case "password"
                                    dataType = "string"
                                Case "textarea"
                                    dataType = "string"
                                Case "custom"
                                    If lowerDatatype = "number" Then
                                        dataType = "decimal"
                                    Else
                                        dataType = "string"
                                    End If
                                ' Unlisted types fall back on the base type: "number" becomes
                                ' decimal and anything else becomes string.
                                Case Else
                                    If lowerDatatype = "number" Then
                                        dataType = "decimal"
                                    Else
                                        dataType = "string"
                                    End If

                            End Select
                            ' A base type of "id" forces string after the mapping, so an id-based
                            ' choice field gets a text match row instead of a drop-down. validType
                            ' is left unchanged, so an invalid type still gets no controls.
                            If (lowerDatatype.ToLowerInvariant = "id") Then
                                dataType = "string"
                            End If


                            ' When this fails, the row has only its label cell and hidden inputs,
                            ' but its prefix is still counted and listed.
                            If (validType AndAlso (dataType.Length > 1)) Then
                                ' The decimal, nonnegativeinteger and integer branches write the
                                ' same markup: a comparison select, two hidden range inputs and
                                ' _type "number".
                                Select Case LCase(dataType.ToLowerInvariant())
                                    Case "decimal", "double"
                                        ' Changing the comparison calls enabledisablefields with
                                        ' the row prefix; both range inputs start hidden inside
                                        ' the _div1 and _div wrappers.
                                        strHTML.Append("<td><select name=""" & fields & "_valuetype"" onchange=""javascript:enabledisablefields('" & fields & "')"">")
                                        ' The first option value marks that no comparison was
                                        ' chosen.
                                        strHTML.Append("<option value=""jallavik_none"">" & label_Select & "</option>")
                                        strHTML.Append("<option value=""equal"">" & label_Equal & "</option>")
                                        strHTML.Append("<option value=""less_than"">" & label_Less_Than & "</option>")
                                        strHTML.Append("<option value=""greater_than"">" & label_Greater_Than & "</option>")
                                        strHTML.Append("<option value=""between"">" & label_Between & "</option></select></td>")
                                        ' IIf returns an Object, so the flag is written as the
                                        ' text true or false inside the client call.
                                        strHTML.Append("<td width=""12""><div id=""" & fields & "_div1"" style=""display:none""><input type=""text"" size=""10"" name=""" & fields & "_rangevalue1"" id=""" & fields & "_rangevalue1"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div>")
                                        strHTML.Append("</td>")
                                        strHTML.Append("<td width=""12""><div id=""" & fields & "_div"" style=""display:none""><input size=""10"" type=""text"" name=""" & fields & "_rangevalue2"" id=""" & fields & "_rangevalue2"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div>")
                                        strHTML.Append("<input type=""hidden"" name=""" & fields & "_type"" id=""" & fields & "_type"" value=""number"" />")
                                        strHTML.Append("</td>")
                                        strHTML.Append("</tr>" & vbCrLf)
                                    Case "nonnegativeinteger"
                                        strHTML.Append("<td><select name=""" & fields & "_valuetype"" onchange=""javascript:enabledisablefields('" & fields & "')"">")
                                        strHTML.Append("<option value=""jallavik_none"">" & label_Select & "</option>")
                                        strHTML.Append("<option value=""equal"">" & label_Equal & "</option>")
                                        strHTML.Append("<option value=""less_than"">" & label_Less_Than & "</option>")
                                        strHTML.Append("<option value=""greater_than"">" & label_Greater_Than & "</option>")
                                        strHTML.Append("<option value=""between"">" & label_Between & "</option></select></td>")
                                        strHTML.Append("<td width=""12""><div id=""" & fields & "_div1""  id=""" & fields & "_div1"" style=""display:none""><input type=""text"" size=""10"" name=""" & fields & "_rangevalue1"" id=""" & fields & "_rangevalue1"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div>")
                                        strHTML.Append("</td>")
                                        strHTML.Append("<td width=""12""><div id=""" & fields & "_div"" style=""display:none""><input size=""10"" type=""text"" name=""" & fields & "_rangevalue2"" id=""" & fields & "_rangevalue2"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div>")
                                        strHTML.Append("<input type=""hidden"" name=""" & fields & "_type"" id=""" & fields & "_type"" value=""number"" />")
                                        strHTML.Append("</td>")
                                        strHTML.Append("</tr>" & vbCrLf)
                                    Case "integer"
                                        strHTML.Append("<td><select name=""" & fields & "_valuetype"" onchange=""javascript:enabledisablefields('" & fields & "')"">")
                                        strHTML.Append("<option value=""jallavik_none"">" & label_Select & "</option>")
                                        strHTML.Append("<option value=""equal"">" & label_Equal & "</option>")
                                        strHTML.Append("<option value=""less_than"">" & label_Less_Than & "</option>")
                                        strHTML.Append("<option value=""greater_than"">" & label_Greater_Than & "</option>")
                                        strHTML.Append("<option value=""between"">" & label_Between & "</option></select></td>")
                                        strHTML.Append("<td width=""12""><div  id=""" & fields & "_div1"" id=""" & fields & "_div1"" style=""display:none""><input type=""text"" size=""10"" name=""" & fields & "_rangevalue1"" id=""" & fields & "_rangevalue1"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div>")
                                        strHTML.Append("</td>")
                                        strHTML.Append("<td width=""12""><div id=""" & fields & "_div"" style=""display:none""><input size=""10"" type=""text"" name=""" & fields & "_rangevalue2"" id=""" & fields & "_rangevalue2"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div>")
                                        strHTML.Append("<input type=""hidden"" name=""" & fields & "_type"" id=""" & fields & "_type"" value=""number"" />")
                                        strHTML.Append("</td>")
                                        strHTML.Append("</tr>" & vbCrLf)
                                    Case "date"
                                        ' Date rows show On, Before, After and Between but submit
                                        ' the same values as the numeric rows, so the server sees
                                        ' one set of comparison names.
                                        strHTML.Append("<td><select name=""" & fields & "_valuetype"" onchange=""javascript:enabledisablefields('" & fields & "')"">")
                                        strHTML.Append("<option value=""jallavik_none"">" & label_Select & "</option>")
                                        strHTML.Append("<option value=""equal"">" & label_on & "</option>")
                                        strHTML.Append("<option value=""less_than"">" & label_before & "</option>")
                                        strHTML.Append("<option value=""greater_than"">" & label_after & "</option>")
                                        strHTML.Append("<option value=""between"">" & label_date_Between & "</option></select></td>" & vbCr & vbLf)


                                        ' The input is read-only, so a date can be entered only
                                        ' through the calendar popup that the link opens; the icon
                                        ' path is built from SitePath.
                                        strHTML.Append("<td width=""12""><div id=""" & fields & "_div1"" style=""display:none""><input type=""text"" readonly=""readonly"" size=""10"" name=""" & fields & "_rangevalue1"" id=""" & fields & "_rangevalue1"" value="""" /><a href=""javascript:calMIN" & fields & "_rangevalue1.popup();""><img src=""" & SitePath & "workarea/images/application/icon_calendar.gif"" width=""16"" height=""16"" border=""0"" alt=""Click Here to Select Date"" /></a></div>" & vbCr & vbLf)
                                        strHTML.Append("<script type=""text/javascript"" language=""javascript"">" & vbCr & vbLf)
                                        ' The calendar object is a page-global variable named from
                                        ' the prefix, for example calMINtellara_3_rangevalue1,
                                        ' which the popup link above calls. The inline script runs
                                        ' while the page parses, so the input above and the
                                        ' enclosing form named by myformname must already exist.
                                        strHTML.Append("var calMIN" & fields & "_rangevalue1  = new calendar2(document.forms[myformname].elements['" & fields & "_rangevalue1']);" & vbCr & vbLf)
                                        strHTML.Append("calMIN" & fields & "_rangevalue1.year_scroll = true;" & vbCr & vbLf)
                                        strHTML.Append("calMIN" & fields & "_rangevalue1.time_comp = false;" & vbCr & vbLf)
                                        strHTML.Append("</script>" & vbCr & vbLf)
                                        strHTML.Append("</td>" & vbCr & vbLf)

                                        strHTML.Append("<td width=""12""><div id=""" & fields & "_div"" style=""display:none""><input type=""text"" readonly=""readonly"" size=""10"" name=""" & fields & "_rangevalue2"" id=""" & fields & "_rangevalue2"" value="""" /><a href=""javascript:calMAX" & fields & "_rangevalue2.popup();""><img src=""" & SitePath & "workarea/images/application/icon_calendar.gif"" width=""16"" height=""16"" border=""0"" alt=""Click Here to Select Date"" /></a></div>" & vbCr & vbLf)
                                        strHTML.Append("<script type=""text/javascript"" language=""javascript"">" & vbCr & vbLf)
                                        ' The upper bound uses a calMAX variable so the two
                                        ' calendars in one row do not overwrite each other.
                                        strHTML.Append("var calMAX" & fields & "_rangevalue2  = new calendar2(document.forms[myformname].elements['" & fields & "_rangevalue2']);" & vbCr & vbLf)
                                        strHTML.Append("calMAX" & fields & "_rangevalue2.year_scroll = true;" & vbCr & vbLf)
                                        strHTML.Append("calMAX" & fields & "_rangevalue2.time_comp = false;" & vbCr & vbLf)
                                        strHTML.Append("</script>" & vbCr & vbLf)
                                        strHTML.Append("<input type=""hidden"" name=""" & fields & "_type"" id=""" & fields & "_type"" value=""date"" />" & vbCr & vbLf)
                                        strHTML.Append("</td>" & vbCr & vbLf)
                                        strHTML.Append("</tr>" & vbCrLf)
                                    Case "boolean"
                                        ' Boolean rows close the label cell with their _type
                                        ' input. The select itself is named _rangevalue1, and
                                        ' _valuetype is fixed to exact_phrase, so the submit
                                        ' script finds the same input names as in the other rows.
                                        strHTML.Append("<input type=""hidden"" name=""" & fields & "_type"" id=""" & fields & "_type"" value=""boolean"" /></td>" & vbCr & vbLf)
                                        strHTML.Append("<td colspan=""3""><select name=""" & fields & "_rangevalue1"" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" ><option value="""" selected=""selected"">" & label_Select & "</option>")
                                        strHTML.Append("<option value=""true"">True</option>")
                                        strHTML.Append("<option value=""false"">False</option>")
                                        strHTML.Append("</select></td>")
                                        strHTML.Append("<td><div id=""" & fields & "_div1"" style=""display:none""><input type=""hidden"" name=""" & fields & "_valuetype"" id=""" & fields & "_valuetype"" value=""exact_phrase"" /></div></td>" & vbCr & vbLf)
                                        strHTML.Append("<td><div id=""" & fields & "_div"" style=""display:none""><input type=""hidden"" name=""" & fields & "_rangevalue2"" id=""" & fields & "_rangevalue2"" value="""" /></div>")
                                        strHTML.Append("</tr>" & vbCrLf)
                                    Case "selection"
                                        ' A style of 2 gives a two-line multi-select. CInt throws
                                        ' if the style entry is missing or not numeric, and the
                                        ' whole method then returns an empty string.
                                        If CInt(fieldConfig("style")) = 2 Then
                                            strHTML.Append("<td colspan=""3""><select name=""" & fields & "_rangevalue1"" size=""2"" multiple=""multiple"" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");""><option value="""" selected=""selected"">" & label_Select & "</option>")

                                        Else
                                            strHTML.Append("<td colspan=""3""><select name=""" & fields & "_rangevalue1"" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");""><option value="""" selected=""selected"">" & label_Select & "</option>")
                                        End If
                                        Dim dlName As String = ""
                                        ' The field must name a datalist element that exists in
                                        ' the field list; if none is found, dlNode is Nothing, the
                                        ' next check throws and the method returns an empty
                                        ' string.
                                        dlName = node.Attributes("datalist").Value
                                        dlNode = xdoc.SelectSingleNode("/fieldlist/datalist[@name='" & dlName & "']")


                                        ' Options come from an external XML file when the datalist
                                        ' has a data source attribute, and otherwise from the
                                        ' datalist's own child elements.
                                        If dlNode.Attributes("ektdesignns_datasrc") IsNot Nothing Then
                                            'support for data retrieval is 1 level deep.
                                            Try
                                                Dim dsrc As String
                                                dsrc = dlNode.Attributes("ektdesignns_datasrc").Value
                                                ' The [srcpath] token is replaced with AppPath
                                                ' followed by AppeWebPath, and the result is passed
                                                ' through TellaraMapPath before loading.
                                                dsrc = Replace(dsrc, "[srcpath]", AppPath & AppeWebPath)
                                                dsrc = Jallavik.Cms.Common.EkFunctions.TellaraMapPath(dsrc)
                                                Dim dselect As String
                                                ' The select, caption and value xpaths are required
                                                ' attributes; a missing one throws into the handler
                                                ' above and leaves the select with only its
                                                ' no-selection option.
                                                dselect = dlNode.Attributes("ektdesignns_dataselect").Value
                                                Dim captionxpath As String
                                                captionxpath = dlNode.Attributes("ektdesignns_captionxpath").Value
                                                Dim valuexpath As String
                                                valuexpath = dlNode.Attributes("ektdesignns_valuexpath").Value
                                                Dim strNamespaces As String = ""
                                                If Not dlNode.Attributes("ektdesignns_datanamespaces") Is Nothing Then
                                                    strNamespaces = dlNode.Attributes("ektdesignns_datanamespaces").Value
                                                End If
                                                Dim idx As Integer
                                                Dim prefix As String = ""
                                                Dim urlPath As String = ""
                                                'load the external data
                                                Dim selNodes As XPath.XPathNodeIterator = Nothing
                                                ' With XmlResolver set to Nothing, the reader does
                                                ' not fetch external resources referenced by the
                                                ' file. The Finally closes the reader even when Load
                                                ' throws.
                                                Dim reader As XmlTextReader = New XmlTextReader(dsrc)
                                                reader.XmlResolver = Nothing
                                                Dim docD As XmlDocument = New XmlDocument()
                                                Try
                                                    docD.Load(reader)
                                                Finally
                                                    reader.Close()
                                                End Try
                                                Dim xNavD As XPath.XPathNavigator = docD.CreateNavigator()
                                                ' The manager is built even without declared
                                                ' namespaces, because the option lookups below
                                                ' always pass it.
                                                Dim xnsmng As XmlNamespaceManager = New XmlNamespaceManager(xNavD.NameTable)
                                                If strNamespaces.Length > 0 Then
                                                    Dim ArNamespaces As String()
                                                    ' The attribute holds comma-separated entries such
                                                    ' as "xmlns:p=v". Only a comma after the first
                                                    ' character splits the list; otherwise the whole
                                                    ' value is one entry.
                                                    If strNamespaces.IndexOf(",") > 0 Then
                                                        ArNamespaces = strNamespaces.Split(","c)
                                                    Else
                                                        ReDim ArNamespaces(0)
                                                        ArNamespaces(0) = strNamespaces
                                                    End If
                                                    For idx = 0 To ArNamespaces.Length - 1
                                                        Dim ArSingle As String()
                                                        ArSingle = ArNamespaces(idx).Split("="c)
                                                        ' The prefix is whatever follows the first colon
                                                        ' left of "=". With no colon, IndexOf returns -1, so
                                                        ' "p=v" gives prefix "p". An entry without "="
                                                        ' leaves no second part, and the lookup throws into
                                                        ' the outer handler.
                                                        prefix = ArSingle(0).Substring(ArSingle(0).IndexOf(":") + 1)
                                                        urlPath = Jallavik.Cms.Common.EkConstants.RemoveQuotedValue(ArSingle(1))
                                                        ' Entries with an empty prefix or namespace value
                                                        ' are skipped rather than registered.
                                                        If Len(urlPath) > 0 And Len(prefix) > 0 Then
                                                            xnsmng.AddNamespace(prefix, urlPath)
                                                            prefix = ""
                                                            urlPath = ""
                                                        End If
                                                    Next
                                                    xNavD.MoveToRoot()
                                                    ' The data select runs from the document root, so it
                                                    ' must be an absolute or root-relative expression.
                                                    selNodes = xNavD.Select(dselect, xnsmng)
                                                Else
                                                    xNavD.MoveToRoot()
                                                    selNodes = xNavD.Select(dselect)
                                                End If
                                                If Not IsNothing(selNodes) Then
                                                    ' The iterator starts before its first node, so
                                                    ' MoveNext is called before each read of Current. If
                                                    ' a selected node lacks the value or caption node,
                                                    ' the lookup returns Nothing and the handler stops
                                                    ' filling options at that point.
                                                    For idx = 0 To selNodes.Count - 1
                                                        selNodes.MoveNext()
                                                        strHTML.Append("<option value=""" & selNodes.Current.SelectSingleNode(valuexpath, xnsmng).InnerXml & """>")
                                                        strHTML.Append(selNodes.Current.SelectSingleNode(captionxpath, xnsmng).InnerXml & "</option>")
                                                    Next
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        Else
                                            ' Each inline child must carry a value attribute,
                                            ' which becomes the option value; its inner text
                                            ' becomes the caption.
                                            For Each dlFieldNode In dlNode.ChildNodes
                                                strHTML.Append("<option value=""" & dlFieldNode.Attributes("value").Value & """>" & dlFieldNode.InnerText & "</option>")
                                            Next
                                        End If
                                        strHTML.Append("</select></td>")
                                        ' Selection rows, like boolean rows, fix _valuetype to
                                        ' exact_phrase and give _rangevalue2 an empty hidden
                                        ' value, so every row offers the same input names.
                                        strHTML.Append("<td><div id=""" & fields & "_div1"" style=""display:none""><input type=""hidden"" name=""" & fields & "_valuetype"" id=""" & fields & "_valuetype"" value=""exact_phrase"" /></div></td>" & vbCr & vbLf)
                                        strHTML.Append("<td><div id=""" & fields & "_div"" style=""display:none""><input type=""hidden"" name=""" & fields & "_rangevalue2"" id=""" & fields & "_rangevalue2"" value="""" /></div>")

                                        strHTML.Append("<input type=""hidden"" name=""" & fields & "_type"" id=""" & fields & "_type"" value=""selection"" /></td>" & vbCr & vbLf)
                                        strHTML.Append("</tr>" & vbCrLf)
                                    Case Else

                                        ' String rows offer only exact phrase or contains
                                        ' matching. _rangevalue2 is a hidden input, so only the
                                        ' first value can be typed.
                                        strHTML.Append("<td><select name=""" & fields & "_valuetype"" onchange=""javascript:enabledisablefields('" & fields & "')"">")
                                        strHTML.Append("<option value=""jallavik_none"">" & label_Select & "</option>")
                                        strHTML.Append("<option value=""exact_phrase"">" & label_Exact_Phrase & "</option>")

                                        strHTML.Append("<option value=""contains"">" & label_Contains & "</option></select></td>" & vbCr & vbLf)
                                        strHTML.Append("<td><div id=""" & fields & "_div1"" style=""display:none""><input type=""text"" size=""12"" name=""" & fields & "_rangevalue1"" id=""" & fields & "_rangevalue1"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div></td>" & vbCr & vbLf)
                                        strHTML.Append("<td><div id=""" & fields & "_div"" style=""display:none""><input type=""hidden"" size=""12"" name=""" & fields & "_rangevalue2"" id=""" & fields & "_rangevalue2"" value="""" onkeypress=""return EkIndexSearch.validateKey(event," & IIf(ShowCategories, "true", "false") & ");"" /></div>")
                                        strHTML.Append("<input type=""hidden"" name=""" & fields & "_type"" id=""" & fields & "_type"" value=""string"" /></td>")
                                        strHTML.Append("</tr>" & vbCrLf)
                                End Select

                            End If
                            ' The number advances for every indexed field except the root text
                            ' node, including fields whose type renders no value controls.
                            ' Those fields still have hidden name, xpath and id inputs and an
                            ' entry in tellara_list.
                            counter = counter + 1
                        End If
                    End If
                Next
                strHTML.Append("<tr><td colspan=""3"" align=""center"">")
                ' Both the image and the button call validateindexinput with the category flag;
                ' neither is a plain submit button.
                If ButtonImageSrc <> "" Then
                    strHTML.Append("<input name=""mysubmit"" type=""image"" class=""indexsearchbutton"" src=""" & ButtonImageSrc & """ onclick=""validateindexinput(" & IIf(ShowCategories, "true", "false") & ");""/>")
                Else
                    strHTML.Append("<input name=""mysubmit"" type=""button"" class=""indexsearchbutton"" value=""" & label_Submit & """ onclick=""validateindexinput(" & IIf(ShowCategories, "true", "false") & ");""/>")
                End If
                ' tellara_list tells the submit script which prefixes to read. Its order follows
                ' the configuration order, not the field list order.
                strHTML.Append("<input type=""hidden"" name=""tellara_list"" id=""tellara_list"" value=""" & fieldList & """/>")
                ' The value joins the current page's file name and the configuration ID, for
                ' example "search.aspx" and 12 give "search.aspx12". The input is left out when
                ' there is no current request.
                If Not HttpContext.Current Is Nothing AndAlso Not HttpContext.Current.Request Is Nothing Then
                    strHTML.Append("<input type=""hidden"" name=""ecmsearchpage"" id=""ecmsearchpage"" value=""" & System.IO.Path.GetFileName(HttpContext.Current.Request.CurrentExecutionFilePath) & XmlConfigID.ToString & """ size=""30"" maxlength=""32""/>")
                End If
                ' This input and ecmTaxonomySearch below are written empty and carry no value from
                ' the server.
                strHTML.Append("<input type=""hidden"" name=""ecmSelTaxCategory"" id=""ecmSelTaxCategory"" />")
                ' The clear button label comes from the message resource read at the start, and
                ' its click runs ClearSearch.
                strHTML.Append("<input name=""clearsearch"" id=""clearsearch"" class=""clearsearchbutton"" type=""button"" value=""" & ClearAllMsg & """ onclick=""ClearSearch();"" />")
                strHTML.Append("<input type=""hidden"" name=""ecmTaxonomySearch"" id=""ecmTaxonomySearch"" />")

                strHTML.Append("</td></tr></table></div>")
                ' The category panel starts hidden, and its tree container is empty. The heading
                ' text is fixed English, unlike the form labels passed as arguments.
                If ShowCategories Then
                    strHTML.Append("<div class=""jallavikSearch"">")
                    strHTML.Append("<div class=""searchWrapper"">")
                    strHTML.Append("<p id=""JallavikCategorySearchToggle"" style=""display:none;cursor:pointer;cursor:hand"" onclick=""JallavikToggleCategorySearch();"">Filter by Category</p>")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("<fieldset id=""JallavikCategorySearch"" style=""display:none;"">")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("<legend>")
                    strHTML.Append("Categories")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("</legend>")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("<div id =""divCategory"">")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("<div id =""divTreePane"">")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("</div>")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("</div>")
                    strHTML.Append(Environment.NewLine)
                    strHTML.Append("</fieldset>")
                    strHTML.Append("</div>")
                    strHTML.Append("</div>")
                End If
                ' An empty results container placed after the form.
                strHTML.Append("<div id=""__indexsearchresult"" class=""searchResults""> </div>")


                ' Reached only when the field list was loaded; the category panel and results
                ' container come after the form table.
                Return (strHTML.ToString())


            End If

        Catch
        End Try
        ' Reached when the field list is missing or when any exception in the main Try was
        ' discarded.
        Return ("")

    End Function

End Class
