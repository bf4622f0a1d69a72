Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.ToolBar
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Modules

Partial Public Class ApplicationAPI
    Inherits ApiSupport


#Region "Form Block Build functions"
    ''' <summary>
    ''' Renders a form block as HTML. The shared entry point loads the form's definition and decides
    ''' whether the request is a submission. If it is, it records the submission through the module
    ''' API and returns the form's response teaser; otherwise it returns the form, or the last
    ''' response once the submission limit is reached. BuildPreScriptForForm writes a hidden
    ''' "ApplicationAPI"+id field, and ecmFormBlock looks for that same field in the posted data to
    ''' detect a submission. Posted values come either from an XML-like field-post string or from
    ''' the request's form collection, and each source is turned into a FormFieldDataItem array. In
    ''' poll context, for a logged-in user outside preview, the output is also wrapped in a toolbar
    ''' menu.
    ''' </summary>
    Private Function BuildPreScriptForForm(ByVal request As Jallavik.Cms.FormRequestData, ByVal data As Jallavik.Cms.FormData) As String
        Dim strReturn As String
        Dim content As System.Text.StringBuilder
        Dim formId As String = ""
        content = New System.Text.StringBuilder
        content.Length = 0
        ' The request id names both the form element and the hidden marker field, so id 42 gives
        ' "myform42" and "ApplicationAPI42".
        formId = request.Id.ToString
        ' The opening tag is written only when TagRequired is set, and BuildPostScriptForForm
        ' writes the closing tag under the same flag, so both calls need the same request. The
        ' onsubmit handler calls EkFmValidate, which BuildValidationScriptForForm emits.
        If request.TagRequired Then
            content.Append("<form id=""" & "myform" & formId.ToString() & """ name=""" & "myform" & formId.ToString() & _
                           """ action=""#""  onsubmit=""return EkFmValidate(this);"" method=""post"">" & vbCrLf)
        End If
        ' ecmFormBlock treats a non-empty value under this name in the posted data as a
        ' submission. CopyRequestFormToSubmittedData drops keys starting with "applicationapi", so
        ' this marker is never stored as a field.
        content.Append("<input type=""hidden"" id=""" & "ApplicationAPI" & formId.ToString() & """ name=""" & "ApplicationAPI" & formId.ToString() & """ value=""postback"" />" & vbCrLf)
        ' data may be Nothing, in which case the hidden fields carry default values.
        content.Append(BuildDefaultHiddenFields(data))
        strReturn = content.ToString()
        Return strReturn
    End Function

    ''' <summary>
    ''' Emits five hidden inputs with the form's id, title, description, language and last edit
    ''' date. The values are inserted into the attribute text exactly as given.
    ''' </summary>
    Private Function BuildDefaultHiddenFields(ByVal data As Jallavik.Cms.FormData) As String
        Dim strReturn As String = ""
        Dim formId As Long = 0
        Dim title As String = ""
        Dim description As String = ""
        ' These defaults are used only when data is Nothing: id 0, empty strings, and this
        ' language number.
        Dim languageId As Integer = 1033
        Dim lastEditDate As String = ""
        Dim content As System.Text.StringBuilder

        If (data IsNot Nothing) Then
            formId = data.Id
            title = data.Title
            description = data.Description
            languageId = data.LanguageId
            lastEditDate = data.LastEditDate
        End If

        content = New System.Text.StringBuilder
        content.Length = 0
        content.Append("<input type=""hidden"" name=""TellaraFormId"" value=""" & formId & """ />" & vbCrLf)
        content.Append("<input type=""hidden"" name=""TellaraFormTitle"" value=""" & title & """ />" & vbCrLf)
        content.Append("<input type=""hidden"" name=""TellaraFormDescription"" value=""" & description & """ />" & vbCrLf)
        content.Append("<input type=""hidden"" name=""TellaraFormLang"" value=""" & languageId & """ />" & vbCrLf)
        content.Append("<input type=""hidden"" name=""TellaraFormPublishDate"" value=""" & lastEditDate & """ />" & vbCrLf)
        strReturn = content.ToString()
        Return strReturn
    End Function

    ''' <summary>
    ''' Build the Form Properties (validations) and Form Submission javascripts
    ''' </summary>
    ''' <param name="rules"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BuildValidationScriptForForm(ByVal rules() As Jallavik.Cms.FormValidationData) As String
        ' Each rule becomes a set of global JavaScript variables keyed by its Id: ekv_js<id> holds
        ' an expression as a string, and ekv_err<id> holds the message. Range-type rules with
        ' limits also get ekv_min<id> and ekv_max<id>. EkFmValidate later finds elements whose ekv
        ' attribute holds a rule id and evaluates the matching ekv_js string.
        Dim id As Long = 0
        Dim index As Integer = 0
        ' These are typed as Object, so comparisons such as type = 2 and Trim(min) are resolved by
        ' late binding.
        Dim jscall, type, min, max, msg As Object
        Dim strReturn As String = ""
        Dim content As New System.Text.StringBuilder

        ' The script include is added only when at least one rule exists. That is also the only
        ' case in which the emitted script calls isRange, isDateRange, isValidNumCharacters or
        ' isDigit.
        If rules IsNot Nothing AndAlso rules.Length > 0 Then
            content.AppendLine("<script language=""JavaScript1.1"" type=""text/javascript"" src=""" & AppPath & "java/validation.js""></script>")
        End If

        ' The script body is wrapped in an HTML comment marker, which is closed by the "// -->"
        ' line at the end.
        content.Append("<script type=""text/javascript"" language=""javascript"">" & vbCrLf & "<!-- " & vbCrLf)

        If rules IsNot Nothing Then
            ' The variable is declared outside the loop, so it keeps its previous value. It is
            ' only read for types 2, 4 and 9, right after one of the branches below has set it.
            Dim formvalidation As String = ""
            For index = 0 To rules.Length - 1
                id = rules(index).Id
                type = rules(index).Type
                min = rules(index).MinVal
                max = rules(index).MaxVal
                jscall = rules(index).JsCall
                msg = rules(index).Message

                ' Types 2, 4 and 9 select a named range check. Every other type uses the rule's
                ' JsCall text directly.
                If type = 2 Then ' drange
                    formvalidation = "isRange"
                ElseIf type = 4 Then ' DateRanage 
                    formvalidation = "isDateRange"
                ElseIf type = 9 Then ' Valid Number of Characters
                    formvalidation = "isValidNumCharacters"
                End If
                If (type = 2 Or type = 4 Or type = 9) Then
                    ' Example: rule id 7, type 2, min "1", max "10" emits ekv_min7='1',
                    ' ekv_max7='10' and ekv_js7='isRange(e.value,ekv_min7,ekv_max7)'. When both
                    ' limits are blank, the JsCall text is used instead. The e in the expression
                    ' is the element variable that is in scope inside EkFmValidate when the string
                    ' is evaluated.
                    If (Trim(min) <> "" Or Trim(max) <> "") Then
                        content.Append("var ekv_min" & id & "='" & JsString(min) & "';")
                        content.Append("var ekv_max" & id & "='" & JsString(max) & "';")
                        content.Append("var ekv_js" & id & "='" & formvalidation & "(e.value,ekv_min" & id & ",ekv_max" & id & ")';" & vbCrLf)
                    Else
                        ' JsCall is written between the quotes without passing through JsString,
                        ' so its text becomes the expression string as it stands.
                        content.Append("var ekv_js" & id & "='" & jscall & "';" & vbCrLf)
                    End If
                Else
                    content.Append("var ekv_js" & id & "='" & jscall & "';" & vbCrLf)
                End If
                ' The message goes through JsString before being placed in quotes, and it is what
                ' alert shows when this rule fails.
                content.Append("var ekv_err" & id & "='" & JsString(msg) & "';" & vbCrLf)

            Next
        End If
        ' Returns true to let the submit proceed and false to cancel it.
        content.AppendLine("function EkFmValidate(formObj) {")
        content.AppendLine(vbTab & "var strError=''; var e=null;")
        If Not rules Is Nothing AndAlso rules.Length > 0 Then
            ' The inner eval fetches the expression string stored in ekv_js<n>, and the outer eval
            ' runs it with e bound to the current element. The first failure appends its message
            ' and breaks out of the loop, which leaves e on the failing element for the scroll and
            ' focus below.
            content.Append(vbTab & "for (var i=0; i < formObj.elements.length; i++){" & vbCrLf)
            content.Append(vbTab & vbTab & "e = formObj.elements[i];" & vbCrLf)
            content.Append(vbTab & vbTab & "if (e.getAttribute('ekv')){" & vbCrLf)
            content.Append(vbTab & vbTab & vbTab & "if (isDigit(e.getAttribute('ekv'))){" & vbCrLf)
            content.Append(vbTab & vbTab & vbTab & vbTab & "var retVal = eval((eval('ekv_js'+e.getAttribute('ekv'))));" & vbCrLf)
            content.Append(vbTab & vbTab & vbTab & vbTab & "if (!retVal){" & vbCrLf)
            content.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "strError += eval('ekv_err'+e.getAttribute('ekv'));" & vbCrLf)
            content.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "break; " & vbCrLf)
            content.Append(vbTab & vbTab & vbTab & vbTab & "}" & vbCrLf)
            content.Append(vbTab & vbTab & vbTab & "}" & vbCrLf)
            content.Append(vbTab & vbTab & "}" & vbCrLf)
            content.Append(vbTab & "}" & vbCrLf)
        Else
            ' When there are no rules, validation is handed entirely to a global SmartForm
            ' onsubmitForm handler if one exists. Its result is returned at once and the checks
            ' below are skipped.
            content.AppendLine("if (""object"" == typeof Jallavik && Jallavik && Jallavik.SmartForm && ""function"" == typeof Jallavik.SmartForm.onsubmitForm) {")
            content.AppendLine("    return Jallavik.SmartForm.onsubmitForm(formObj);")
            content.AppendLine("}")
        End If
        ' An optional design_validateHtmlForm hook runs only when no rule has failed. It returns
        ' the offending element, and that element's title becomes the message.
        content.AppendLine("if (strError=='' && 'function' == typeof design_validateHtmlForm) {")
        content.AppendLine(" e = design_validateHtmlForm(formObj);")
        content.AppendLine(" if (e) { strError = e.title; }")
        content.AppendLine("}")
        content.AppendLine(vbTab & "if (strError==''){return true;}")
        content.AppendLine(vbTab & "else {")
        content.AppendLine(vbTab & vbTab & "alert(strError);")
        ' At this point e is the element that caused the error, whether it came from the rule loop
        ' or from the design hook. It is scrolled into view, and it is focused unless
        ' design_canElementReceiveFocus exists and refuses.
        content.AppendLine(vbTab & vbTab & "if ('function' == typeof e.scrollIntoView || 'object' == typeof e.scrollIntoView) e.scrollIntoView();")
        content.AppendLine(vbTab & vbTab & "if ('function' == typeof design_canElementReceiveFocus) {")
        content.AppendLine("         if (design_canElementReceiveFocus(e)) e.focus();")
        content.AppendLine("     } else { e.focus(); }")
        content.AppendLine(vbTab & vbTab & "return false;")
        content.AppendLine(vbTab & "}")
        content.AppendLine("}")
        content.AppendLine("// --> ")
        content.AppendLine("</script>")
        strReturn = content.ToString()
        Return strReturn
    End Function

    ''' <summary>
    ''' Closes the form only when TagRequired is set, matching BuildPreScriptForForm; otherwise it
    ''' returns an empty string.
    ''' </summary>
    Private Function BuildPostScriptForForm(ByVal request As Jallavik.Cms.FormRequestData) As String
        Dim strReturn As String = ""
        If request.TagRequired Then
            strReturn = "</form>"
        End If

        Return strReturn
    End Function

#End Region

    ''' <summary>
    ''' Displays the Vesion of the Form that is active.
    ''' </summary>
    ''' <param name="Formid"></param>
    ''' <param name="FormTagReqd"></param>
    ''' <param name="FormFieldPost"></param>
    ''' <param name="SearchHighlightPrams"></param>
    ''' <param name="PostBack"></param>
    ''' <param name="IsPoll"></param>
    ''' <returns>HTMl content of Form Block if SUCCESS OR Error Message </returns>
    ''' <remarks></remarks>
    ''' <example>
    ''' <code lang="VBScript">
    ''' Dim objApi as New ApplicationAPI()
    ''' 'Creates a Form Data Input Box
    ''' Response.write(objApi.ecmFormBlock("355326"))
    ''' </code>
    ''' </example>
    Public Function ecmFormBlock(ByVal Formid As Long, Optional ByVal FormTagReqd As Boolean = False, Optional ByVal FormFieldPost As String = "", Optional ByVal SearchHighlightPrams As Microsoft.VisualBasic.Collection = Nothing, Optional ByVal PostBack As Jallavik.Cms.Common.EkEnumeration.DefaultOrBool = Jallavik.Cms.Common.EkEnumeration.DefaultOrBool.Yes, Optional ByVal IsPoll As Boolean = False, Optional ByVal FormPostBackData As Specialized.NameValueCollection = Nothing) As String
        ' This overload forwards its arguments with no prefill data and no field list.
        Return ecmFormBlock(Formid, FormTagReqd, FormFieldPost, SearchHighlightPrams, PostBack, IsPoll, FormPostBackData, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' Returns the HTML for the form, or for its response. Any exception is caught and its message
    ''' becomes the returned text.
    ''' </summary>
    Public Function ecmFormBlock(ByVal Formid As Long, ByVal FormTagReqd As Boolean, ByVal FormFieldPost As String, ByVal SearchHighlightPrams As Microsoft.VisualBasic.Collection, ByVal PostBack As Jallavik.Cms.Common.EkEnumeration.DefaultOrBool, ByVal IsPoll As Boolean, ByVal FormPostBackData As Specialized.NameValueCollection, ByVal PrefillFormFieldData As FormFieldDataItem(), ByVal FieldList As FormFieldList) As String
        Dim m_refContentApi As Jallavik.Cms.Content.EkContent
        Dim formData As Collection
        Dim formSubmData As FormSubmittedData
        Dim msg As String = ""

        Dim objTr As Jallavik.Cms.Common.TeasersRequest = Nothing
        Dim objTResult As ApiSupport.TeaserResult = Nothing
        Dim intNumberOfSubmsAllowed As Long = 0
        Dim intNumberOfSubmsByUser As Long = 0
        Dim strCookieName As String

        Dim strReturn As String
        Dim cookie As System.Web.HttpCookie
        Dim bIsDB As Boolean = False
        Dim bIsExpired As Boolean = False
        Dim strTeaser As String = ""
        Dim bDoAutoFill As Boolean = False
        Dim oldlang As Integer = Nothing
        Dim dynamicId As String = ""


        Try
            InitEcm()
            Dim m_refModuleApi As Jallavik.Cms.Modules.EkModule = Me.EkModuleRef

            ' When no posted data is supplied and an HTTP context exists, the current request's
            ' form collection is used.
            If (FormPostBackData Is Nothing) AndAlso (EkFunctions.IsContextValid()) Then
                FormPostBackData = HttpContext.Current.Request.Form()
            End If

            ' The result is cleared first, so the early exit below returns an empty string when
            ' the form is not found.
            ecmFormBlock = ""
            strReturn = ""

            formData = m_refModuleApi.GetFormById(Formid)
            If formData.Count = 0 Then
                Exit Function
            End If

            ' The FormData string can carry ",$" followed by the number of submissions allowed;
            ' for example "...,$3" gives 3. Without the marker the limit stays 0, which the checks
            ' below treat as unlimited.
            Dim Display As String = formData("FormData").ToString
            Dim iIdSpot As Int32 = Display.IndexOf(",$")
            If iIdSpot > -1 Then
                intNumberOfSubmsAllowed = CType(Display.Substring(iIdSpot + 2), Long)
            End If

            bDoAutoFill = CBool(formData("Autofill"))
            ' The cookie name is the form id, with the poll revision appended when one exists (for
            ' example "355326_2"). A new revision therefore starts a fresh cookie count.
            strCookieName = Formid.ToString()
            If Len(formData("PollRev")) > 0 Then
                strCookieName &= "_" & formData("PollRev").ToString()
            End If

            ' For database-backed storage and a logged-in user, the submission count comes from
            ' the server and autofill stays on only if the user has submitted before. In every
            ' other case autofill is turned off and the count is read from the cookie.
            If ((m_refModuleApi.IsEmailOrDb(Display) = "db") Or (m_refModuleApi.IsEmailOrDb(Display) = "both")) And (Me.UserId > 0) Then
                bIsDB = True
                'retrieve the poll dynamically id to make a proper key for the number of submissions of a user.
                If (EkFunctions.DoesKeyExist(formData, "ContentHtml")) Then
                    Dim strHeader As String = "<ektdesignns_choices id="""
                    Dim iStrIdBegin As Int32 = -1
                    Dim iStrIdEnd As Int32 = -2
                    ' The search runs on lowercased HTML and takes the text between the id
                    ' attribute's opening quote and the next quote. For example,
                    ' '<ektdesignns_choices id="Q1"' yields "q1".
                    iStrIdBegin = formData("ContentHtml").ToString.ToLower.IndexOf(strHeader)
                    If iStrIdBegin > -1 Then
                        iStrIdBegin = iStrIdBegin + strHeader.Length
                        iStrIdEnd = formData("ContentHtml").ToString.ToLower.IndexOf("""", iStrIdBegin)
                        If (iStrIdEnd > -1) Then
                            dynamicId = formData("ContentHtml").ToString.ToLower.Substring(iStrIdBegin, iStrIdEnd - iStrIdBegin)
                        End If
                    End If

                End If
                intNumberOfSubmsByUser = m_refModuleApi.GetFormSubmissionCountById(Formid, dynamicId)
                bDoAutoFill = bDoAutoFill And (intNumberOfSubmsByUser > 0)
            Else
                bDoAutoFill = False
                If (EkFunctions.IsContextValid()) AndAlso (Not HttpContext.Current.Request.Cookies.Get(strCookieName) Is Nothing) Then
                    cookie = HttpContext.Current.Request.Cookies(strCookieName)
                    ' Reads the cookie's first value, which is the NumberSubmissions value written
                    ' further down.
                    intNumberOfSubmsByUser = Convert.ToInt32(cookie.Values(0))
                End If
            End If

            ' The form counts as expired only when EndDate is non-empty, the query string has
            ' "showreport", the end date has passed, and EndDateAction equals 2.
            If formData.Contains("EndDate") AndAlso (Not formData("EndDate") Is Nothing) AndAlso (formData("EndDate").ToString() <> "") Then
                If ((EkFunctions.IsContextValid()) AndAlso (HttpContext.Current.Request.QueryString("showreport") IsNot Nothing)) And ((formData("EndDate") < DateTime.UtcNow) And (2 = formData("EndDateAction"))) Then
                    bIsExpired = True
                End If
            End If
            ' Takes the response path when the form is expired, when the marker field was posted
            ' with a value, or when FormFieldPost is given and PostBack is not No. Otherwise the
            ' form itself is shown.
            If bIsExpired Or ((FormPostBackData("ApplicationAPI" & Formid.ToString()) <> "") Or ((FormFieldPost <> "") And PostBack <> Jallavik.Cms.Common.EkEnumeration.DefaultOrBool.No)) Then
                ' A submission is recorded only when the form is not expired and the user is under
                ' the limit. For example, with 3 allowed and 3 already made, nothing is saved, but
                ' the response is still rendered.
                If (Not bIsExpired) AndAlso ((intNumberOfSubmsByUser < intNumberOfSubmsAllowed) Or (intNumberOfSubmsAllowed = 0)) Then
                    formSubmData = New Jallavik.Cms.FormSubmittedData
                    ' A non-empty FormFieldPost takes priority over the request's posted fields.
                    If FormFieldPost <> "" Then
                        CopyFieldPostToSubmittedData(FormFieldPost, formSubmData.DataItems)
                    Else
                        CopyRequestFormToSubmittedData(FormPostBackData, formSubmData.DataItems)
                    End If

                    ' msg is passed to SubmitFormFieldData and then handed to DisplayFormResponse
                    ' below.
                    m_refModuleApi.SubmitFormFieldData(Formid, formSubmData, True, msg, Nothing)

                    ' Without database tracking, the count lives in a cookie. An existing cookie
                    ' is rewritten with the earlier count plus one; otherwise a new cookie starts
                    ' at 1 and expires at EndDate, or one year from now.
                    If Not bIsDB Then
                        If (EkFunctions.IsContextValid()) AndAlso (Not (System.Web.HttpContext.Current.Request.Cookies.Get(strCookieName) Is Nothing)) Then
                            cookie = HttpContext.Current.Request.Cookies(strCookieName)
                            cookie.Values("NumberSubmissions") = System.Convert.ToString(intNumberOfSubmsByUser + 1)
                            System.Web.HttpContext.Current.Response.Cookies.Add(cookie)
                        Else
                            cookie = New System.Web.HttpCookie(strCookieName)
                            cookie.Values("NumberSubmissions") = System.Convert.ToString(1)
                            If formData("EndDate").ToString() <> "" Then
                                ' The EndDate string is assigned to the Date property through VB's
                                ' implicit conversion.
                                cookie.Expires = formData("EndDate").ToString()
                            Else
                                cookie.Expires = DateTime.UtcNow.AddYears(1)
                            End If
                            If EkFunctions.IsContextValid() Then HttpContext.Current.Response.Cookies.Add(cookie)
                        End If
                    End If
                End If

                m_refContentApi = Me.EkContentRef

                ' The request passes the form's ContentID as Folder and asks for a single form
                ' item, newest edit first, whose teaser is the response to show.
                objTr = New Jallavik.Cms.Common.TeasersRequest()
                objTr.Folder = formData("ContentID")
                objTr.Recursive = False
                objTr.OrderBy = Common.EkEnumeration.TeasersOrderBy.LastEditDate_Descending
                objTr.MaxNumber = 1
                objTr.ObjectType = CType(0, Common.EkEnumeration.TeasersObjects)
                objTr.PreviewMode = Me.CmsPreview
                objTResult = New ApiSupport.TeaserResult()
                objTr.ObjectType = CType(0, Common.EkEnumeration.TeasersObjects)
                objTr.ContentType = Common.EkEnumeration.CMSContentType.Forms
                objTResult.Item = m_refContentApi.LoadTeasers(objTr, "")

                If objTResult.ErrorMessage.Length > 0 Then
                    Throw New Exception(objTResult.ErrorMessage)
                End If

                ' When nothing is found in the current language, the lookup is retried in the
                ' default language. The previous language is remembered so it can be restored
                ' afterwards.
                If objTResult.Item.Length = 0 Then
                    If Me.ContentLanguage <> Me.DefaultContentLanguage Then
                        oldlang = Me.ContentLanguage
                        Me.ContentLanguage = Me.DefaultContentLanguage
                        objTResult.Item = m_refContentApi.LoadTeasers(objTr, "")
                    End If
                End If
                If objTResult.Item.Length > 0 Then
                    strTeaser = objTResult.Item(0).Teaser
                    If (EkFunctions.IsContextValid()) AndAlso (HttpContext.Current.Request.QueryString("reporttarget") IsNot Nothing) Then
                        ' When the query string has "reporttarget", a report link in the teaser is
                        ' changed from opening in a new window to opening in the same window.
                        If (strTeaser.IndexOf("TellaraReportFormData") > -1) AndAlso (strTeaser.IndexOf("_blank") > -1) Then
                            strTeaser = strTeaser.Replace("_blank", "_self")
                        End If
                    End If
                    strReturn = DisplayFormResponse(strTeaser, msg, Formid, Nothing)
                End If
                ' oldlang is nonzero only when the language was switched above, so the restore
                ' happens only in that case.
                If oldlang Then
                    Me.ContentLanguage = oldlang
                End If
                m_refContentApi = Nothing
            Else
                ' Under the limit (or with no limit), the form is rendered, with autofill and
                ' prefill data. Past the limit, the response teaser is shown filled with the
                ' user's last submitted data XML.
                If (intNumberOfSubmsByUser < intNumberOfSubmsAllowed) Or (intNumberOfSubmsAllowed = 0) Then
                    strReturn = DisplayFormContentItem(formData("ContentID"), Formid, FormTagReqd, SearchHighlightPrams, IsPoll, bDoAutoFill, PrefillFormFieldData, FieldList)
                Else
                    m_refContentApi = Me.EkContentRef

                    objTr = New Jallavik.Cms.Common.TeasersRequest()
                    objTr.Folder = formData("contentid")
                    objTr.Recursive = False
                    objTr.OrderBy = Common.EkEnumeration.TeasersOrderBy.LastEditDate_Descending
                    objTr.MaxNumber = 1
                    objTr.ObjectType = CType(0, Common.EkEnumeration.TeasersObjects)
                    objTr.PreviewMode = Me.CmsPreview
                    objTResult = New ApiSupport.TeaserResult()
                    objTr.ObjectType = CType(0, Common.EkEnumeration.TeasersObjects)
                    objTr.ContentType = Common.EkEnumeration.CMSContentType.Forms
                    objTResult.Item = m_refContentApi.LoadTeasers(objTr, "")

                    If objTResult.ErrorMessage.Length > 0 Then
                        Throw New Exception(objTResult.ErrorMessage)
                    End If

                    If objTResult.Item.Length > 0 Then
                        Dim strFormData As String = m_refModuleApi.GetLastSubmittedFormDataXml(Formid, Nothing)
                        strTeaser = objTResult.Item(0).Teaser
                        ' On this path the report link target is switched to the same window
                        ' whether or not "reporttarget" is present.
                        If strTeaser.IndexOf("TellaraReportFormData") > -1 AndAlso (strTeaser.IndexOf("_blank") > -1) Then
                            strTeaser = strTeaser.Replace("_blank", "_self")
                        End If
                        strReturn = DisplayFormResponse(strTeaser, strFormData, Formid, Nothing)
                    End If

                    m_refContentApi = Nothing
                End If
            End If
            'Only IF CALLED FROM POLL CONTEXT and is SITE MODE
            If IsPoll AndAlso (Me.UserId > 0 And Me.SitePreview = 0) Then
                Dim strTitle As String = ""
                Dim lngFolderId As Long = 0
                Dim lngType As Integer = 2
                Dim intLanguageID As Integer = Me.RequestInformationRef.DefaultContentLanguage
                ' objTResult is Nothing when the form was rendered directly, so the title, folder
                ' and language come from the form record. Otherwise they come from the first
                ' teaser item.
                If objTResult Is Nothing Then
                    strTitle = formData("ContentTitle")
                    lngFolderId = formData("FolderID")
                    intLanguageID = formData("ContentLanguage")
                Else
                    strTitle = objTResult.Item(0).Title
                    lngFolderId = objTResult.Item(0).FolderId
                    lngType = objTResult.Item(0).ContentType
                    intLanguageID = objTResult.Item(0).Language
                End If
                ' The toolbar object is late-bound; it wraps the rendered block between
                ' content-block comment markers.
                Dim webMenu As Object = CreateToolbarObj()
                webMenu.MenuContent.Append("<!--Jallavik CMS Content Block-->")
                webMenu.MenuContent.Append(strReturn)
                webMenu.MenuContent.Append("<!--/Jallavik CMS Content Block-->")

                webMenu.ObjectInformation.ObjectTitle = strTitle
                webMenu.ObjectInformation.FolderId = lngFolderId
                webMenu.ObjectInformation.ObjectType = lngType
                webMenu.ObjectInformation.ObjectId = Formid
                If IsPoll Then
                    ' Gives each poll's menu its own guid, derived from the form id.
                    webMenu.SetMenuGuid = "CustomGuid" & Convert.ToString(Formid)
                End If
                If intLanguageID = Convert.ToInt32(GetCookieValue("SiteLanguage")) Then
                    webMenu.ObjectInformation.ObjectLanguage = intLanguageID
                ElseIf Convert.ToString(intLanguageID) <> "" Then
                    webMenu.ObjectInformation.ObjectLanguage = intLanguageID
                ElseIf Me.EnableMultilingual = 0 Then
                    webMenu.ObjectInformation.ObjectLanguage = Me.DefaultContentLanguage
                End If

                webMenu.ObjectInformation.ObjectLanguage = intLanguageID
                If IsPoll Then
                    webMenu.DisplayType.DisplayType = webMenu.DisplayType.Poll
                Else
                    webMenu.DisplayType.DisplayType = webMenu.DisplayType.Form
                End If
                strReturn = webMenu.Render()
            End If
        Catch ex As Exception
            ' On any failure the exception message is returned as the block's text.
            strReturn = ex.Message
        End Try
        ecmFormBlock = strReturn
    End Function


#Region "private members"
    ''' <summary>
    ''' The post string is HTML-decoded and wrapped in a root element. Each "formname" node,
    ''' optionally followed by a "formdata" sibling, becomes one item. For example,
    ''' "&amp;lt;formname&amp;gt;Color&amp;lt;/formname&amp;gt;&amp;lt;formdata&amp;gt;red&amp;lt;/formdata&amp;gt;"
    ''' yields FieldName "Color" with DataValue "red". Other nodes are skipped, and the data keeps
    ''' any nested markup because InnerXml is used.
    ''' </summary>
    Private Sub CopyFieldPostToSubmittedData(ByVal strFormFieldPost As String, ByRef aryFormFieldDataItem() As Jallavik.Cms.FormFieldDataItem)
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim objNode As System.Xml.XmlNode
        Dim strFieldName As String = ""
        Dim strFieldData As String = ""
        Dim i As Integer = 0

        ' With i at 0 this creates an empty array. Because the parameter is ByRef, the new array
        ' replaces the caller's DataItems.
        ReDim aryFormFieldDataItem(i - 1)
        xmlDoc.LoadXml("<root>" & System.Web.HttpUtility.HtmlDecode(strFormFieldPost) & "</root>")
        objNode = xmlDoc.FirstChild.FirstChild
        Do While Not objNode Is Nothing
            If ("formname" = objNode.Name.ToString.ToLower) Then
                strFieldName = objNode.InnerText
                ' After the name, the pointer advances only past a matching "formdata" node. Any
                ' other sibling is left for the next loop pass to examine, and the field gets an
                ' empty value.
                objNode = objNode.NextSibling
                If (objNode IsNot Nothing) AndAlso ("formdata" = objNode.Name.ToString.ToLower) Then
                    strFieldData = objNode.InnerXml
                    objNode = objNode.NextSibling
                Else
                    strFieldData = ""
                End If
                ' The array grows by one element per field, keeping the earlier items.
                ReDim Preserve aryFormFieldDataItem(i)
                aryFormFieldDataItem(i) = New Jallavik.Cms.FormFieldDataItem
                With aryFormFieldDataItem(i)
                    .FieldName = strFieldName
                    .DataValue = strFieldData
                End With

                i = i + 1
            Else
                objNode = objNode.NextSibling
            End If
        Loop

        objNode = Nothing
    End Sub

    ''' <summary>
    ''' Copies every posted key except null keys, keys starting with "applicationapi" in any case,
    ''' keys starting with "__", and keys that begin with "NOVIEWSTATE". A key posted more than once
    ''' yields its values joined by commas, as the NameValueCollection indexer returns them.
    ''' </summary>
    Private Sub CopyRequestFormToSubmittedData(ByVal objRequestForm As Specialized.NameValueCollection, ByRef aryFormFieldDataItem() As Jallavik.Cms.FormFieldDataItem)
        Dim fieldKey As String
        Dim i As Integer = 0

        ' Starts from an empty array that replaces the caller's argument, so a post with no kept
        ' keys leaves zero items.
        ReDim aryFormFieldDataItem(i - 1)
        For Each fieldKey In objRequestForm
            If fieldKey IsNot Nothing AndAlso ((Not fieldKey.StartsWith("applicationapi", StringComparison.OrdinalIgnoreCase)) And (Not fieldKey.StartsWith("__")) And (fieldKey.IndexOf("NOVIEWSTATE") <> 0)) Then
                ReDim Preserve aryFormFieldDataItem(i)
                aryFormFieldDataItem(i) = New Jallavik.Cms.FormFieldDataItem
                With aryFormFieldDataItem(i)
                    .FieldName = fieldKey
                    .DataValue = objRequestForm(fieldKey)
                End With

                i = i + 1
            End If
        Next
    End Sub
#End Region
End Class
