' Keeps form choice statistics (a histogram of hits and submissions per selectable value) in
' form_histogram_tbl, and moves legacy form validation rules from form_validation_edit into
' form_validation. Choice rows travel as untyped ArrayLists: rows read from the histogram table
' hold selection id, description, hits, submissions and field name at indexes 0 to 4, and the
' duplicate merge relies on that layout. Designed-form choice lists use a separate four-slot
' layout of value, caption, field name and data type. They are built from boolean fields or from
' data lists, which may be filled first from an XML source located by XPath. Every histogram query
' filters on the request's content language, falling back to the default language when it is -1.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.XPath
Imports Jallavik.Cms
Imports Jallavik.Cms.Common

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

    ''' <summary>
    ''' Sends one histogram row to the stored procedure; string parameters are sized to their
    ''' value's length, so a Nothing string throws before the call and the error goes to
    ''' EkException.ThrowException.
    ''' </summary>
    Private Sub AddFormHistogramData(ByVal FormId As Long, ByVal LanguageId As Integer, ByVal FieldName As String, ByVal SelectionDesc As String, ByVal SelectionId As String, ByVal Hits As Integer, ByVal Submissions As Integer, ByVal HistoryId As Long, ByVal DataType As String, ByVal SelectionSeq As Integer, ByVal RowId As String)
        Try

            Using connection As DbConnection = Me.GetDBConnection()
                Using comm As DbCommand = Me.GetDBCommand(connection, "cms_addformhistogram")
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("formid", FormId, DbType.Int64, 8))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", LanguageId, DbType.Int32, 4))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("fieldname", FieldName, DbType.String, FieldName.Length))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("selectionid", SelectionId, DbType.String, SelectionId.Length))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("selectiondesc", SelectionDesc, DbType.String, SelectionDesc.Length))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("hits", Hits, DbType.Int32, 4))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("submissions", Submissions, DbType.Int32, 4))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("historyid", HistoryId, DbType.Int64, 8))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("datatype", DataType, DbType.String, DataType.Length))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("sequence", SelectionSeq, DbType.Int32, 4))

                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("rowid", RowId, DbType.String, RowId.Length))

                    ' The connection is opened only after all parameters are built, so a failure
                    ' while building them never opens it.
                    connection.Open()
                    comm.ExecuteNonQuery()
                End Using 'comm
            End Using


        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Merges adjacent rows whose selection ids (index 0) match, ignoring case, summing their hits
    ''' (index 2) and submissions (index 3). Each merge deletes the matching database row and
    ''' restarts the scan from the top. It ends after a full pass finds no adjacent match, so it
    ''' only catches duplicates that sit next to each other, as the selection_seq ordering tends to
    ''' place them. This method does not write the merged totals back to the database.
    ''' </summary>
    Private Sub AggregateHistogramFieldDuplicates(ByRef ID As Long, ByRef arylOrigHistogramFields As ArrayList)
        Dim lHits As Long = 0
        Dim lSubmissions As Long = 0
        Dim iIndex As Integer = 0
        Dim hChoice As ArrayList

        Dim bDone As Boolean = False
        ' bDone is True only when a merge happened in the pass, so the Do loop runs again until a
        ' pass makes no change.
        Do
            Dim strPrev As String = Nothing
            bDone = False
            iIndex = 0
            For Each hChoice In arylOrigHistogramFields

                ' strPrev starts as Nothing, so the first row never matches; for example, rows
                ' ("A",5,2) then ("a",3,1) match on the second pass step and become one row
                ' ("a","8","3").
                If hChoice.Item(0).ToString.Equals(strPrev, StringComparison.CurrentCultureIgnoreCase) Then
                    lHits = lHits + CLng(hChoice.Item(2))
                    lSubmissions = lSubmissions + CLng(hChoice.Item(3))

                    ' Stepping back one index makes the two RemoveAt calls drop the previous row
                    ' and then the current row, which shifts into the same slot.
                    iIndex = iIndex - 1
                    arylOrigHistogramFields.RemoveAt(iIndex)
                    arylOrigHistogramFields.RemoveAt(iIndex)

                    'remove the dupes from the db
                    RemoveHistogramEntry(ID, hChoice.Item(4), hChoice.Item(0), hChoice.Item(1))

                    ' The totals are stored back as strings, matching the Trim-converted values
                    ' from GetFormChoiceSetFromHistogram that the CLng calls above read.
                    hChoice.RemoveAt(2)
                    hChoice.Insert(2, CStr(lHits))

                    hChoice.RemoveAt(3)
                    hChoice.Insert(3, CStr(lSubmissions))

                    ' The merged row takes the place of the pair; leaving the For Each at once
                    ' avoids enumerating a list that has just been changed.
                    arylOrigHistogramFields.Insert(iIndex, hChoice)
                    bDone = True

                    Exit For
                End If
                ' reset the trackers:
                strPrev = hChoice.Item(0)
                ' The trackers hold only the last row seen, so any comparison is with the
                ' immediate neighbour and never with earlier rows.
                lHits = CLng(hChoice.Item(2))
                lSubmissions = CLng(hChoice.Item(3))
                iIndex = iIndex + 1
            Next hChoice
            hChoice = Nothing
        Loop Until bDone = False


    End Sub

