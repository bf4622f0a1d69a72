' Adds the form and calendar members of EkModule. Most form methods create a fresh EkModuleRW
' bound to m_RequestInfo, forward the arguments to the data-layer call of the same name, and send
' failures through EkException.ThrowException. GetAllFormInfo filters the stored form list by
' folder or content read permission. UpdateFormFieldQuestions turns form markup into a field list
' and stores each field's name and title. The calendar members build XML with one ektroncalendars
' root, switching m_RequestInfo.ContentLanguage per calendar and restoring it afterward, and
' OutputRenderedCalendarHTML renders that XML through a display XSLT chosen by view name and edit
' permission.
#Region "Imports"
Imports Jallavik.Cms.Search.Expressions
Imports Jallavik.Cms.Framework.Calendar
Imports Jallavik.Cms.Framework.Specialized
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Personalization
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Framework.UI
#End Region

Partial Public Class EkModule

#Region "Constructors/Destructors"

#End Region


#Region "Forms"


    ''' <summary>
    ''' Keeps a form row when the caller has ReadOnly rights on its folder and the row inherits
    ''' permissions; otherwise it keeps the row only if the caller has ReadOnly rights on the form's
    ''' content item. Folder rights are checked once per run of consecutive rows that share a
    ''' FolderID, so FolderIDs 5, 5, 7 cause two folder checks.
    ''' </summary>
    Public Function GetAllFormInfo() As Collection
        Dim bIsReadOnly As Boolean
        GetAllFormInfo = New Collection
        Dim tmpCol As Collection = Nothing

        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            tmpCol = iList.GetAllFormsInfo("FolderID")
            Dim i As Integer
            ' Starting at -1 makes the first row run a folder check, unless its FolderID is itself
            ' -1.
            Dim j As Long = -1

            If (tmpCol.Count <> 0) Then
                For i = 1 To tmpCol.Count
                    If (j <> CLng(tmpCol(i)("FolderID"))) Then
                        If (IsAllowedv2_0(m_RequestInfo.CallerId, tmpCol(i)("FolderID"), "folder", "ReadOnly")) Then
                            bIsReadOnly = True
                        Else
                            bIsReadOnly = False
                        End If
                        j = tmpCol(i)("FolderID")
                    End If
                    ' A form that does not inherit permissions falls through to the content-level
                    ' check, even when its folder is readable.
                    If (bIsReadOnly And CBool(tmpCol(i)("InheritPermissions"))) Then
                        GetAllFormInfo.Add(tmpCol(i))
                    Else
                        If (IsAllowedv2_0(m_RequestInfo.CallerId, tmpCol(i)("ContentID"), "content", "ReadOnly")) Then
                            GetAllFormInfo.Add(tmpCol(i))
                        End If
                    End If
                Next
            End If
            Return (GetAllFormInfo)
        Catch ex As Exception
            ' Nothing is set before reporting, so if EkException.ThrowException returns instead of
            ' throwing, the caller gets Nothing.
            GetAllFormInfo = Nothing
            EkException.ThrowException(ex)
        Finally
            tmpCol = Nothing
            iList = Nothing
        End Try
    End Function

    Public Function GetFormByContentID(ByVal cID As Long) As Collection
        Dim tmpCol As Collection
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            tmpCol = iList.GetFormByContentID(cID)
            Return (tmpCol)
        Catch ex As Exception
            GetFormByContentID = Nothing
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
            tmpCol = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reads the whole form collection by ID and hands it unchanged to AddNewForm, returning the ID
    ''' that AddNewForm produces.
    ''' </summary>
    Public Function CopyFormById(ByVal nID As Long) As Long
        Try
            Dim tmpForm As Collection
            Dim nFID As Long
            tmpForm = GetFormById(nID)
            nFID = AddNewForm(tmpForm)
            Return nFID
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
    End Function
    Public Function GetFormById(ByVal cID As Long) As Collection
        Dim tmpCol As Collection
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            tmpCol = iList.GetFormById(cID)
            Return (tmpCol)
        Catch ex As Exception
            GetFormById = Nothing
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
            tmpCol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's Long result unchanged.
    ''' </summary>
    Public Function GetFormSubmissionsByFormId(ByVal formID As Long) As Long
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            Return (iList.GetFormSubmissionsByFormId(formID))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
        End Try
    End Function

    Public Function GetFormDataHistogramById(ByVal FormID As Long) As ArrayList
        Dim bkData As ArrayList
        Dim iList As EkModuleRW

        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            bkData = iList.GetFormDataHistogramById(FormID)
            Return (bkData)
        Catch ex As Exception
            GetFormDataHistogramById = Nothing
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
            bkData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Field definitions come from FormContentHtml when it is non-empty, and otherwise from the
    ''' stored form looked up by FormID. This lets a caller supply markup in place of the stored
    ''' form. The date strings pass through unparsed.
    ''' </summary>
    Public Function GetFormHistogramDataForTimePeriod(ByVal FormID As Long, ByVal StartDate As String, ByVal EndDate As String, Optional ByVal FormContentHtml As String = "") As ArrayList
        Dim formFieldList As Jallavik.Cms.FormFieldList
        Dim bkData As ArrayList
        Dim iList As EkModuleRW
        Try
            Dim contentApi As EkContent = New EkContent(m_RequestInfo)
            If Not String.IsNullOrEmpty(FormContentHtml) Then
                formFieldList = contentApi.GetFormFieldList(FormContentHtml)
            Else
                formFieldList = contentApi.GetFormFieldList(FormID)
            End If
            iList = New EkModuleRW(m_RequestInfo)
            bkData = iList.GetFormHistogramDataForTimePeriod(FormID, StartDate, EndDate, formFieldList)

            Return (bkData)
        Catch ex As Exception
            GetFormHistogramDataForTimePeriod = Nothing
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
            bkData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same field-list selection as GetFormHistogramDataForTimePeriod, feeding the numeric-field
    ''' statistics query instead.
    ''' </summary>
    Public Function GetFormNumberFieldsStats(ByVal FormID As Long, ByVal StartDate As String, ByVal EndDate As String, Optional ByVal FormContentHtml As String = "") As ArrayList
        Dim formFieldList As Jallavik.Cms.FormFieldList
        Dim bkData As ArrayList
        Dim iList As EkModuleRW
        Try
            Dim contentApi As EkContent = New EkContent(m_RequestInfo)
            If Not String.IsNullOrEmpty(FormContentHtml) Then
                formFieldList = contentApi.GetFormFieldList(FormContentHtml)
            Else
                formFieldList = contentApi.GetFormFieldList(FormID)
            End If
            iList = New EkModuleRW(m_RequestInfo)
            bkData = iList.GetFormNumberFieldsStats(FormID, StartDate, EndDate, formFieldList)
            Return (bkData)
        Catch ex As Exception
            GetFormNumberFieldsStats = Nothing
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The return value is inverted: it defaults to True and becomes False only after the purge
    ''' call completes. True reaches the caller only if EkException.ThrowException returns without
    ''' throwing.
    ''' </summary>
    Public Function PurgeFormData(ByVal FormID As Object, ByVal FormDataId As Object) As Boolean 'False - successfull, True - in case of error
        Dim iList As EkModuleRW
        PurgeFormData = True

        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            iList.PurgeFormData(FormID, FormDataId)
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' On failure the title is set to "" before the exception is reported.
    ''' </summary>
    Public Function GetFormTitleById(ByVal FormID As Long) As String
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            GetFormTitleById = iList.GetFormTitleById(FormID)
        Catch ex As Exception
            GetFormTitleById = ""
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Trims the title and rejects an empty result with a localized message, creating m_refMsg on
    ''' first use. Otherwise it returns whatever ValidateContentTitle gives for this folder and form
    ''' under the Forms content type. The bare Throw rethrows with the original stack.
    ''' </summary>
    Private Function pMakeFormTitleUnique(ByVal FolderID As Long, ByVal FormID As Long, ByVal Title As String) As String
        Dim strTitle As String
        strTitle = Trim(Title)
        Try

            If (Len(strTitle) = 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: title required for update"))
            End If
            Dim iList As EkModuleRW = New EkModuleRW(m_RequestInfo)
            pMakeFormTitleUnique = iList.ValidateContentTitle(FolderID, FormID, strTitle, EkEnumeration.CMSContentType.Forms)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function GetFormFieldQuestionsById(ByVal FormId As Long) As Hashtable
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            Return (iList.GetFormFieldQuestionsById(FormId))
        Catch ex As Exception
            GetFormFieldQuestionsById = Nothing
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Runs HtmlContent through DesignToFieldList.xslt. It then scans the output text for each
    ''' "&lt;field ...&gt;...&lt;/field&gt;" span and parses that span alone to read its name and
    ''' title attributes. Every field with a non-empty name is inserted as one question row. The
    ''' method returns True if at least one named field was found, whatever the insert calls return.
    ''' Existing rows are not cleared here.
    ''' </summary>
    Public Function UpdateFormFieldQuestions(ByVal FormId As Long, ByVal HtmlContent As String) As Boolean
        Dim bRet As Boolean
        Dim posEnd As Integer, fieldStart As Integer
        Dim inputXslt As String = ""
        Dim formField As String = ""
        Dim formQuestion As String = ""
        Dim pos As Integer = 0
        Dim bTest As Boolean = False
        Dim bReturnValue As Boolean = False

        inputXslt = EkFunctions.XSLTransform(HtmlContent, EkFunctions.TellaraMapPath(m_RequestInfo.ApplicationPath + "ContentDesigner/DesignToFieldList.xslt"), True, False, Nothing, False, Nothing)
        Do
            ' A result of -1 means no further field element exists, which ends the loop below.
            fieldStart = inputXslt.IndexOf("<field ", pos)
            If (fieldStart >= 0) Then
                posEnd = inputXslt.IndexOf("</field>", fieldStart)
                If (posEnd >= 0) Then
                    ' Moves posEnd past the closing tag so the substring includes it. A field
                    ' starting at 10 with "</field>" at 40 gives posEnd 48 and a 38-character
                    ' span.
                    posEnd += Len("</field>")
                    Try
                        ' Parsing one field span at a time gives the reader a single-root fragment
                        ' instead of the whole transform output.
                        Dim reader As New System.IO.StringReader(inputXslt.Substring(fieldStart, posEnd - fieldStart))
                        Dim xmlreader As New System.Xml.XmlTextReader(reader)
                        xmlreader.MoveToContent()
                        formField = ""
                        formQuestion = ""
                        ' ReadAttributeValue steps into the attribute's value node, and a missing
                        ' attribute leaves the value "".
                        If xmlreader.MoveToAttribute("name") AndAlso xmlreader.ReadAttributeValue() Then
                            formField = EkFunctions.GetDbString(System.Convert.ToString(xmlreader.Value), -1, True)
                        End If
                        If xmlreader.MoveToAttribute("title") AndAlso xmlreader.ReadAttributeValue() Then
                            formQuestion = EkFunctions.GetDbString(System.Convert.ToString(xmlreader.Value), -1, True)
                        End If
                        If (Len(formField) > 0) Then
                            bTest = pInsertFormFieldQuestion(FormId, formField, formQuestion)
                            bReturnValue = True
                        End If
                    Catch ex As Exception
                        EkException.ThrowException(ex)
                    End Try
                    ' The next search resumes after this field's closing tag.
                    pos = posEnd
                Else
                    ' With no closing tag, the search advances one character past this "<field "
                    ' so the same start is not found again.
                    pos = fieldStart + 1
                End If
            End If
        Loop While -1 <> fieldStart
        Return (bReturnValue)
    End Function

    Private Function pClearFormFieldQuestions(ByVal FormId As Long) As Boolean
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            Return (iList.ClearFormFieldQuestions(FormId))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one field/question row per call, with a fresh data-access object each time.
    ''' </summary>
    Private Function pInsertFormFieldQuestion(ByVal FormId As Long, ByVal FormField As String, ByVal FormQuestion As String) As Boolean
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            Return (iList.InsertFormFieldQuestion(FormId, FormField, FormQuestion))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Has no exception handling, so data-layer errors reach the caller directly; UpdatePollRev
    ''' below only forwards to it.
    ''' </summary>
    Private Function pUpdatePollRev(ByVal cId As Long) As Boolean
        Dim iList As EkModuleRW = New EkModuleRW(m_RequestInfo)
        Return (iList.UpdatePollRev(cId))
    End Function

    Public Function UpdatePollRev(ByVal cId As Long) As Boolean
        Return (pUpdatePollRev(cId))
    End Function

    ''' <summary>
    ''' Declares no return type, so it returns Object. It passes m_RequestInfo.UserId, not CallerId,
    ''' and a True flag to GetAllRules.
    ''' </summary>
    Public Function GetAllRulesToEdit(ByVal FormId As Object, ByVal RuleId As Object)
        Dim RuleColl As Collection
        Dim iList As EkModuleRW
        Try
            iList = New DataIO.EkModuleRW(m_RequestInfo)
            RuleColl = iList.GetAllRules(m_RequestInfo.UserId, FormId, RuleId, True)
            Return (RuleColl)
        Catch ex As Exception
            GetAllRulesToEdit = Nothing
            EkException.ThrowException(ex)
        Finally
            iList = Nothing
            RuleColl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits each of StartTime and EndTime, in the current culture's "g" format, at the first
    ''' space into a date part and a time part. It compares them through EkFunctions.ReadDbDate and
    ''' collects every failed rule into one message. It throws that message as a single exception,
    ''' or returns True when all rules pass.
    ''' </summary>
    Public Function ValidateCalendarEvent(ByVal EvtDict As Collection) As Boolean
        Dim strmsg As String = ""
        Dim st As Date = EvtDict.Item("StartTime")
        Dim ed As Date = EvtDict.Item("EndTime")

        ' Everything before the first space is the date text; everything after it is the time, for
        ' example "9:30 AM".
        Dim sd As String = st.ToString("g").Substring(0, st.ToString("g").IndexOf(" "))
        Dim ebs As String = ed.ToString("g").Substring(0, ed.ToString("g").IndexOf(" "))
        Dim st_t As String = st.ToString("g")
        st_t = st_t.Substring(st_t.IndexOf(" ") + 1, st_t.Length - (st_t.IndexOf(" ") + 1))
        Dim ed_t As String = ed.ToString("g")
        ed_t = ed_t.Substring(ed_t.IndexOf(" ") + 1, ed_t.Length - (ed_t.IndexOf(" ") + 1))

        ' Compares the date parts only.
        If (EkFunctions.ReadDbDate(sd) > EkFunctions.ReadDbDate(ebs)) Then
            strmsg = strmsg & "Start Date should be before End Date. " & vbCrLf
        End If

        ' For a recurring event on a single day, the full start and end moments are compared.
        ' Across several days, both times are placed on the start date, so only the time of day is
        ' checked.
        If (CLng(EvtDict.Item("RecursionID")) <> 0) Then
            If (EkFunctions.ReadDbDate(sd) = EkFunctions.ReadDbDate(ebs)) Then
                If (EkFunctions.ReadDbDate(sd & " " & st_t) > EkFunctions.ReadDbDate(ebs & " " & ed_t)) Then
                    strmsg = strmsg & "Start Time should be before End Time." & vbCrLf
                End If
            Else
                If (EkFunctions.ReadDbDate(sd & " " & st_t) > EkFunctions.ReadDbDate(sd & " " & ed_t)) Then
                    strmsg = strmsg & "Start Time should be before End Time." & vbCrLf
                End If
            End If
        Else
            ' A non-recurring event also has both times placed on the start date. A 10:00 PM start
            ' with a 2:00 AM end is therefore rejected even when the end date is later.
            If (EkFunctions.ReadDbDate(sd & " " & st_t) > EkFunctions.ReadDbDate(sd & " " & ed_t)) Then
                strmsg = strmsg & "Start Time should be before End Time." & vbCrLf
            End If
        End If

        If strmsg <> "" Then
            Throw New Exception(strmsg)
        Else
            Return (True)
        End If
    End Function

    ''' <summary>
    ''' Any failure, including mismatched list lengths, comes back as "", the same value as empty
    ''' output.
    ''' </summary>
    Public Function outputRawEventCalendarXML(ByVal calendarIdList As String, ByVal languageIdList As String, ByVal startDate As DateTime, ByVal endDate As DateTime, Optional ByVal highlightEventID As Integer = 0, Optional ByVal highlightEventTypeID As Integer = 0) As String
        Try
            Return (generate_calendarEventXML(calendarIdList, languageIdList, startDate, endDate, highlightEventID, highlightEventTypeID))
        Catch ex As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Wraps one calendar's XML in the ektroncalendars root and passes the same fixed "12:00:00 AM"
    ''' string as the other callers do.
    ''' </summary>
    Public Function outputRawEventCalendarXML(ByVal calendarID As Long, ByVal startDate As DateTime, ByVal endDate As DateTime, Optional ByVal highlightEventID As Long = 0, Optional ByVal highlightEventTypeID As Integer = 0) As String
        Dim sb As New System.Text.StringBuilder
        Try
            sb.Append("<ektroncalendars>")
            sb.Append(generate_calendarEventXML(calendarID, startDate, endDate, highlightEventID, highlightEventTypeID, "12:00:00 AM"))
            sb.Append("</ektroncalendars>")
            Return (sb.ToString())
        Catch ex As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Builds the calendar XML, decides edit mode, picks the display XSLT by displayName and module
    ''' name, adds localized button labels, transforms, and then decodes script and style text. Any
    ''' failure returns "".
    ''' </summary>
    Public Function OutputRenderedCalendarHTML(ByVal calendarID As Long, ByVal displayName As String, ByVal startDate As DateTime, ByVal endDate As DateTime, Optional ByVal highlightEventID As Long = 0, Optional ByVal highlightEventTypeID As Integer = 0) As String
        Dim returnString As String = ""
        Try
            Dim eventDataXML As System.Text.StringBuilder = New System.Text.StringBuilder
            Dim isEditMode As Boolean = False
            Dim json As String = ""
            Dim [mod] As String = "calendar"
            Dim dataAccess As DataIO.EkModuleRW = New DataIO.EkModuleRW(m_RequestInfo)

            eventDataXML.Append("<ektroncalendars>")
            eventDataXML.Append(generate_calendarEventXML(calendarID, startDate, endDate, highlightEventID, highlightEventTypeID, "12:00:00 AM"))
            eventDataXML.Append("</ektroncalendars>")
            'If they don't have permission, don't show the edit interface
            If Not displayName = "dtselectordate" And Not displayName = "dtselectordatetime" And Not displayName = "dtselectortime" Then
                ' Outside the date-selector views, only a signed-in user who is not in preview
                ' mode can get edit mode. That user needs calendar permission or the
                ' calendar-admin role.
                If (m_RequestInfo.UserId > 0 And Not m_RequestInfo.PreviewMode) Then
                    isEditMode = ((DoesUserHavePermissions(calendarID, "CalendarID", m_RequestInfo.CallerId) OrElse pIsARoleMember_CalendarAdmin(0)))
                    ' Edit mode is also dropped unless the generated XML holds this calendar's
                    ' element in the current content language. For calendar 12 in language 1, it
                    ' looks for the prefix '<ektroncalendar id="12" langid="1'.
                    If Not (eventDataXML.ToString.IndexOf("<ektroncalendar id=""" & calendarID & """ langid=""" & m_RequestInfo.ContentLanguage) <> -1) Then
                        isEditMode = False
                    End If
                Else
                    isEditMode = False
                End If
            Else
                ' The date-selector views always take edit mode, so they load the calendaradmin
                ' XSLT.
                isEditMode = True
            End If

            ' [mod] is still "calendar" here, so isEditMode alone picks the module.
            ' "montheditworkarea" falls back to the plain month view when not editing.
            If ([mod] = "calendar" And isEditMode = True) Then
                [mod] = "calendaradmin"
            Else
                If displayName = "montheditworkarea" Then displayName = "month"
                [mod] = "calendar"
            End If
            Dim xsl As String = dataAccess.getDisplayXSL(displayName, [mod])
            ' For the day view, the commented alert line is removed from the XSLT text when it is
            ' found past index 0.
            If displayName.ToLower = "day" AndAlso xsl.IndexOf("// alert(d.className) ;") > 0 Then
                xsl = xsl.Replace("// alert(d.className) ;", "")
            End If
            Dim xml As String = eventDataXML.ToString
            ' Three localized button labels go in as XSLT parameters with an empty namespace.
            Dim args As New Jallavik.Cms.Xslt.ArgumentList
            If m_refMsg Is Nothing Then m_refMsg = New EkMessageHelper(m_RequestInfo)
            args.AddParam("btntoday", "", m_refMsg.GetMessage("today"))
            args.AddParam("btndone", "", m_refMsg.GetMessage("btn done"))
            args.AddParam("btncancel", "", m_refMsg.GetMessage("btn cancel"))
            ' With no XSLT found, returnString stays "", and the replacement below leaves it "".
            If xsl <> "" Then returnString = Jallavik.Cms.Common.EkFunctions.XSLTransform(xml, xsl, True, False, args, False, Nothing)
            ' The transform writes its result as XML, so "&", "<" and ">" come out escaped in the
            ' text of script and style blocks too, where HTML reads no entities. Only that text is
            ' HTML-decoded as the last step, so the blocks' code runs; escaped markup anywhere else
            ' stays text.
            ' In the event view, script tags in those blocks are escaped one extra level before
            ' the decode. For example, "&lt;script&gt;" becomes "&amp;lt;script&amp;gt;", which
            ' decodes back to the text "&lt;script&gt;" rather than a live tag.
            Dim isEventView As Boolean = (displayName.ToLower = "event")
            ' The lookbehind anchors each match after an opening script or style tag, and \1
            ' requires the closing tag of the same name. The lazy body stops at the first such
            ' closing tag, and matching ignores case.
            returnString = System.Text.RegularExpressions.Regex.Replace(returnString, "(?<=<(script|style)\b[^>]*>)[\s\S]*?(?=</\1>)", Function(block) Jallavik.Cms.Common.EkFunctions.HtmlDecode(If(isEventView, block.Value.Replace("&lt;script&gt;", "&amp;lt;script&amp;gt;").Replace("&lt;/script&gt;", "&amp;lt;/script&amp;gt;"), block.Value)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return returnString
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Null and "" both become "" because VB compares Nothing equal to an empty string. "&amp;" is
    ''' replaced first so the entities added later are not escaped again. For example, a&lt;b &amp;
    ''' "c" becomes a&amp;lt;b &amp;#38; &amp;quot;c&amp;quot;.
    ''' </summary>
    Public Function escapeXML(ByVal inString As String) As String
        If (inString = Nothing) Then
            inString = ""
        End If

        Return inString.Replace("&", "&#38;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("'", "&apos;").Replace("""", "&quot;")
    End Function

    ''' <summary>
    ''' Percent-encodes braces, so "{x}" becomes "%7Bx%7D"; null or empty input returns "".
    ''' </summary>
    Public Function escapeCurlyBracesXML(ByVal inString As String) As String
        If (inString = Nothing) Then
            inString = ""
        End If

        Return inString.Replace("{", "%7B").Replace("}", "%7D")
    End Function

    ''' <summary>
    ''' Forwards to EkFunctions.XSLTransform with XsltAsFile defaulting to False here, and returns
    ''' "" on any failure.
    ''' </summary>
    Public Function XSLTransform(ByVal XmlString As String, ByVal XsltString As String, Optional ByVal XsltAsFile As Boolean = False, Optional ByVal XmlAsFile As Boolean = False, Optional ByVal XsltArgs As System.Xml.Xsl.XsltArgumentList = Nothing) As String
        Try
            Return (Jallavik.Cms.Common.EkFunctions.XSLTransform(XmlString, XsltString, XsltAsFile, XmlAsFile, XsltArgs, False, Nothing))
        Catch ex As Exception
            XSLTransform = ""
        End Try
    End Function

    ''' <summary>
    ''' Pairs calendar IDs and language IDs by position, so "4,9" with "1,2" renders calendar 4 in
    ''' language 1 and calendar 9 in language 2. Lists of unequal length throw before any XML is
    ''' built. The per-calendar fragments are concatenated inside one ektroncalendars root.
    ''' </summary>
    Private Function generate_calendarEventXML(ByVal calendarIdList As String, ByVal languageIdList As String, ByVal startDate As DateTime, ByVal endDate As DateTime, Optional ByVal highlightEventID As Long = 0, Optional ByVal highlightEventTypeID As Integer = 0) As String
        Dim calendarIds, languageIds As Array
        Dim languageId_orig As Integer
        Dim xmlString As String
        Try
            languageId_orig = m_RequestInfo.ContentLanguage
            calendarIds = calendarIdList.Split(CChar(","))
            languageIds = languageIdList.Split(CChar(","))
            If (calendarIds.Length <> languageIds.Length) Then
                Throw New Exception("calendarIdList and languageIdList must have the same amount of Calendar Ids to Calendar Language IDs.")
            End If
            xmlString = "<ektroncalendars>"
            Try
            For i As Integer = 0 To calendarIds.Length - 1
                ' The language text is converted to Integer implicitly, so a non-numeric entry
                ' throws. The single-calendar overload reads the language from m_RequestInfo.
                m_RequestInfo.ContentLanguage = languageIds(i)
                xmlString &= generate_calendarEventXML(CLng(calendarIds(i)), startDate, endDate, highlightEventID, highlightEventTypeID, "12:00:00 AM")
            Next
            Finally
                ' Restores the caller's content language even when one calendar fails, so later
                ' members of this request see the original value.
                m_RequestInfo.ContentLanguage = languageId_orig
            End Try
            xmlString &= "</ektroncalendars>"
            Return (xmlString)
        Catch ex As Exception
            ' Rewraps the failure as a plain Exception with a location suffix, keeping only the
            ' message.
            Throw New Exception(ex.Message + "[generate_calendarEventXML(calendaridlist)]")
        End Try
    End Function

#End Region

End Class
