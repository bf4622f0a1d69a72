Imports Jallavik.Cms.Contracts
Imports System.IO
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site
Imports System.Xml
Imports Jallavik.Cms.Library
Imports Jallavik.Cms.ObjectFactory
Partial Public Class EkModule

#Region "Private Fields"

    ''' <summary>
    ''' Submitter id that stands in for a submission's user id when the submitted data arrives with
    ''' UserId 0; SubmitFormFieldData reads it but never sets it.
    ''' </summary>
    Private m_iCallerId As Long

#End Region

#Region "Form Submission and Data Retrieval"

    ''' <summary>
    ''' Add data into DB and/or send email after submit button is clicked.
    ''' </summary>
    ''' <param name="FormId"></param>
    ''' <param name="Data">
    ''' Only the fields below are required
    ''' The rest will be retrieved from the content using Form Id
    ''' SubmittedData.DataItems.  SubmittedData.DateSubmitted, and SubmittedData Input Request,  
    ''' </param>
    ''' <param name="SendNotification"></param>
    ''' <param name="form_data">This is an optional parameter to pass form input values</param>
    ''' <remarks></remarks>

    Public Sub SubmitFormFieldData(ByVal FormId As Int64, ByVal Data As FormSubmittedData, Optional ByVal SendNotification As Boolean = True, Optional ByRef SubmittedDataXml As String = "", Optional ByRef form_data As FormData = Nothing)
        Dim bStoreToDb As Boolean, bSendEmail As Boolean
        Dim FetchedFormData As Collection, xmlPacket As String
        Dim MailToFld As String = "", MailFromFld As String = "", MailCcFld As String = "", MailSubjectFld As String = "", MailPreambleFld As String = ""
        Dim slFreshness As FormData, nSaveFormDataId As Int64
        ' Saved here because the form's own language is written into m_RequestInfo below, and the
        ' Finally block puts this value back even when the method returns early or throws.
        Dim currentLanguageId As Integer = m_RequestInfo.ContentLanguage

        Try
            ' A Nothing submission returns quietly, with no hooks called and no packet produced.
            If IsNothing(Data) Then
                Return
            End If
            ' Without a caller-supplied FormData the settings are loaded by form id, and an empty
            ' result ends the call with nothing stored or sent.
            If form_data Is Nothing Then
                FetchedFormData = GetFormById(FormId)
                If FetchedFormData.Count = 0 Then
                    Return
                End If
                slFreshness = New FormData
                With slFreshness
                    .Html = FetchedFormData("ContentHtml")
                    .Id = FormId
                    .Title = FetchedFormData("FormTitle")
                    .Description = FetchedFormData("FormDescription")
                    ' Lowercased so that IsEmailOrDb sees the storage setting in one case.
                    .StoreDataTo = LCase(FetchedFormData("FormData"))
                    .Autofill = FetchedFormData("Autofill")
                    .SendXmlPacket = FetchedFormData("SendXmlPacket")
                    .LanguageId = FetchedFormData("ContentLanguage")
                    .MailTo = FetchedFormData("MailTo")
                    .MailFrom = FetchedFormData("MailFrom")
                    .MailCc = FetchedFormData("MailCc")
                    .MailSubject = FetchedFormData("MailSubject")
                    .MailPreamble = FetchedFormData("MailPreamble")
                    m_RequestInfo.ContentLanguage = .LanguageId
                End With
            Else
                slFreshness = form_data
            End If

            ' An explicit non-zero user id on the data is kept; only a zero is replaced by the
            ' caller id.
            If (Data.UserId = 0 And Me.m_iCallerId <> 0) Then
                Data.UserId = Me.m_iCallerId
            End If

            Dim strStoreDataTo As String = slFreshness.StoreDataTo
            ' IsEmailOrDb is called for each comparison; "both" turns on database storage and mail
            ' alike.
            bStoreToDb = IsEmailOrDb(strStoreDataTo) = "db" Or IsEmailOrDb(strStoreDataTo) = "both"
            bSendEmail = IsEmailOrDb(strStoreDataTo) = "mail" Or IsEmailOrDb(strStoreDataTo) = "both"

            If bSendEmail Then
                With slFreshness
                    ' The From setting falls back to To before field names are extracted, so an
                    ' empty From follows whatever field or address To names.
                    If .MailFrom = "" Then .MailFrom = .MailTo 'send_from fld must be set.
                    MailToFld = ExtractFieldName(.MailTo)
                    MailFromFld = ExtractFieldName(.MailFrom)
                    MailCcFld = ExtractFieldName(.MailCc)
                    MailSubjectFld = ExtractFieldName(.MailSubject)
                    MailPreambleFld = ExtractFieldName(.MailPreamble)
                End With
            End If

            ' These two collections exist only when storing to the database; every later Add on
            ' them is guarded by bStoreToDb.
            Dim Fields As Collection = Nothing, FieldValues As Collection = Nothing
            If bStoreToDb Then
                Fields = New Collection
                FieldValues = New Collection
            End If

            'create xml packet for emails and database
            Dim xmlFormFieldList As String = ""
            Dim eKContent As New EkContent(m_RequestInfo)
            Try
                ' With no HTML on the form data, the content item is fetched by form id and
                ' language and the first match's HTML is used; the field-list XML is then parsed
                ' from that HTML.
                If slFreshness.Html = Nothing Or slFreshness.Html = "" Then
                    Dim _content As IContentManager = ObjectFactory.GetContent(m_RequestInfo)
                    Dim _criteria As New ContentCriteria()
                    _criteria.AddFilter(ContentProperty.Id, CriteriaFilterOperator.EqualTo, slFreshness.Id)
                    _criteria.AddFilter(ContentProperty.LanguageId, CriteriaFilterOperator.EqualTo, slFreshness.LanguageId)
                    Dim contentBlocks As List(Of ContentData) = _content.GetList(_criteria)
                    If (Not contentBlocks Is Nothing) And contentBlocks.Count > 0 Then
                        slFreshness.Html = contentBlocks(0).Html
                    End If
                End If
                xmlFormFieldList = eKContent.GetFormFieldListXmlFromHtml(slFreshness.Html)
            Catch exIO As FileLoadException
                EkException.WriteToEventLog(exIO.Message, EventLogEntryType.Information)
            Catch ex As Exception
                EkException.ThrowException(ex) 'perhaps you shouldn't throw here, but I don't want to mask the problem
            End Try
            Dim formFieldList = DeserializeFormFieldList(xmlFormFieldList)
            ' The branch below depends only on whether a field list with fields was parsed, not on
            ' the form's Autofill setting.
            Dim AutoFill As Boolean = Not (IsNothing(formFieldList) OrElse IsNothing(formFieldList.Fields))

            Dim xmlResponse As New Text.StringBuilder
            ' The builder is still empty here, so the before-submit hook receives an empty string.
            OnBeforeFormSubmit(slFreshness, Data, xmlResponse.ToString())

            xmlResponse.Append("<SubmittedData>" + vbCrLf)
            xmlResponse.Append("<FormTitle>" & escapeXML(slFreshness.Title) & "</FormTitle>" & vbCrLf)
            xmlResponse.Append("<FormDescription>" & escapeXML(slFreshness.Description) & "</FormDescription>" & vbCrLf)
            With Data
                xmlResponse.Append(SerializeDate(.DateSubmitted))
                ' User details are looked up and serialized only for a positive user id, and the
                ' lookup result is also kept on Data.UserInfo for the after-submit hook.
                If .UserId > 0 Then
                    .UserInfo = GetUserById(.UserId)
                    xmlResponse.Append(SerializeUser(.UserInfo))
                End If
            End With
            xmlResponse.Append("<Data>" + vbCrLf)

            If AutoFill Then
                Dim FieldValue As String = ""
                Dim initFieldId As Integer
                ' Walks the form's field definitions rather than the posted items, so only defined
                ' fields reach the database and the packet, in definition order.
                For initFieldId = LBound(formFieldList.Fields) To UBound(formFieldList.Fields)
                    Dim ff_def As FormFieldDefinition = formFieldList.Fields(initFieldId)
                    Dim fieldName As String = ff_def.FieldName
                    Dim isSelection As Boolean = (ff_def.Datatype = "selection")
                    Dim fldFound As Boolean = False
                    Dim fldDataItemIndex As Integer = -1
                    Dim i As Integer
                    ' Posted names match definitions case-insensitively, and the first match wins.
                    For i = 0 To Data.DataItems.Length - 1
                        If Data.DataItems(i).FieldName.ToLower() = fieldName.ToLower() Then
                            fldDataItemIndex = i
                            Exit For
                        End If
                    Next
                    If fldDataItemIndex <> -1 Then
                        ' For date fields a posted "<name>_iso" item, matched case-sensitively,
                        ' replaces the plain value; if none is posted the plain value is kept.
                        If ff_def.Datatype = "date" Then
                            Dim iso As String = fieldName & "_iso"
                            For i = 0 To Data.DataItems.Length - 1
                                If Data.DataItems(i).FieldName = iso Then
                                    fldDataItemIndex = i
                                    Exit For
                                End If
                            Next
                        End If
                        FieldValue = Data.DataItems(fldDataItemIndex).DataValue
                        ' A checked checkbox posts "on", which is stored as "true"; an unposted
                        ' boolean field is recorded as "false" below, while other unposted fields
                        ' are left out entirely.
                        If ff_def.Datatype = "boolean" AndAlso FieldValue = "on" Then
                            FieldValue = "true"
                        End If
                        fldFound = True
                    ElseIf ff_def.Datatype = "boolean" Then
                        FieldValue = "false"
                        fldFound = True
                    End If
                    If fldFound Then
                        ' Fields gets the name on every match, but FieldValues is keyed by name,
                        ' so the earlier entry is removed first: with two definitions named
                        ' "email", Fields lists it twice and FieldValues holds only the later
                        ' value.
                        If bStoreToDb Then
                            Fields.Add(fieldName)
                            If FieldValues.Contains(fieldName) Then
                                FieldValues.Remove(fieldName)
                            End If
                            FieldValues.Add(FieldValue, fieldName)
                        End If
                        If bSendEmail And Len(fieldName) > 0 Then
                            If MailToFld = fieldName Then
                                slFreshness.MailTo = FieldValue
                            End If
                            If MailFromFld = fieldName Then
                                slFreshness.MailFrom = FieldValue
                            End If
                            If MailCcFld = fieldName Then
                                slFreshness.MailCc = FieldValue
                            End If
                            If MailSubjectFld = fieldName Then
                                slFreshness.MailSubject = FieldValue
                            End If
                            If MailPreambleFld = fieldName Then
                                slFreshness.MailPreamble = FieldValue
                            End If
                        End If
                        ' A selection value is split on commas into one element per choice:
                        ' "red,blue" for "colors" gives <colors>red</colors><colors>blue</colors>.
                        If isSelection Then
                            If Not IsNothing(FieldValue) Then
                                Dim ss() As String
                                ss = Split(FieldValue, ",")
                                Dim s As Integer
                                For s = LBound(ss) To UBound(ss)
                                    xmlResponse.Append("<" & fieldName & ">" & escapeXML(ss(s)) & "</" & fieldName & ">" + vbCrLf)
                                Next
                            End If
                        Else
                            xmlResponse.Append("<" & fieldName & ">" & escapeXML(FieldValue) & "</" & fieldName & ">" + vbCrLf)
                        End If
                    End If
                    ff_def = Nothing
                Next
            Else
                Dim i As Integer
                ' Without a field list, every posted item is taken as-is in posted order, except
                ' the ones filtered below.
                For i = 0 To Data.DataItems.Length - 1
                    With Data.DataItems(i)
                        Dim FieldName As String = .FieldName
                        Select Case LCase(FieldName)
                            ' A posted mail field counts only where the form's own mail setting
                            ' names it, as with the field list above; else the mail keeps the
                            ' form's settings.
                            Case "send_email"
                                If LCase(MailToFld) = "send_email" Then slFreshness.MailTo = .DataValue
                            Case "send_from"
                                If LCase(MailFromFld) = "send_from" Then slFreshness.MailFrom = .DataValue
                            Case "send_cc"
                                If LCase(MailCcFld) = "send_cc" Then slFreshness.MailCc = .DataValue
                            Case "send_subject"
                                If LCase(MailSubjectFld) = "send_subject" Then slFreshness.MailSubject = .DataValue
                            Case "send_preamble"
                                If LCase(MailPreambleFld) = "send_preamble" Then slFreshness.MailPreamble = .DataValue

                            ' Control values posted with the form are dropped.
                            Case "applicationapi" 'ignore these
                            Case "applicationapi" & CStr(slFreshness.Id) 'ignore these
                            Case "__viewstate"
                            Case Else
                                Dim fn_suf As String = LCase(Right(FieldName, 2))
                                ' Names ending in ".x" or ".y" are the click coordinates an image
                                ' input posts and are skipped.
                                If (fn_suf = ".x" Or fn_suf = ".y") Then Continue For
                                If bStoreToDb Then
                                    ' The raw posted name is the database key, while the XML
                                    ' element uses FixId's form of it; with no earlier entry
                                    ' removed, a name posted twice fails on the keyed Add and ends
                                    ' in the outer handler.
                                    Fields.Add(FieldName)
                                    FieldValues.Add(.DataValue, FieldName)
                                End If
                                FieldName = FixId(FieldName)
                                xmlResponse.Append("<" & FieldName & ">" & escapeXML(.DataValue) & "</" & FieldName & ">" + vbCrLf)
                        End Select
                    End With
                Next
            End If
            xmlResponse.Append("</Data>" + vbCrLf)

            If AutoFill Then
                ' The raw field-list XML goes into the packet after the data, so readers of the
                ' packet get the field definitions too.
                xmlResponse.Append("<ektdesignpackage_list>")
                xmlResponse.Append(xmlFormFieldList)
                xmlResponse.Append("</ektdesignpackage_list>")
            End If

            xmlResponse.Append("</SubmittedData>")
            If bStoreToDb Then
                ' The new record id is returned to the caller on Data.FormDataID and written into
                ' every "<Data>" tag, e.g. id 42 gives <Data form_data_id="42">.
                nSaveFormDataId = AddFormData(FormId, Fields, FieldValues, Data.UserId, slFreshness.LanguageId)
                Dim bCanAddHist As Boolean = AddFormHistogramInfo(FormId, Fields, FieldValues)
                Data.FormDataID = nSaveFormDataId
                xmlResponse.Replace("<Data>", "<Data form_data_id=""" & nSaveFormDataId & """>")
            End If
            xmlPacket = xmlResponse.ToString()
            ' Mail needs a non-empty To after field overrides; From falls back to To again because
            ' a field may have replaced it with an empty value.
            If bSendEmail And Not (slFreshness.MailTo = "") Then
                If slFreshness.MailFrom = "" Then
                    slFreshness.MailFrom = slFreshness.MailTo
                End If

                'adding the xml for emails in external sites here, so the external site can process it
                If slFreshness.SendXmlPacket Then
                    'sending the complete xmlPacket in db for external sites to process it
                    'sending the distinct xmlPacket (mailPacket) to have the information it needs
                    Dim bSendNotice As Boolean = False
                    ' A separate mail packet is built, and it is sent only if bSendNotice is True
                    ' after this call and SendNotification is also set.
                    Dim mailPacket As String = LegacyEmailFormDataXml(slFreshness, Data, bSendNotice)
                    bSendNotice = bSendNotice And SendNotification
                    If bSendNotice Then
                        EmailFormFieldData(slFreshness, mailPacket, True)
                    End If
                Else 'inserting mail info into xmlPacket for external sites to process it
                    Dim mailStr As New Text.StringBuilder()
                    mailStr.Append("<Mail>" & vbCrLf)
                    mailStr.Append("<To>" & escapeXML(slFreshness.MailTo) & "</To>" & vbCrLf)
                    mailStr.Append("<From>" & escapeXML(slFreshness.MailFrom) & "</From>" & vbCrLf)
                    If slFreshness.MailCc <> "" Then
                        mailStr.Append("<CC>" & escapeXML(slFreshness.MailCc) & "</CC>" & vbCrLf)
                    End If
                    mailStr.Append("<Subject>" & escapeXML(slFreshness.MailSubject) & "</Subject>" & vbCrLf)
                    mailStr.Append("<MessageBody>" & escapeXML(slFreshness.MailPreamble) & "</MessageBody>" & vbCrLf)
                    mailStr.Append("</Mail>")
                    ' The Mail block is inserted right after the first ">", which closes the
                    ' "<SubmittedData>" tag, so it becomes the first child and ends up in the
                    ' packet that is emailed, assigned and returned.
                    Dim pos As Integer = xmlPacket.IndexOf(">")
                    xmlPacket = xmlPacket.Insert(pos + 1, mailStr.ToString())
                    Dim bSendNotice As Boolean = SendNotification
                    If bSendNotice Then
                        EmailFormFieldData(slFreshness, xmlPacket, False)
                    End If
                End If
            End If

            ' Task assignment follows SendNotification alone, whether or not mail was sent.
            If (SendNotification) Then
                'Assign task to content owner
                AssignFormTask(slFreshness, xmlPacket)
            End If

            ' The ByRef output is set before the after-submit hook, which receives the same final
            ' packet.
            SubmittedDataXml = xmlPacket
            OnAfterFormSubmit(slFreshness, Data, SubmittedDataXml)
        Catch ex As Exception
            ' Errors from any step, including the rethrow of content-loading errors above, pass
            ' through ThrowException; the Finally still restores the language.
            EkException.ThrowException(ex)
        Finally
            FetchedFormData = Nothing
            slFreshness = Nothing
            m_RequestInfo.ContentLanguage = currentLanguageId
        End Try
    End Sub

    ''' <summary>
    ''' Get form input values submitted by Id.
    ''' </summary>
    ''' <param name="FormId"></param>
    ''' <param name="StartDate"></param>
    ''' <param name="EndDate"></param>
    ''' <param name="UserId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetFormFieldDataById(ByVal FormId As Int64, Optional ByVal StartDate As String = "", Optional ByVal EndDate As String = "", Optional ByVal UserId As Int64 = -1, Optional ByVal QueryLang As String = "", Optional ByVal FieldName As String = "", Optional ByRef PagingData As PageRequestData = Nothing, Optional ByVal HistoryContentHtml As String = "") As FormSubmittedData()
        Dim returnValue() As FormSubmittedData = Nothing
        Dim dc As Collection
        Dim FieldList As New Collection
        Dim row, ds As Collection
        Dim Ndx As Integer, cntNdx As Integer
        Dim OneRec As Object
        Dim formFieldName As String


        ' Query arguments for TransferFormVariable; the default UserId of -1 asks for every user's
        ' rows.
        Dim arg As New Collection
        arg.Add(FormId, "FORM_ID")
        arg.Add(UserId, "USER_ID")
        arg.Add(StartDate, "START_DATE")
        arg.Add(EndDate, "END_DATE")
        arg.Add(QueryLang, "Query_Language")
        arg.Add(FieldName, "Field_Name")

        'Get the form field definitions from the contentHTML, if available

        Dim xmlFormFieldList As String = ""
        Dim eKContent As New EkContent(m_RequestInfo)
        Dim formFieldList As Jallavik.Cms.FormFieldList
        Try
            ' Field definitions come from the supplied history HTML if any, else from the form's
            ' current content; any exception here switches to GetFormFieldsById, but a list parsed
            ' without fields leaves FieldList empty.
            If Not String.IsNullOrEmpty(HistoryContentHtml) Then
                xmlFormFieldList = eKContent.GetFormFieldListXmlFromHtml(HistoryContentHtml)
            Else
                xmlFormFieldList = eKContent.GetFormFieldListXml(FormId)
            End If

            formFieldList = DeserializeFormFieldList(xmlFormFieldList)
            If (Not IsNothing(formFieldList)) AndAlso (Not IsNothing(formFieldList.Fields)) Then
                'for some reason we can't access the FieldDef dictionary items here (late bind issue?
                'so we'll just create a classic collection and populate it from the list of FormFieldDef objects
                Dim ff_def As FormFieldDefinition
                For Each ff_def In formFieldList.Fields
                    ' Each field becomes a keyed Collection so the row loop below reads every name
                    ' through dc("form_field_name").
                    Dim field As New Collection
                    field.Add(ff_def.FieldName, "form_field_name")
                    FieldList.Add(field)
                Next
            End If
        Catch ex As Exception
            FieldList = GetFormFieldsById(FormId)
        End Try

        ds = TransferFormVariable(arg, PagingData)

        ' The result array is sized to every returned row, but only rows passing the user filter
        ' get an entry; the rest stay Nothing at the end of the array.
        If Not ds Is Nothing AndAlso ds.Count > 0 Then
            ReDim returnValue(ds.Count - 1)
            Ndx = 0
            For Each row In ds
                ' Only -1 (all users) or a positive matching id passes; a UserId of 0 matches no
                ' row, so the array holds only Nothing.
                If -1 = UserId Or _
                    (UserId > 0 AndAlso UserId = row("user_id")) Then
                    returnValue(Ndx) = New FormSubmittedData

                    ' Every entry gets one slot per defined field, even if the row lacks some of
                    ' those columns.
                    Dim propArray(FieldList.Count - 1) As FormFieldDataItem

                    returnValue(Ndx).DataItems = propArray
                    Ndx = Ndx + 1
                End If
            Next
            ' Second pass over the same rows, with Ndx again counting only passing rows, so the
            ' i-th passing row fills the i-th entry created above.
            Ndx = 0
            For Each row In ds
                Dim fd As FormSubmittedData = returnValue(Ndx)
                If (-1 = UserId) Or _
                    (UserId > 0 AndAlso UserId = row("user_id")) Then
                    fd.FormDataID = row("form_data_id")
                    fd.DateSubmitted = ReadDbDate(row("date_created"))
                    fd.UserId = row("user_id")
                    cntNdx = 0
                    For Each dc In FieldList
                        formFieldName = dc("form_field_name")
                        ' Fields missing from the row are skipped and cntNdx does not advance, so
                        ' filled items sit together at the front and unused slots remain Nothing
                        ' at the end.
                        If Len(formFieldName) = 0 Or DoesKeyExist(row, formFieldName) Then
                            OneRec = row(formFieldName)
                            fd.DataItems(cntNdx) = New FormFieldDataItem
                            With fd.DataItems(cntNdx)
                                .FieldName = formFieldName
                                .DataValue = OneRec
                            End With
                            cntNdx = cntNdx + 1
                        End If
                    Next
                    Ndx = Ndx + 1
                End If
                fd = Nothing
            Next
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the serialized most recent submission of the current request user, or an empty
    ''' string when the form or its data is not found.
    ''' </summary>
    Public Function GetLastSubmittedFormDataXml(ByVal FormId As Int64, Optional ByVal FormFieldList As FormFieldList = Nothing) As String
        Dim tempResult As String = ""
        Dim FetchedFormData As Collection

        Try
            FetchedFormData = GetFormById(FormId)
            If Not IsNothing(FetchedFormData) Then
                'Get Form Definition
                Dim slFreshness As FormData

                slFreshness = New FormData
                slFreshness.Id = FormId
                slFreshness.Title = FetchedFormData("FormTitle")
                slFreshness.Description = FetchedFormData("FormDescription")
                ' Unlike in SubmitFormFieldData, StoreDataTo here holds IsEmailOrDb's result
                ' rather than the lowercased raw setting.
                slFreshness.StoreDataTo = IsEmailOrDb(FetchedFormData("FormData"))
                slFreshness.Autofill = FetchedFormData("Autofill")
                slFreshness.MailTo = FetchedFormData("MailTo")
                slFreshness.MailFrom = FetchedFormData("MailFrom")
                slFreshness.MailSubject = FetchedFormData("MailSubject")
                slFreshness.MailPreamble = FetchedFormData("MailPreamble")
                slFreshness.MailCc = FetchedFormData("MailCc")
                slFreshness.SendXmlPacket = FetchedFormData("SendXmlPacket")

                ' Get last submitted form data
                Dim moduleData As EkModuleRW = New EkModuleRW(m_RequestInfo)
                ' The sorted list only tells whether any data exists; the values serialized come
                ' from GetFormFieldDataById below.
                Dim FormDataList As Collection = moduleData.GetSortedFormDataById(FormId, "form_data_id DESC")
                If Not FormDataList Is Nothing AndAlso FormDataList.Count > 0 Then
                    ' Filtered by m_RequestInfo.UserId, so only that user's submissions are read,
                    ' under the user-id rules of GetFormFieldDataById.
                    Dim submittedData As FormSubmittedData() = Me.GetFormFieldDataById(FormId, "", "", m_RequestInfo.UserId, "", "", Nothing, "")
                    submittedData = LastFormSubmission(submittedData)
                    tempResult = SerializeFormData(slFreshness, submittedData, FormFieldList)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex) 'perhaps you shouldn't throw here, but I don't want to mask the problem
        End Try

        Return tempResult
    End Function

    ''' <summary>
    ''' Picks the entry with the largest FormDataID, skipping Nothing entries: ids 5, 9 and 7 give a
    ''' one-element array holding the 9. With no non-Nothing entry, the input array is returned
    ''' unchanged.
    ''' </summary>
    Private Function LastFormSubmission(ByVal submittedData As FormSubmittedData()) As FormSubmittedData()
        If submittedData Is Nothing Then Return Nothing
        Dim last As FormSubmittedData = Nothing
        For Each fd As FormSubmittedData In submittedData
            If fd IsNot Nothing AndAlso (last Is Nothing OrElse fd.FormDataID > last.FormDataID) Then last = fd
        Next
        If last Is Nothing Then Return submittedData
        Return New FormSubmittedData() {last}
    End Function

    Public Function SerializeFormData(ByVal FormInfo As FormData, ByVal Data() As FormSubmittedData, Optional ByVal FormFieldList As FormFieldList = Nothing) As String
        ' Passes Nothing for the two extra arguments of the wider overload.
        Return (SerializeFormData(FormInfo, Data, FormFieldList, Nothing, Nothing))
    End Function

#End Region

End Class