#Region "Histogram Support"
    ''' <summary>
    ''' Updates a single choice row through a stored procedure, using the request language with the
    ''' same -1 fallback as the other histogram methods.
    ''' </summary>
    Private Sub UpdateSingleHistogramFieldDef(ByRef FormID As Long, ByRef strChoiceName As String, ByRef strChoiceDesc As String, ByVal iHitCount As Long, ByVal iSubmits As Long, ByVal iHistoryId As Long, ByVal strQuestion As String, ByVal iSeq As Integer)
        Dim langId As Integer

        If (m_RequestInfo.ContentLanguage <> -1) Then
            langId = m_RequestInfo.ContentLanguage
        Else
            langId = m_RequestInfo.DefaultContentLanguage
        End If

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using comm As New SqlCommand("dbo.cms_updatesinglehistogramfielddef", conn)

                comm.CommandType = CommandType.StoredProcedure
                comm.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                comm.Parameters.Add("@content_language", SqlDbType.Int).Value = langId
                comm.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = strQuestion
                comm.Parameters.Add("@selection_id", SqlDbType.NVarChar, 255).Value = strChoiceName
                comm.Parameters.Add("@selection_desc", SqlDbType.NVarChar, 1500).Value = strChoiceDesc
                ' CInt throws OverflowException if a Long count or history id is outside the Int32
                ' range; there is no Try block here, so the exception reaches the caller
                ' unwrapped.
                comm.Parameters.Add("@hits", SqlDbType.Int).Value = CInt(iHitCount)
                comm.Parameters.Add("@form_submissions", SqlDbType.Int).Value = CInt(iSubmits)
                comm.Parameters.Add("@history_id", SqlDbType.Int).Value = CInt(iHistoryId)
                comm.Parameters.Add("@selection_seq", SqlDbType.Int).Value = iSeq

                conn.Open()

                comm.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Deletes every histogram row for the form and language whose field name, selection id and
    ''' description all match exactly. The ByRef arguments are only read.
    ''' </summary>
    Private Sub RemoveHistogramEntry(ByRef FormID As Long, ByRef strQuestionName As String, ByRef strChoiceName As String, ByRef strChoiceDesc As String)
        Dim sSql As String
        Dim iLanguageId As Integer

        Try
            If (m_RequestInfo.ContentLanguage <> -1) Then
                iLanguageId = m_RequestInfo.ContentLanguage
            Else
                iLanguageId = m_RequestInfo.DefaultContentLanguage
            End If

            sSql = "DELETE FROM form_histogram_tbl WHERE form_id = @form_id AND content_language = @content_language"
            sSql += " AND form_field_name = @form_field_name AND selection_id = @selection_id AND selection_desc = @selection_desc"

            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New Data.SqlClient.SqlCommand(sSql.ToString, sqlConnection)
                    With sqlCommand
                        .CommandType = CommandType.Text
                        .Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                        .Parameters.Add("@content_language", SqlDbType.Int).Value = iLanguageId
                        ' These NVarChar parameters have no explicit size, so ADO.NET infers it
                        ' from each value.
                        .Parameters.Add("@form_field_name", SqlDbType.NVarChar).Value = strQuestionName
                        .Parameters.Add("@selection_id", SqlDbType.NVarChar).Value = strChoiceName
                        .Parameters.Add("@selection_desc", SqlDbType.NVarChar).Value = strChoiceDesc
                    End With
                    sqlConnection.Open()
                    sqlCommand.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Retrieve form histogram data for a list of radio/checkbox buttons or boolean field types on a form.
    ''' </summary>
    ''' <param name="FormID"></param>
    ''' <param name="aryFormFieldLIst"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDesignedFormChoiceSet(ByRef FormID As Long, ByRef aryFormFieldLIst As FormFieldList) As ArrayList
        Dim x As Integer
        Dim iDl As Integer
        Dim strQuestion As String
        Dim strDatalistName As String
        Dim strValue As String
        Dim strDisplayValue As String
        Dim sDatatype As String
        Dim hChoiceValue As ArrayList

        ' Each entry is a four-slot list of value, caption, field name and data type. Fields are
        ' visited in order, so the result keeps the form's field order.
        Dim ftDesignedForm As New ArrayList

        Try
            Dim iFieldCount As Integer = aryFormFieldLIst.Fields.Length - 1
            For x = 0 To iFieldCount
                strQuestion = aryFormFieldLIst.Fields(x).FieldName
                strDatalistName = aryFormFieldLIst.Fields(x).DatalistName
                sDatatype = aryFormFieldLIst.Fields(x).Datatype

                ' Boolean fields do not use a data list and always yield the fixed pair
                ' true/checked and false/unchecked. A field whose Datatype is Nothing throws here,
                ' and the error goes to the Catch block.
                If ("boolean" = aryFormFieldLIst.Fields(x).Datatype.ToLower()) Then 'boolean field
                    hChoiceValue = New ArrayList
                    hChoiceValue.Insert(0, "true")
                    hChoiceValue.Insert(1, "checked")
                    hChoiceValue.Insert(2, strQuestion)
                    hChoiceValue.Insert(3, sDatatype)
                    ftDesignedForm.Add(hChoiceValue)
                    hChoiceValue = Nothing

                    hChoiceValue = New ArrayList
                    hChoiceValue.Insert(0, "false")
                    hChoiceValue.Insert(1, "unchecked")
                    hChoiceValue.Insert(2, strQuestion)
                    hChoiceValue.Insert(3, sDatatype)
                    ftDesignedForm.Add(hChoiceValue)
                    hChoiceValue = Nothing
                Else
                    ' When the form has no data lists, non-boolean fields add nothing.
                    If Not (IsNothing(aryFormFieldLIst.Datalists)) Then
                        Dim nDatalistCount As Integer = aryFormFieldLIst.Datalists.Length - 1
                        For iDl = 0 To nDatalistCount
                            ' The name comparison is exact and case-sensitive. Every data list
                            ' with a matching name contributes its items, not just the first one.
                            If (strDatalistName = aryFormFieldLIst.Datalists(iDl).Name) Then
                                Dim ddlItem As FormFieldDatalistItem()

                                Dim hChoiceItem As FormFieldDatalistItem

                                'choice found, go retrieve the datalist of choices:
                                ddlItem = aryFormFieldLIst.Datalists(iDl).DatalistItems
                                ' Dynamic lists are filled on demand. GetDynamicDataList stores
                                ' the items on the shared data list object, so later fields that
                                ' use the same list reuse them without reloading.
                                If IsNothing(ddlItem) Then
                                    'we dont have the data, get it now:
                                    GetDynamicDataList(aryFormFieldLIst.Datalists(iDl))
                                    ddlItem = aryFormFieldLIst.Datalists(iDl).DatalistItems
                                End If

                                If Not (IsNothing(ddlItem)) Then
                                    For Each hChoiceItem In ddlItem
                                        If Not (IsNothing(hChoiceItem)) Then
                                            strValue = hChoiceItem.DataValue
                                            strDisplayValue = hChoiceItem.DisplayValue
                                            ' A missing value becomes an empty string, and a
                                            ' missing caption falls back to the value. Nothing
                                            ' entries are skipped above, which covers the single
                                            ' empty slot GetDynamicDataList leaves when its select
                                            ' finds no node.
                                            If (strValue Is Nothing) Then
                                                strValue = ""
                                            End If
                                            If (strDisplayValue Is Nothing) Then
                                                strDisplayValue = strValue
                                            End If

                                            hChoiceValue = New ArrayList
                                            hChoiceValue.Insert(0, strValue)
                                            hChoiceValue.Insert(1, strDisplayValue)
                                            hChoiceValue.Insert(2, strQuestion)
                                            hChoiceValue.Insert(3, sDatatype)
                                            ftDesignedForm.Add(hChoiceValue)
                                            hChoiceValue = Nothing
                                        End If
                                    Next
                                End If 'IsNothing(ddlItem
                            End If 'strDatalistName = aryFormFieldLIst.Datalists(iDl).Name
                        Next iDl
                    End If 'Not(IsNothing(aryFormFieldLIst.Datalists)) Then
                End If
            Next x
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return ftDesignedForm
    End Function

    ''' <summary>
    ''' Retrieve a list of data list items by querying a XML datalist source.
    ''' </summary>
    ''' <param name="FormDataList">FormFielDatalist object containing form schema datalist configuration information.</param>
    Private Sub GetDynamicDataList(ByRef FormDataList As FormFieldDatalist)
        ' Fills FormDataList.DatalistItems from an XML document. DataSrc gives the location,
        ' DataSelect picks the first item node, ValueXPath and CaptionXPath are read relative to
        ' each item, and DataNamespaces optionally supplies prefix bindings.
        Dim strDLName As String
        Dim dlTmp As New Xml.XmlDocument()
        Dim ns As XmlNamespaceManager = Nothing
        Dim iNamespaces As Integer
        Dim arryNamespaces As String()
        Dim arryNS As String()
        Dim strNamespacePrefix As String = ""
        Dim strNamespaceUri As String = ""

        Dim navigator As XPathNavigator = Nothing
        Dim hItem As FormFieldDatalistItem
        Dim hDatalistItems As FormFieldDatalistItem()
        Dim bNext As Boolean = True

        Try
            ' A Nothing DataSrc marks a static list, so DatalistItems is left as it is.
            If (FormDataList.DataSrc Is Nothing) Then
                'Not a dynamic dataList
                Return
            End If

            ' instantiate and read XML
            strDLName = FormDataList.DataSrc
            ' A source with no scheme is treated as relative to the current host. For example,
            ' plain http with HostPort "8080" produces the scheme, the host, ":8080" and then
            ' DataSrc; port 80 or 443 adds no port.
            If strDLName.IndexOf("://") = -1 Then
                Dim protocol As String
                If m_RequestInfo.HttpsProtocol.ToLower = "on" Then
                    protocol = "https://"

                    protocol += m_RequestInfo.HostUrl
                    ' Under HTTPS only port 443 is left implicit; under plain HTTP both 80 and 443
                    ' are left out.
                    If m_RequestInfo.HostPort <> "443" Then protocol += ":" & m_RequestInfo.HostPort
                Else
                    protocol = "http://"
                    protocol += m_RequestInfo.HostUrl
                    If m_RequestInfo.HostPort <> "80" And m_RequestInfo.HostPort <> "443" Then
                        protocol = protocol & ":" & m_RequestInfo.HostPort
                    End If
                End If
                strDLName = protocol & strDLName
            End If
            ' XmlDocument.Load accepts a URL or a file path, so the source is fetched at this
            ' point.
            dlTmp.Load(strDLName)
            'Changed from the XMLReader to the inner XML and XPathDocument
            'This allows us to load prefix namespaces.
			Dim strXMLDoc As String = dlTmp.InnerXml
			' The loaded markup is re-parsed into an XPathDocument for read-only XPath navigation.
			Dim xPathDoc As New XPathDocument(New System.IO.StringReader(strXMLDoc))
            navigator = xPathDoc.CreateNavigator()
            'get XPathNavigator object.
            ns = New XmlNamespaceManager(navigator.NameTable)
            ' An empty or Nothing DataNamespaces string means DataSelect runs without a namespace
            ' manager.
            If Not ((IsNothing(FormDataList.DataNamespaces)) OrElse Len(FormDataList.DataNamespaces) = 0) Then
                'Namespaces have been populated from the XML file.
                If FormDataList.DataNamespaces.IndexOf(",") > 0 Then
                    arryNamespaces = FormDataList.DataNamespaces.Split(","c)
                Else
                    ReDim arryNamespaces(0)
                    arryNamespaces(0) = FormDataList.DataNamespaces
                End If
                For iNamespaces = 0 To arryNamespaces.Length() - 1
                    arryNS = arryNamespaces(iNamespaces).Split("="c)
                    ' Each entry is split on "="; the prefix is the text after the first ":" on
                    ' the left side, so "xmlns:p" gives "p". With no colon, IndexOf returns -1 and
                    ' the whole left side is used.
                    strNamespacePrefix = arryNS(0).Substring(arryNS(0).IndexOf(":") + 1)
                    ' An entry with no "=" has no arryNS(1), so this throws and the error goes to
                    ' the Catch block.
                    strNamespaceUri = EkConstants.RemoveQuotedValue(arryNS(1))
                    If Len(strNamespaceUri) > 0 And Len(strNamespacePrefix) > 0 Then
                        ns.AddNamespace(strNamespacePrefix, strNamespaceUri)
                        strNamespacePrefix = ""
                        strNamespaceUri = ""
                    End If
                Next
                'if there are namespace prefixes defined, then use them:
                navigator.MoveToRoot()
                ' SelectSingleNode returns the first match or Nothing; Nothing makes the loop
                ' below add no items.
                navigator = navigator.SelectSingleNode(FormDataList.DataSelect, ns)
            Else
                ' if no prefixes, just search for the node:
                navigator.MoveToRoot()
                navigator = navigator.SelectSingleNode(FormDataList.DataSelect)
            End If

            Dim nItemCount As Integer = 0
            ' The array starts with one empty slot. If no node was selected it is stored as a
            ' one-element array holding Nothing.
            hDatalistItems = New FormFieldDatalistItem(0) {}
            ' Starting at the selected node, items are read from it and then from each following
            ' sibling until MoveToNext fails.
            Do Until ((IsNothing(navigator) = True) Or ((bNext = False)))
                nItemCount = nItemCount + 1
                ReDim Preserve hDatalistItems(nItemCount - 1)
                hItem = New FormFieldDatalistItem
                ' If ValueXPath or CaptionXPath matches nothing, SelectSingleNode returns Nothing
                ' and reading InnerXml throws, which ends the whole load through the Catch block.
                hItem.DataValue = navigator.SelectSingleNode(FormDataList.ValueXPath, ns).InnerXml
                hItem.DisplayValue = navigator.SelectSingleNode(FormDataList.CaptionXPath, ns).InnerXml
                hDatalistItems(nItemCount - 1) = hItem

                bNext = navigator.MoveToNext

            Loop
            ' The list is only assigned after every item has been read, so a failure midway leaves
            ' DatalistItems unchanged.
            FormDataList.DatalistItems = hDatalistItems
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Retrieves all form choice sets (radio or checkbox) on a form from the histogram_tbl datatable for a given form ID.
    ''' </summary>
    ''' <param name="FormID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFormChoiceSetFromHistogram(ByVal FormID As Long) As ArrayList
        Dim sSql As String
        Dim hChoiceValue As ArrayList
        Dim ftChoiceSet As New ArrayList

        Try

            Dim iLanguageId As Integer
            ' Uses the same language fallback as RemoveHistogramEntry, so aggregation reads and
            ' deletes the same language's rows.
            If (m_RequestInfo.ContentLanguage <> -1) Then
                iLanguageId = m_RequestInfo.ContentLanguage
            Else
                iLanguageId = m_RequestInfo.DefaultContentLanguage
            End If

            ' Ordering by selection_seq keeps the choices in display order, and that is what lets
            ' AggregateHistogramFieldDuplicates find duplicates by adjacency.
            sSql = "SELECT selection_id, selection_desc, hits, form_submissions, form_field_name FROM form_histogram_tbl "
            sSql += " WHERE form_id = @form_id AND content_language = @content_language ORDER BY selection_seq"

            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New Data.SqlClient.SqlCommand(sSql.ToString, sqlConnection)
                    With sqlCommand
                        .CommandType = CommandType.Text
                        .Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                        .Parameters.Add("@content_language", SqlDbType.Int).Value = iLanguageId
                    End With
                    sqlConnection.Open()
                    Dim dr As Data.SqlClient.SqlDataReader = sqlCommand.ExecuteReader
                    While dr.Read
                        hChoiceValue = New ArrayList
                        ' Trim turns every column into a string, including the numeric hits and
                        ' submissions, which callers convert back with CLng.
                        hChoiceValue.Insert(0, Trim(dr("selection_id")))
                        hChoiceValue.Insert(1, Trim(dr("selection_desc")))
                        hChoiceValue.Insert(2, Trim(dr("hits")))
                        hChoiceValue.Insert(3, Trim(dr("form_submissions")))
                        hChoiceValue.Insert(4, Trim(dr("form_field_name")))
                        ftChoiceSet.Add(hChoiceValue)
                        hChoiceValue = Nothing
                    End While
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return ftChoiceSet
    End Function

#End Region

#Region "Form and Interstitial Form Validation"

    ''' <summary>
    ''' Gets all form validation data from v8.6 or earlier content and writes it to  the form_validation table in v9.0 or later format.
    ''' </summary>
    ''' <param name="ID">The id of the form.</param>
    ''' <returns> True it fails, False otherwise</returns>
    ''' <remarks></remarks>
    Public Function PublishFormValidation(ByVal ID As Long) As Boolean
        Dim aContent As New Collection
        Dim aFormData As New Collection
        Dim sSql As String
        Dim dr As SqlClient.SqlDataReader
        Dim maxID As Long

        Try
            ' Copies each row into a keyed Collection, then publishes every rule to
            ' form_validation and records it against the content's latest history id.
            sSql = "SELECT validation_id, user_id, content_id, content_language,validation_type, min_value, max_value, validation_message, date_created, date_modified"
            sSql += " FROM form_validation_edit WHERE content_id = @content_id"

            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New Data.SqlClient.SqlCommand(sSql.ToString, sqlConnection)
                    With sqlCommand
                        .CommandType = CommandType.Text
                        .Parameters.Add("@content_id", SqlDbType.BigInt).Value = ID
                    End With
                    sqlConnection.Open()
                    dr = sqlCommand.ExecuteReader
                    ' Each row gets its own Collection because Collection keys must be unique;
                    ' adding "validation_id" a second time to the same Collection would throw.
                    While dr.Read
                        aFormData.Add(CLng(dr("validation_id")), "validation_id")
                        aFormData.Add(CLng(dr("user_id")), "user_id")
                        aFormData.Add(CLng(dr("content_id")), "content_id")
                        aFormData.Add(CLng(dr("content_language")), "content_language")
                        aFormData.Add(CLng(dr("validation_type")), "validation_type")

                        ' CLng will choke on a complete string. 
                        aFormData.Add(EkFunctions.ReadDbString(dr("min_value")), "min_val")

                        ' CLng will choke on a complete string.
                        aFormData.Add(EkFunctions.ReadDbString(dr("max_value")), "max_val")
                        aFormData.Add(EkFunctions.ReadDbString(dr("validation_message")), "validation_message")
                        aFormData.Add(EkFunctions.ReadDbDate(dr("date_created")), "date_created")
                        aFormData.Add(EkFunctions.ReadDbDate(dr("date_modified")), "date_modified")


                        ' The keys min_val and max_val differ from the column names, and
                        ' AddValidationToPublishTbl reads these exact keys, so the two methods
                        ' must stay in step.
                        aContent.Add(aFormData)
                        aFormData = Nothing
                        aFormData = New Collection
                    End While 'dr.Read
                End Using 'sqlCommand
            End Using ' sqlConnection

            ' Get the lastest history_id of the pages primary content block in v9.0 
            maxID = GetMaxContentHistoryID(ID)


            ' If Data exists, publish to the new table
            If aContent.Count > 0 Then
                ' maxID is fetched even when there are no rows. With no history it is 0, and that
                ' value is passed to AddValidationToHistory.
                Dim oRow As Collection
                For Each oRow In aContent
                    AddValidationToPublishTbl(oRow)
                    AddValidationToHistory(maxID, oRow)
                Next
            End If

            ' we are done
            Return False

        Catch ex As Exception
            EkException.ThrowException(ex)

        End Try
    End Function

    ''' <summary>
    ''' The function adds form validation information into the form_validation table.
    ''' </summary>
    ''' <param name="RuleData">The field data as parsed by cms_util.</param>
    ''' <returns> True it fails, False otherwise</returns>
    ''' <remarks></remarks>
    Public Function AddValidationToPublishTbl(ByVal RuleData As Object) As Boolean

        Try
            ' When the language check fails, Exit Try skips the insert and the function ends
            ' without a Return, so it yields False, the same result as success.
            If (EnsureValidLanguage() = False) Then
                Exit Try
            End If
            Dim sSql As String
            sSql = "INSERT INTO form_validation (validation_id,content_id,content_language,user_id,validation_type,min_value,max_value,validation_message,date_modified,date_created)"
            sSql += " VALUES(@validation_id,@content_id,@content_language,@user_id,@validation_type,@min_value,@max_value,@validation_message,@date_modified,@date_created)"

            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New Data.SqlClient.SqlCommand(sSql.ToString, sqlConnection)
                    With sqlCommand
                        .CommandType = CommandType.Text

                        ' RuleData is an Object, so these key lookups are late-bound calls to the
                        ' Collection's default Item property; a missing key throws and the error
                        ' goes to the Catch block.
                        .Parameters.Add("@validation_id", SqlDbType.BigInt).Value = CType(RuleData("validation_id"), Long)
                        .Parameters.Add("@content_id", SqlDbType.BigInt).Value = CType(RuleData("content_id"), Long)
                        ' The language comes from the current request, not from the row's own
                        ' content_language value.
                        .Parameters.Add("@content_language", SqlDbType.Int).Value = CType(m_RequestInfo.ContentLanguage, Integer)
                        .Parameters.Add("@user_id", SqlDbType.BigInt).Value = CType(RuleData("user_id"), Long)
                        .Parameters.Add("@validation_type", SqlDbType.Int).Value = CType(RuleData("validation_type"), Integer)
                        ' Min and max stay as strings, sized to 50 characters, to match how
                        ' PublishFormValidation read them.
                        .Parameters.Add("@min_value", SqlDbType.NVarChar, 50).Value = RuleData("min_val")
                        .Parameters.Add("@max_value", SqlDbType.NVarChar, 50).Value = RuleData("max_val")
                        .Parameters.Add("@validation_message", SqlDbType.NVarChar, 255).Value = RuleData("validation_message")
                        ' Dates are passed through EkFunctions.FormatDate with the provider name
                        ' before being bound as DateTime values.
                        .Parameters.Add("@date_modified", SqlDbType.DateTime).Value = EkFunctions.FormatDate(RuleData("date_modified"), m_RequestInfo.ProviderInvariantName)
                        .Parameters.Add("@date_created", SqlDbType.DateTime).Value = EkFunctions.FormatDate(RuleData("date_created"), m_RequestInfo.ProviderInvariantName)

                    End With
                    sqlConnection.Open()
                    sqlCommand.ExecuteNonQuery()
                End Using
            End Using

            ' False means success here, as the summary's "True it fails" convention states.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Gets the max history_id for the provided item.
    ''' </summary>
    ''' <param name="cId">The content id.</param>
    ''' <returns> Long or 0</returns>
    ''' <remarks></remarks>
    Public Function GetMaxContentHistoryID(ByVal cId As Long) As Long
        Dim ID As Long
        Dim sSql As String

        Try
            ' A failed language check exits with ID still 0, the same result as content with no
            ' history.
            If (EnsureValidLanguage() = False) Then
                Exit Try
            End If

            sSql = "SELECT MAX(history_id) as HistoryID FROM content_history WHERE (content_id = @content_id)"

            ' The language filter is applied only for a specific language; with -1 the maximum is
            ' taken across all languages of the content.
            If m_RequestInfo.ContentLanguage <> -1 Then
                sSql &= " AND content_language=@content_language"
            End If

            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New Data.SqlClient.SqlCommand(sSql.ToString, sqlConnection)

                    sqlCommand.CommandType = CommandType.Text
                    sqlCommand.Parameters.Add("@content_id", SqlDbType.BigInt).Value = cId
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        sqlCommand.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    sqlConnection.Open()

                    Dim dr As SqlClient.SqlDataReader

                    dr = sqlCommand.ExecuteReader
                    ' MAX over no matching rows returns one row holding NULL, so the IsDBNull
                    ' check keeps ID at 0 in that case.
                    If dr.Read AndAlso Not IsDBNull(dr("HistoryID")) Then
                        ID = CLng(dr("HistoryID"))
                    End If
                End Using
            End Using

            ' The result is 0 when there is no history, otherwise the highest history_id that was
            ' found.
            Return ID


        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function


#End Region

End Class
