' Builds one XML string for a form: its title and description, one block per submitted record with
' the submitter and field values, statistics blocks for number and choice fields, and the form's
' field definitions. Field definitions come from the caller or are loaded and deserialized, then
' their datalist values are rewritten and the list is serialized again for the output. Submitted
' values decide their shape by looking up their field's data type, and the histogram and average
' lists supplied by the caller are parsed into item elements with hit and total counts.
' Encode19429 wraps most written text, and any exception turns the whole result into an empty
' string.
#Region "Imports"

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Modules.Framework
Imports Jallavik.Cms.Modules.Framework.FormModule
Imports System.Xml.Serialization
Imports System.Text

#End Region

Partial Public Class EkModule

#Region "Serialize Form Results"

    ''' <summary>
    ''' Serializes flattened submitted form data
    ''' </summary>
    ''' <param name="FormInfo"></param>
    ''' <param name="Data"></param>
    ''' <param name="FormFieldList"></param>
    ''' <param name="aHistogram"></param>
    ''' <param name="NumberFieldsAverage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SerializeFormData(ByVal FormInfo As FormData, _
        ByVal Data() As FormSubmittedData, _
        ByVal FormFieldList As FormFieldList, _
        ByVal aHistogram As ArrayList, _
        ByVal NumberFieldsAverage As ArrayList) As String
        ' Any exception anywhere in the method, including a failed load, a bad parse or a failed
        ' conversion in the statistics sections, makes the caller receive an empty string instead
        ' of partly built XML.
        Try
            Dim objStringBuilder As StringBuilder = New StringBuilder
            Dim flFormFieldList As FormFieldList = FormFieldList
            Dim strSerialized As String = ""
            Dim strTemp As String = ""

            ' The field list is loaded only when the caller passes none; a list that is passed in
            ' is used and modified in place.
            If IsNothing(flFormFieldList) Then
                Dim content As EkContent = New EkContent(Me.m_RequestInfo)
                ' A positive HistoryId selects the form's stored HTML as the source of field
                ' definitions, otherwise the definitions are fetched by form id.
                If Not IsNothing(FormInfo.HistoryId) AndAlso FormInfo.HistoryId > 0 Then
                    strSerialized = content.GetFormFieldListXmlFromHtml(FormInfo.Html)
                Else
                    strSerialized = content.GetFormFieldListXml(FormInfo.Id)
                End If
                flFormFieldList = DeserializeFormFieldList(strSerialized)
            End If

            If Not (IsNothing(flFormFieldList)) Then
                If Not (IsNothing(flFormFieldList.Datalists)) Then
                    For Each datalist As FormFieldDatalist In flFormFieldList.Datalists
                        If (Not (IsNothing(datalist.DatalistItems))) Then
                            For Each datalistItem As FormFieldDatalistItem In datalist.DatalistItems
                                ' Each datalist value is passed through Encode19429, then
                                ' escapeCurlyBracesXML, then HtmlDecode, and the result is written
                                ' back into the item, so a list supplied by the caller comes back
                                ' with these rewritten values.
                                datalistItem.DataValue = EkFunctions.HtmlDecode(escapeCurlyBracesXML(Encode19429(datalistItem.DataValue)))
                            Next datalistItem
                        End If
                    Next datalist
                End If
                ' strSerialized is replaced with the serialization of the rewritten list; this is
                ' the text later emitted inside ektdesignpackage_list.
                strSerialized = SerializeFormFieldList(flFormFieldList)
            End If

            ' bHasFields gates both the per-item multi-value lookup and the final
            ' ektdesignpackage_list output.
            Dim bHasFields As Boolean = Not (IsNothing(flFormFieldList) OrElse IsNothing(flFormFieldList.Fields))
            Dim objDataItem As FormFieldDataItem
            Dim objFieldType As FormFieldDefinition
            Dim iLoop1, iLoop2, iLoop3 As Integer
            Dim aTempData() As String
            Dim bIsMultiValued As Boolean
            ' lUserId and strCurrentUser cache the last submitter, so consecutive records by the
            ' same user fetch and serialize the user once; for the order A, B, A the user A is
            ' fetched twice.
            Dim lUserId As Long = 0
            Dim strCurrentUser As String = "" ' save xml of logged in user
            Dim iExtraDataIndex As Integer
            Dim strStatsFieldName As String
            Dim iHistCount, iTotalCount As Integer
            Dim iLoopHistCount As Integer
            Dim strParseKey As String
            Dim iLoopStatsCount As Integer

            ' Number fields drive the first statistics section, and choice or selection field
            ' names filter which histogram entries the second section writes.
            Dim aNumberFields = From fd In flFormFieldList.Fields Where (fd.DataType = "number")
            Dim aChoiceFieldNames As List(Of String) = (From fd In flFormFieldList.Fields Where (fd.DataType = "selection" OrElse fd.DataType = "choice") Select fd.FieldName).ToList
            Dim aStatsData As List(Of FormFieldDefinition) = aNumberFields.ToList

            ' xml produced here reflects what is in serverarea\workarea\CMS\Framework\Modules.asmx -- ektdesignpackage_form
            ' standard asset content XML is also added

            strCurrentUser = ""

            ' form data
            With objStringBuilder
                ' The root element is always written, so without FormInfo the result is an empty
                ' Form element.
                .Append("<Form>" & vbCrLf)
                'added support for the "None" option.
                If Not IsNothing(FormInfo) Then
                    .Append("<Title>" & Encode19429(FormInfo.Title) & "</Title>" & vbCrLf)
                    .Append("<Description>" & Encode19429(FormInfo.Description) & "</Description>" & vbCrLf)
                    'added support for the "None" option.
                    If Not (IsNothing(Data)) Then
                        For iLoop1 = 0 To Data.Length - 1
                            If Not Data(iLoop1) Is Nothing Then
                                objStringBuilder.Append("<SubmittedData>" & vbCrLf)
                                ' Each non-null record writes its date, then the cached user XML
                                ' when UserId is positive, then a Data element that carries
                                ' form_data_id only when the id is zero or greater.
                                objStringBuilder.Append(SerializeDate(Data(iLoop1).DateSubmitted))
                                If Data(iLoop1).UserId > 0 Then
                                    If Data(iLoop1).UserId <> lUserId Then
                                        ' new data user
                                        lUserId = Data(iLoop1).UserId
                                        ' The fetched user is also stored back on the caller's
                                        ' record in the Data array.
                                        Data(iLoop1).UserInfo = GetUserById(Data(iLoop1).UserId)
                                        strCurrentUser = SerializeUser(Data(iLoop1).UserInfo)
                                    End If
                                    ' The cached XML is appended for every record of the current
                                    ' user, not only the first one.
                                    objStringBuilder.Append(strCurrentUser)
                                End If
                                If Data(iLoop1).FormDataID >= 0 Then
                                    objStringBuilder.Append("<Data form_data_id=""" & Data(iLoop1).FormDataID & """>" & vbCrLf)
                                Else
                                    objStringBuilder.Append("<Data>" & vbCrLf)
                                End If
                                ' Null entries in DataItems are skipped and write no element.
                                For iLoop2 = 0 To (Data(iLoop1).DataItems.Length) - 1
                                    If Not (IsNothing(Data(iLoop1).DataItems(iLoop2))) Then ' check for null data items
                                        objDataItem = Data(iLoop1).DataItems(iLoop2)
                                        strTemp = objDataItem.FieldName

                                        ' don't know the value or object type at runtime until now from Ektdesignpackage_submitform (API Reference)
                                        bIsMultiValued = False ' define default not multivalue

                                        If (bHasFields) Then
                                            ' A linear search with an exact, case-sensitive name
                                            ' match; the first matching field decides, and a name
                                            ' with no match stays single-valued.
                                            For iExtraDataIndex = 0 To flFormFieldList.Fields.Length - 1
                                                objFieldType = flFormFieldList.Fields(iExtraDataIndex)
                                                If strTemp = objFieldType.FieldName Then
                                                    bIsMultiValued = (("selection" = objFieldType.DataType) Or _
                                                        ("choice" = objFieldType.DataType))
                                                    Exit For
                                                End If
                                                objFieldType = Nothing
                                            Next
                                        End If

                                        ' FixId is applied to the field name because it becomes
                                        ' the element's tag name.
                                        strTemp = EkFunctions.FixId(strTemp)

                                        If bIsMultiValued Then ' multivalue
                                            If Not IsNothing(objDataItem.DataValue) Then
                                                ' A multi-valued answer is split on every comma, so
                                                ' "Red,Blue" for field Color writes two Color
                                                ' elements, Red and Blue; an empty string yields one
                                                ' empty element, and a null value writes nothing.
                                                aTempData = Split(objDataItem.DataValue, ",", , CompareMethod.Binary)
                                                For iLoop3 = LBound(aTempData) To UBound(aTempData)
                                                    ' no multivalues (html input items can be number, date, phonenumber or string)
                                                    objStringBuilder.Append("<" & strTemp & ">" & escapeCurlyBracesXML(Encode19429(aTempData(iLoop3))) & "</" & strTemp & ">" & vbCrLf)
                                                Next
                                            End If
                                        Else ' single value can be datatype number, date, phonenumber or string
                                            ' A null value still writes an element, empty, because
                                            ' Encode19429 returns an empty string for Nothing.
                                            objStringBuilder.Append("<" & strTemp & ">" & escapeCurlyBracesXML(Encode19429(objDataItem.DataValue)) & "</" & strTemp & ">" & vbCrLf)
                                        End If
                                        objDataItem = Nothing

                                    End If
                                Next
                                objStringBuilder.Append("</Data>" & vbCrLf)
                                objStringBuilder.Append("</SubmittedData>" & vbCrLf)
                            End If
                        Next
                    End If
                    '********** statistical data number input types ***************
                    If Not IsNothing(aStatsData) AndAlso aStatsData.Count > 0 Then
                        ' Each number field gets its own StatsData block named by its raw field
                        ' name; its histogram entry is the first whose item 0 matches the name
                        ' ignoring case.
                        For Each field In aStatsData
                            objStringBuilder.Append("<StatsData>" & vbCrLf)
                            objStringBuilder.Append("<" + field.FieldName + ">" & vbCrLf)
                            Dim objarrHismatching As Object = Nothing
                            If Not IsNothing(aHistogram) AndAlso aHistogram.Count > 0 Then

                                For Each item As Object In aHistogram
                                    If item(0).ToString.Equals(field.FieldName, StringComparison.OrdinalIgnoreCase) Then
                                        objarrHismatching = item
                                        Exit For
                                    End If
                                Next
                            End If
                            ' keyField is matched by exact case, and the datalist is the one whose
                            ' Name equals that field's DatalistName.
                            Dim keyField As FormFieldDefinition = flFormFieldList.Fields.FirstOrDefault(Function(x) x.FieldName.Equals(field.FieldName))
                            Dim datalist As FormFieldDatalist = flFormFieldList.Datalists.FirstOrDefault(Function(x) keyField IsNot Nothing AndAlso x.Name.Equals(keyField.DatalistName))
                            If Not IsNothing(datalist) AndAlso Not IsNothing(datalist.DatalistItems) Then
                                ' With a datalist present, one item is written per datalist value
                                ' in datalist order, using histogram counts where a histogram
                                ' entry matches and zeros otherwise.
                                For Each objdatalistitem As FormFieldDatalistItem In datalist.DatalistItems
                                    Dim blnDataFound As Boolean = False
                                    If Not IsNothing(objarrHismatching) AndAlso objarrHismatching.Count > 0 Then
                                        For iLoopStatsCount = 1 To objarrHismatching.Count - 1
                                            ' Histogram entries after index 0 are parsed by
                                            ' position. For "abcdefgh,3/10" the last comma is at
                                            ' index 8, so the value is the first 3 characters,
                                            ' "abc". The text after the comma, "3/10", gives the
                                            ' hit count 3 from before the slash and the total 10
                                            ' from after it.
                                            Dim strStatsvalue As String = objarrHismatching.Item(iLoopStatsCount).ToString.Substring(0, objarrHismatching.Item(iLoopStatsCount).ToString.LastIndexOf(",") - 5)
                                            If strStatsvalue.Equals(objdatalistitem.DataValue.Trim, StringComparison.OrdinalIgnoreCase) Then
                                                Dim strItem As String = objarrHismatching.Item(iLoopStatsCount).ToString.Substring(objarrHismatching.Item(iLoopStatsCount).ToString.LastIndexOf(",") + 1)
                                                ' These string-to-Integer assignments rely on
                                                ' implicit conversion; text that is not numeric
                                                ' throws, and the catch below turns that into an
                                                ' empty result.
                                                iTotalCount = strItem.Substring(strItem.IndexOf("/") + 1)
                                                iHistCount = strItem.Substring(0, strItem.IndexOf("/"))
                                                objStringBuilder.Append("<item value=""" & escapeCurlyBracesXML(Encode19429(strStatsvalue)) & """ hitCount=""" & iHistCount & """ totalCount=""" & iTotalCount & """>" & escapeCurlyBracesXML(Encode19429(strStatsvalue)) & "</item>" & vbCrLf)
                                                blnDataFound = True
                                                Exit For
                                            End If
                                        Next
                                        ' A datalist value that never appears in the histogram is
                                        ' still listed, with hitCount and totalCount of 0.
                                        If Not blnDataFound Then
                                            objStringBuilder.Append("<item value=""" & escapeCurlyBracesXML(Encode19429(objdatalistitem.DataValue)) & """ hitCount=""0"" totalCount=""0"">" & escapeCurlyBracesXML(Encode19429(objdatalistitem.DataValue)) & "</item>" & vbCrLf)
                                        End If
                                    Else
                                        objStringBuilder.Append("<item value=""" & escapeCurlyBracesXML(Encode19429(objdatalistitem.DataValue)) & """ hitCount=""0"" totalCount=""0"">" & escapeCurlyBracesXML(Encode19429(objdatalistitem.DataValue)) & "</item>" & vbCrLf)
                                    End If
                                Next
                            ElseIf Not IsNothing(objarrHismatching) Then
                                ' Without a datalist, the items come straight from the histogram
                                ' entry, in its order, parsed the same way as above.
                                For iLoopStatsCount = 1 To objarrHismatching.Count - 1
                                    strParseKey = objarrHismatching.Item(iLoopStatsCount).ToString.Substring(0, objarrHismatching.Item(iLoopStatsCount).ToString.LastIndexOf(",") - 5)
                                    Dim strItem As String = objarrHismatching.Item(iLoopStatsCount).ToString.Substring(objarrHismatching.Item(iLoopStatsCount).ToString.LastIndexOf(",") + 1)
                                    iTotalCount = strItem.Substring(strItem.IndexOf("/") + 1)
                                    iHistCount = strItem.Substring(0, strItem.IndexOf("/"))
                                    objStringBuilder.Append("<item value=""" & escapeCurlyBracesXML(Encode19429(strParseKey)) & """ hitCount=""" & iHistCount & """ totalCount=""" & iTotalCount & """>" & escapeCurlyBracesXML(Encode19429(strParseKey)) & "</item>" & vbCrLf)
                                Next
                            End If
                            objStringBuilder.Append("</" + field.FieldName + ">" & vbCrLf)
                            objStringBuilder.Append("</StatsData>" & vbCrLf)
                        Next
                    End If

                    '********** statistical data for other input types ***************
                    If Not (IsNothing(aHistogram)) Then
                        ' This pass writes only histogram entries whose name is a choice or
                        ' selection field. The check is a case-sensitive List.Contains, so number
                        ' fields already written above are not repeated here.
                        For iLoop1 = 0 To (aHistogram.Count - 1)

                            ' aHistogram: listing of ArrayList contains question name as 1st arraylist and subsequent items with their respective hits count and total count
                            ' This is things like checkboxes, options, (s|m)select(s) that accept an array of responses. "questions" is an array of arrays
                            Dim questions As ArrayList = aHistogram(iLoop1)
                            If questions.Count > 0 Then
                                'get the filedname from the objStatsData
                                strStatsFieldName = questions(0).ToString()


                                If aChoiceFieldNames.Contains(strStatsFieldName) Then ' multivalue, choice name exists in aStatsFields above
                                    objStringBuilder.Append("<StatsData>" & vbCrLf)
                                    objStringBuilder.Append("<" + strStatsFieldName + ">" & vbCrLf)

                                    ' At this point, an array of "answer @ totalCount/hit" is returned for each subkey of the provided "Question" key.
                                    For iLoopHistCount = 1 To questions.Count - 1

                                        ' Same positional parse as in the number section: the
                                        ' value ends 5 characters before the last comma, the hit
                                        ' count comes before the slash and the total after it.
                                        strParseKey = questions(iLoopHistCount).ToString.Substring(0, questions(iLoopHistCount).ToString.LastIndexOf(",") - 5)
                                        Dim strItem As String = questions(iLoopHistCount).ToString.Substring(questions(iLoopHistCount).ToString.LastIndexOf(",") + 1)
                                        iTotalCount = strItem.Substring(strItem.IndexOf("/") + 1)
                                        iHistCount = strItem.Substring(0, strItem.IndexOf("/"))

                                        objStringBuilder.Append("<item value=""" & escapeCurlyBracesXML(Encode19429(strParseKey)) & """ hitCount=""" & iHistCount & """ totalCount=""" & iTotalCount & """>" & escapeCurlyBracesXML(Encode19429(strParseKey)) & "</item>" & vbCrLf)
                                    Next

                                    objStringBuilder.Append("</" + strStatsFieldName + ">" & vbCrLf)
                                    objStringBuilder.Append("</StatsData>" & vbCrLf)
                                End If
                            End If
                        Next
                    End If

                    ' Each average entry is read as name, count and total at indexes 0, 1 and 2
                    ' and becomes its own StatsData block.
                    If Not (IsNothing(NumberFieldsAverage)) Then
                        For iLoop1 = 0 To (NumberFieldsAverage.Count - 1)
                            Dim arrNumberFieldsAverage As ArrayList = NumberFieldsAverage(iLoop1)
                            Dim strNumbers As String
                            Dim Number As String
                            Dim Total As String
                            If arrNumberFieldsAverage.Count > 0 Then
                                'get the filedname from the objStatsData
                                strNumbers = arrNumberFieldsAverage(0).ToString()
                                Number = arrNumberFieldsAverage(1).ToString()
                                Total = arrNumberFieldsAverage(2).ToString()
                                objStringBuilder.Append("<StatsData>" & vbCrLf)
                                ' The element is named by the encoded name, carries count and
                                ' total as attributes, and repeats the count as its text; no
                                ' average is computed here.
                                objStringBuilder.Append("<" & escapeCurlyBracesXML(Encode19429(strNumbers)) & " count=" & """" + Number + """" + " total=""" + Total + """" & ">" + Number + "</" & escapeCurlyBracesXML(Encode19429(strNumbers)) & ">" & vbCrLf)
                                objStringBuilder.Append("</StatsData>" & vbCrLf)
                            End If
                        Next
                    End If

                    ' The field definition XML is appended only when the list has fields, after
                    ' all the statistics blocks.
                    If bHasFields Then
                        .Append("<ektdesignpackage_list>" & vbCrLf)
                        .Append(strSerialized)
                        .Append("</ektdesignpackage_list>" & vbCrLf)
                    End If
                End If

                ' The closing tag is outside the FormInfo check, so the document is always well
                ' balanced at the root.
                .Append("</Form>")
            End With
            ' The builder is returned only when every step above succeeded.
            Return objStringBuilder.ToString
        Catch ex As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Escapes characters that only need to be converted from escapeXML() function but are not supported on 19429 (eg : conversions of &lt; into &amp;lt;)
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Function Encode19429(ByVal Text As String) As String
        ' Nothing maps to an empty string, which lets callers concatenate results without null
        ' checks.
        If IsNothing(Text) Then
            Return ""
        Else
            ' The five entities are decoded before escapeXML so that already-escaped text is not
            ' escaped twice. "&amp;" is decoded last, so "&amp;lt;" becomes the literal "&lt;"
            ' here rather than "<".
            Text = Text.Replace("&#39;", "'").Replace("&quot;", """").Replace("&gt;", ">").Replace("&lt;", "<").Replace("&amp;", "&")
            ' After the decoding above, both already-escaped and raw input reach escapeXML in the
            ' same decoded form, so each is escaped once.
            Return escapeXML(Text)
        End If
    End Function

#End Region

End Class
