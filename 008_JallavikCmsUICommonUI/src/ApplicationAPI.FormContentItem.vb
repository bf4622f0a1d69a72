' Renders a form content item as HTML, with optional prefilled field values, date selectors in
' place of calendar placeholders, and a client-side validation script. DisplayFormContentItem
' fetches the item and, when prefill is wanted, serializes submitted data for
' PrefillFormWithFieldData. It passes the markup through ProcessFormHtmlForOutput and wraps it
' with the pre and post form scripts. It then appends the script from
' BuildValidationScriptForForm. Failures come back as message text instead of being thrown, and
' ContentLanguage is reset to OriginalLanguageId after every render.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Modules

Partial Public Class ApplicationAPI
    Inherits Jallavik.Cms.UI.CommonUI.ApiSupport
    'Funcs for displaying forms

    Private Function BuildValidationScriptForForm(ByVal cRules As Collection) As String

        ' Builds one script block that declares per-rule JavaScript variables named by rule id,
        ' followed by an EkFmValidate(formObj) function. That function returns true when every
        ' field passes and false after alerting the first error message.
        Dim sB_FieldHtml As New System.Text.StringBuilder
        Dim id
        Dim iType
        Dim sJs
        Dim sErr
        Dim min
        Dim max
        Dim sType As String

        sB_FieldHtml.Length = 0
        ' The emitted code calls helpers such as isDigit and isRange that this script block does
        ' not define, so the external include is written ahead of it.
        sB_FieldHtml.Append("<script language=""JavaScript1.1"" type=""text/javascript"" src=""" & AppPath & "java/validation.js""></script>" & vbCrLf)
        sB_FieldHtml.Append("<script type=""text/javascript"" language=""javascript"">" & vbCrLf & "<!-- " & vbCrLf)

        ' Create variables to hold the js validation and error msgs
        If (Not (cRules Is Nothing)) Then
            ' sType is set only for types 2, 4 and 9, and it is read only inside the branch for
            ' those same types.
            sType = ""
            For Each r In cRules
                ' The id becomes the suffix of ekv_js, ekv_min, ekv_max and ekv_err. The generated
                ' loop later finds these variables by the digits in each element's ekv attribute.
                id = r("VALIDATION_ID")
                iType = r("VALIDATION_TYPE")
                min = r("MIN_VAL")
                max = r("MAX_VAL")
                sJs = r("VALIDATION_JSFUNCTION")
                sErr = r("VALIDATION_MESSAGE")
                If iType = 2 Then
                    sType = "isRange"
                ElseIf iType = 4 Then
                    sType = "isDateRange"
                ElseIf iType = 9 Then
                    sType = "isValidNumCharacters"
                End If
                ' For range-style rules with at least one bound, the expression is built here
                ' rather than taken from the stored function. For example, id 7, type 2, min "1"
                ' and max "10" yield ekv_js7='isRange(e.value,ekv_min7,ekv_max7)'. When both
                ' bounds are blank, the stored JavaScript text is used instead.
                If iType = 2 Or iType = 4 Or iType = 9 Then
                    If (Trim(min) <> "" Or Trim(max) <> "") Then
                        sB_FieldHtml.Append("var ekv_min" & id & "='" & JsString(min) & "';")
                        sB_FieldHtml.Append("var ekv_max" & id & "='" & JsString(max) & "';")
                        sB_FieldHtml.Append("var ekv_js" & id & "='" & sType & "(e.value,ekv_min" & id & ",ekv_max" & id & ")';" & ControlChars.CrLf)
                    Else
                        sB_FieldHtml.Append("var ekv_js" & id & "='" & sJs & "';" & ControlChars.CrLf)
                    End If
                Else
                    sB_FieldHtml.Append("var ekv_js" & id & "='" & sJs & "';" & ControlChars.CrLf)
                End If
                ' Every rule gets an error variable, whichever expression branch was taken.
                sB_FieldHtml.Append("var ekv_err" & id & "='" & JsString(sErr) & "';" & ControlChars.CrLf)
            Next
        End If

        sB_FieldHtml.Append("function EkFmValidate(formObj){ " & vbCrLf)
        sB_FieldHtml.Append("	var strError=''; var e=null;" & vbCrLf)
        ' Build loop to check all fields and exit on first failed validation
        If Not (cRules Is Nothing) Then
            ' With no rules the field loop is left out, so only the custom validator below can
            ' produce an error.
            If (cRules.Count > 0) Then
                sB_FieldHtml.Append("	for (var i=0; i < formObj.elements.length; i++){" & vbCrLf)
                sB_FieldHtml.Append("		e = formObj.elements[i];" & vbCrLf)
                sB_FieldHtml.Append("		if (e.getAttribute('ekv')){" & vbCrLf)
                sB_FieldHtml.Append("			if (isDigit(e.getAttribute('ekv'))){" & vbCrLf)
                ' The inner eval reads the variable ekv_js<id> to get the expression text. The
                ' outer eval runs that text, in which e is the current element.
                sB_FieldHtml.Append("				var retVal = eval((eval('ekv_js'+e.getAttribute('ekv'))));" & vbCrLf)
                sB_FieldHtml.Append("				if (!retVal){" & vbCrLf)
                sB_FieldHtml.Append("					strError += eval('ekv_err'+e.getAttribute('ekv'));" & vbCrLf)
                ' Stopping at the first failure leaves e pointing at the failing element, so the
                ' scroll and focus code below acts on it.
                sB_FieldHtml.Append("					break; " & vbCrLf)
                sB_FieldHtml.Append("				}" & vbCrLf)
                sB_FieldHtml.Append("			}" & vbCrLf)
                sB_FieldHtml.Append("		}" & vbCrLf)
                sB_FieldHtml.Append("	}" & vbCrLf)
            End If
        End If
        ' The custom validator runs only when the built-in checks found nothing. It returns an
        ' element whose title becomes the message, and that element also replaces e for focusing.
        sB_FieldHtml.Append("if (strError=='' && 'function' == typeof design_validateHtmlForm) {" & vbCrLf)
        ' Pass to any type of custom form validation routines
        sB_FieldHtml.Append(" e = design_validateHtmlForm(formObj);" & vbCrLf)
        sB_FieldHtml.Append(" if (e) { strError = e.title; }" & vbCrLf)
        sB_FieldHtml.Append("}" & vbCrLf)

        ' Now evaluate any errors
        sB_FieldHtml.Append("	if (strError==''){return true;}" & vbCrLf)
        sB_FieldHtml.Append("	else {" & vbCrLf)
        sB_FieldHtml.Append("		alert(strError);" & vbCrLf)
        sB_FieldHtml.Append("		if ('function' == typeof e.scrollIntoView || 'object' == typeof e.scrollIntoView) e.scrollIntoView();" & vbCrLf)
        ' Focus is given only when design_canElementReceiveFocus approves it. When that function
        ' is not defined, focus is given unconditionally.
        sB_FieldHtml.Append("		if ('function' == typeof design_canElementReceiveFocus) {" & vbCrLf)
        sB_FieldHtml.Append("         if (design_canElementReceiveFocus(e)) e.focus();" & vbCrLf)
        sB_FieldHtml.Append("     } else { e.focus(); }" & vbCrLf)
        sB_FieldHtml.Append("		return false;" & vbCrLf)
        sB_FieldHtml.Append("	}" & vbCrLf)
        sB_FieldHtml.Append("}" & vbCrLf)
        ' The HTML comment markers around the script body hide it from browsers that do not run
        ' scripts.
        sB_FieldHtml.Append(ControlChars.CrLf & "// --> " & vbCrLf & "</script>" & vbCrLf)

        BuildValidationScriptForForm = sB_FieldHtml.ToString()

    End Function
    ''' <summary>
    ''' Works in two XSLT passes. The form markup is transformed by DesignToEntryXSLT.xslt into a
    ''' stylesheet, and that stylesheet is then applied to DataXml. rootXPath selects the Data of
    ''' the first SubmittedData node, and fieldlistXPath is added only when UseFieldList is true.
    ''' </summary>
    Private Function PrefillFormWithFieldData(ByVal FormHtml As String, ByVal DataXml As String, Optional ByVal UseFieldList As Boolean = False) As String
        Dim ReturnHtml As String = ""
        Dim XsltString As String = ""
        Dim args As System.Xml.Xsl.XsltArgumentList = New System.Xml.Xsl.XsltArgumentList

        args = New System.Xml.Xsl.XsltArgumentList
        args.AddParam("rootXPath", String.Empty, "/Form/SubmittedData[1]/Data")
        args.AddParam("PrefillDataXslt", String.Empty, "true")
        If (UseFieldList) Then
            args.AddParam("fieldlistXPath", String.Empty, "/Form/ektdesignpackage_list/fieldlist")
        End If
        Dim aModule As EkModule = Me.EkModuleRef

        Try
            ' Both inputs must be non-empty; otherwise the form markup is returned unchanged.
            If (Len(FormHtml) > 0) And (Len(DataXml) > 0) Then
                ' Without a valid HTTP context XsltString stays empty, because MapPath needs the
                ' current request.
                If EkFunctions.IsContextValid() Then
                    XsltString = EkFunctions.XSLTransform(FormHtml, System.Web.HttpContext.Current.Server.MapPath(Me.AppPath & "ContentDesigner/DesignToEntryXSLT.xslt"), True, False, args, True, Nothing)
                End If
                ReturnHtml = XSLTransform(DataXml, XsltString, False, False, Nothing, False, True)
            Else
                'just show the form
                ReturnHtml = FormHtml
            End If

        Catch ex As Exception
            ' A transform failure returns the exception message in place of the form HTML.
            ReturnHtml = ex.Message
        End Try
        Return ReturnHtml
    End Function
    ''' <summary>
    ''' Returns the rendered form. When a logged-in user is not in site preview, the form is wrapped
    ''' in the content toolbar.
    ''' </summary>
    Public Function DisplayFormContentItem(ByVal Id As Long, ByVal FormId As Long, ByVal FormTagReqd As Boolean, Optional ByVal SearchHighlightPrams As Collection = Nothing,
                                           Optional ByVal IsPoll As Boolean = False, Optional ByVal Autofill As Boolean = False,
                                           Optional ByVal PrefillFormFieldData As FormFieldDataItem() = Nothing,
                                           Optional ByVal FieldList As FormFieldList = Nothing) As String

        Dim cRules As Collection = Nothing
        Dim contentId As Object = 0
        Dim aModule As EkModule = Me.EkModuleRef
        ' The rules are fetched outside the Try, so an exception here reaches the caller instead
        ' of becoming message text.
        cRules = aModule.GetAllRules(FormId, contentId)

        Try
            Dim sB_OutHtml As New System.Text.StringBuilder
            Dim oContent As ApiSupport.ShowContentResult = ShowContent(Id, CmsPreview)
            ' A content error is turned into an exception so the Catch below returns it as the
            ' output.
            If oContent.ErrorMessage.Length <> 0 Then
                Throw New Exception(oContent.ErrorMessage)
            End If

            ' When no item is found, the pre and post scripts are skipped, but the validation
            ' script is still appended.
            If oContent.Item IsNot Nothing Then
                Dim strHtml As String
                If ((Autofill = True) Or (Not IsNothing(PrefillFormFieldData)) Or (Not IsNothing(FieldList))) Then
                    Dim strSerializedFormData As String

                    ' Explicit prefill data takes precedence over Autofill. Autofill alone loads
                    ' the last submission, and every other prefill case serializes one submission
                    ' built here.
                    If ((Autofill = True) And (IsNothing(PrefillFormFieldData))) Then
                        strSerializedFormData = aModule.GetLastSubmittedFormDataXml(FormId, FieldList)
                    Else
                        ' VB bounds are inclusive, so this array has exactly one element.
                        Dim arrSubData(0) As FormSubmittedData
                        arrSubData(0) = New FormSubmittedData
                        With arrSubData(0)
                            .DateSubmitted = DateTime.UtcNow
                            If (Not IsNothing(PrefillFormFieldData)) Then
                                .DataItems = PrefillFormFieldData
                            Else
                                ' When only FieldList was supplied, the submission carries an
                                ' empty item array.
                                .DataItems = New FormFieldDataItem() {}
                            End If
                            .UserId = 0
                            .FormDataID = -1
                        End With

                        Dim fDataTmp As New FormData
                        fDataTmp.Id = FormId
                        fDataTmp.Title = oContent.Item.Title
                        fDataTmp.Description = ""
                        strSerializedFormData = aModule.SerializeFormData(fDataTmp, arrSubData, FieldList)
                    End If
                    ' The field list XPath is passed only when a FieldList was given.
                    strHtml = PrefillFormWithFieldData(oContent.Item.Html, strSerializedFormData, (Not IsNothing(FieldList)))
                    ' Calendar replacement runs on the prefilled markup.
                    strHtml = ProcessFormHtmlForOutput(strHtml)
                Else
                    strHtml = ProcessFormHtmlForOutput(oContent.Item.Html)
                End If

                sB_OutHtml.Length = 0
                sB_OutHtml.Append(BuildPreScriptForForm(FormId, FormTagReqd))
                sB_OutHtml.Append(FindHighlight(strHtml, SearchHighlightPrams))
                sB_OutHtml.Append(BuildPostScriptForForm(FormId, FormTagReqd))
            End If
            ' Appended even when the content item was Nothing.
            sB_OutHtml.Append(BuildValidationScriptForForm(cRules))

            If (UserId > 0 And SitePreview = 0) Then
                ' The toolbar is late bound, so its members are resolved at run time.
                Dim toolbar As Object = CreateToolbarObj()

                toolbar.MenuContent.Append("<!--Jallavik CMS Content Block-->")
                toolbar.MenuContent.Append(sB_OutHtml.ToString())
                toolbar.MenuContent.Append("<!--/Jallavik CMS Content Block-->")
                toolbar.ObjectInformation.ObjectTitle = oContent.Item.Title
                toolbar.ObjectInformation.FolderId = oContent.Item.FolderID
                toolbar.ObjectInformation.ObjectType = oContent.Item.ContentType
                toolbar.ObjectInformation.ObjectId = Id

                If (IsPoll) Then
                    ' Each poll gets its own menu GUID derived from its content id.
                    toolbar.SetMenuGuid = "CustomGuid" & Convert.ToString(Id)
                End If
                If oContent.Item.ContentLanguage = Convert.ToInt32(GetCookieValue("SiteLanguage")) Then
                    toolbar.ObjectInformation.ObjectLanguage = oContent.Item.ContentLanguage
                ElseIf Convert.ToString(oContent.Item.ContentLanguage) <> "" Then
                    toolbar.ObjectInformation.ObjectLanguage = oContent.Item.ContentLanguage
                ElseIf Me.EnableMultilingual = 0 Then
                    toolbar.ObjectInformation.ObjectLanguage = Me.DefaultContentLanguage
                Else
                    Throw New Exception(oContent.ErrorMessage)
                End If

                ' The final value is the content's own language, whatever the branch above
                ' assigned.
                toolbar.ObjectInformation.ObjectLanguage = oContent.Item.ContentLanguage

                If IsPoll Then
                    toolbar.DisplayType.DisplayType = toolbar.DisplayType.Poll
                Else
                    toolbar.DisplayType.DisplayType = toolbar.DisplayType.Form
                End If

                DisplayFormContentItem = toolbar.Render()

            Else
                DisplayFormContentItem = sB_OutHtml.ToString()
            End If
        Catch ex As Exception
            ' The exception message becomes the output. Finally still runs before the function
            ' exits.
            DisplayFormContentItem = ex.Message
            Exit Function
        Finally
            ' Runs on success and on error, so a language switch made while loading content does
            ' not leak into later calls.
            ContentLanguage = OriginalLanguageId
        End Try

    End Function
    ''' <summary>
    ''' Copies the HTML through a StringBuilder. Each
    ''' &lt;ektdesignns_calendar&gt;...&lt;/ektdesignns_calendar&gt; block is replaced with the date
    ''' selector markup from EkDTSelectorRef, and editing attributes are removed afterwards.
    ''' </summary>
    Private Function ProcessFormHtmlForOutput(ByVal strHtml As String) As String
        Dim strField As String = Nothing
        Dim sb As New System.Text.StringBuilder
        Dim mindex As Integer
        Dim minEndDtSelector As Integer
        Dim startPosition As Integer
        Dim EkDateTimeObj As EkDTSelector
        Dim needDateTimeJs As Boolean
        EkDateTimeObj = Me.EkDTSelectorRef
        needDateTimeJs = False
        startPosition = 0
        Do
            mindex = strHtml.IndexOf("<ektdesignns_calendar", startPosition)
            If (-1 <> mindex) Then
                sb.Append(strHtml.Substring(startPosition, mindex - startPosition))
                ' If a block has no closing tag, the scan moves one character past its start and
                ' searches again.
                minEndDtSelector = strHtml.IndexOf("</ektdesignns_calendar>", mindex)
                If (-1 <> minEndDtSelector) Then
                    ' Moves the end index past the closing tag. For example, a block starting at
                    ' 100 with its closing tag at 150 ends at 173, giving a fragment of length 73.
                    minEndDtSelector += Len("</ektdesignns_calendar>")
                    Dim dt As DateTime = Nothing
                    Dim sb_attributes As New System.Text.StringBuilder
                    Try
                        ' The fragment is parsed as standalone XML, and only the attributes listed
                        ' below are carried into the span.
                        Dim SR As New System.IO.StringReader(strHtml.Substring(mindex, minEndDtSelector - mindex))
                        Dim xmlRdr As New System.Xml.XmlTextReader(SR)

                        xmlRdr.MoveToContent()
                        ' The name attribute sets the selector's form element and is not copied
                        ' into the span attributes.
                        If (xmlRdr.MoveToAttribute("name") AndAlso xmlRdr.ReadAttributeValue()) Then
                            EkDateTimeObj.formElement = Convert.ToString(xmlRdr.Value)
                        End If
                        If (xmlRdr.MoveToAttribute("ektdesignns_name") AndAlso xmlRdr.ReadAttributeValue()) Then
                            sb_attributes.Append(XmlAttribute("ektdesignns_name", Convert.ToString(xmlRdr.Value)))
                        End If
                        If (xmlRdr.MoveToAttribute("ektdesignns_nodetype") AndAlso xmlRdr.ReadAttributeValue()) Then
                            sb_attributes.Append(XmlAttribute("ektdesignns_nodetype", Convert.ToString(xmlRdr.Value)))
                        End If
                        ' datavalue wins over value, and it is written out as both datavalue and
                        ' value.
                        If (xmlRdr.MoveToAttribute("datavalue") AndAlso xmlRdr.ReadAttributeValue()) Then
                            If (0 < Len(xmlRdr.Value)) Then
                                ' An empty value leaves dt as Nothing, which for DateTime is its
                                ' default value.
                                dt = Convert.ToDateTime(xmlRdr.Value)
                            End If
                            sb_attributes.Append(XmlAttribute("datavalue", Convert.ToString(xmlRdr.Value)))
                            sb_attributes.Append(XmlAttribute("value", Convert.ToString(xmlRdr.Value)))
                        ElseIf (xmlRdr.MoveToAttribute("value") AndAlso xmlRdr.ReadAttributeValue()) Then
                            If (0 < Len(xmlRdr.Value)) Then
                                dt = Convert.ToDateTime(xmlRdr.Value)
                            End If
                            sb_attributes.Append(XmlAttribute("value", Convert.ToString(xmlRdr.Value)))
                        End If
                        If (xmlRdr.MoveToAttribute("title") AndAlso xmlRdr.ReadAttributeValue()) Then
                            sb_attributes.Append(XmlAttribute("title", Convert.ToString(xmlRdr.Value)))
                        End If
                        If (xmlRdr.MoveToAttribute("ektdesignns_validation") AndAlso xmlRdr.ReadAttributeValue()) Then
                            sb_attributes.Append(XmlAttribute("ektdesignns_validation", Convert.ToString(xmlRdr.Value)))
                        End If
                        If (xmlRdr.MoveToAttribute("onblur") AndAlso xmlRdr.ReadAttributeValue()) Then
                            sb_attributes.Append(XmlAttribute("onblur", Convert.ToString(xmlRdr.Value)))
                        End If
                        If (xmlRdr.MoveToAttribute("ektdesignns_invalidmsg") AndAlso xmlRdr.ReadAttributeValue()) Then
                            sb_attributes.Append(XmlAttribute("ektdesignns_invalidmsg", Convert.ToString(xmlRdr.Value)))
                        End If
                    Catch ex As Exception

                    End Try
                    ' The single selector object is reused for every calendar, so each of these
                    ' properties is overwritten per block. A failed parse or date conversion keeps
                    ' whatever attributes were gathered before the failure.
                    EkDateTimeObj.SpanAttributes = sb_attributes.ToString()
                    EkDateTimeObj.targetDate = dt
                    strField = EkDateTimeObj.displayCultureDate(True)
                    sb.Append(strField)
                    needDateTimeJs = True

                    ' Scanning resumes right after the replaced block.
                    startPosition = minEndDtSelector
                Else
                    startPosition = mindex + 1
                End If
            Else
                'finish up by adding in the remainder of the html
                sb.Append(strHtml.Substring(startPosition))
            End If
        Loop Until (-1 = mindex)

        sb.Replace("contenteditable=""true""", "")
        sb.Replace("unselectable=""off""", "")

        If needDateTimeJs Then
            ' The calendar display script is prepended only when at least one block was replaced.
            sb.Insert(0, "<script language=""JavaScript"" type=""text/javascript"" src=""" & AppPath & "java/internCalendarDisplayFuncs.js""></script>" & vbCrLf)
        End If
        ProcessFormHtmlForOutput = sb.ToString()

    End Function
End Class
