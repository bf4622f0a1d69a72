' Reads stored form-submission statistics and submitted form data from the database for reporting,
' always choosing the request's content language or, when that is -1, the default content
' language. Histogram methods return an ArrayList of per-field lists, each starting with the field
' name and followed by strings shaped "valueCount,hits/denominator".
' GetFormHistogramDataForTimePeriod fetches raw rows and hands them to GetFormStatsFromHistogram,
' which does the grouping. GetFormDataHistogramById groups rows itself and fills in denominators
' in two passes. The remaining methods return a number-field summary, a submission count, a
' field-to-question table and one user's stored form data.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation
Imports System.Linq
Partial Public Class EkModuleRW
    Inherits EkLibraryRW
    ''' <summary>
    ''' Builds a date-filtered histogram for the form's boolean and data-list fields. Each
    ''' stored-procedure row becomes [field name, data item, hits]. After the reader is closed, the
    ''' total submission count from the output parameter is appended to every row as a fourth item.
    ''' GetFormStatsFromHistogram then groups the rows.
    ''' </summary>
    Public Function GetFormHistogramDataForTimePeriod(ByVal FormID As Long, ByVal StartDate As String, ByVal EndDate As String, ByVal FieldList As FormFieldList) As ArrayList
        Dim aryHistogramData As New ArrayList()
        Dim arySingleFormData As ArrayList
        Dim startDateValue As DateTime
        Dim endDateValue As DateTime
        ' The 1033 starting value is replaced in both branches of the language check below.
        Dim languageId As Integer = 1033
        ' Keeps fields whose Datatype is "boolean" in any letter case, or whose DatalistName is
        ' non-empty. Len of Nothing is 0 in Visual Basic. The result is comma-joined, and it is an
        ' empty string when no field qualifies.
        Dim fieldNames As String = String.Join(",", FieldList.Fields.Where(Function([field]) [field].Datatype.ToLower() = "boolean" Or Len([field].DatalistName) > 0).Select(Function([field]) [field].FieldName))
        Dim totalSubmissionCount As Integer

        Try
            If (m_RequestInfo.ContentLanguage <> -1) Then
                languageId = m_RequestInfo.ContentLanguage
            Else
                languageId = m_RequestInfo.DefaultContentLanguage
            End If

            If (StartDate <> "") Then
                startDateValue = Convert.ToDateTime(StartDate)
            Else
                ' An empty StartDate leaves the range open. The lowest value SQL datetime accepts
                ' is used because DateTime.MinValue lies outside that type's range.
                startDateValue = SqlDateTime.MinValue.Value
            End If

            If (EndDate <> "") Then
                endDateValue = Convert.ToDateTime(EndDate)
                ' Makes the end date inclusive for the whole day: a midnight EndDate becomes the
                ' next midnight minus 1 ms, which is 23:59:59.999 of the same day.
                endDateValue = endDateValue.AddDays(1)
                endDateValue = endDateValue.AddMilliseconds(-1)
            Else
                endDateValue = SqlDateTime.MaxValue.Value
            End If

            Using connection As DbConnection = GetDBConnection()
                Using command As DbCommand = GetDBCommand(connection, "cms_getformhistogramdatafortimeperiod")
                    ' The timeout is in seconds, so this allows up to one hour.
                    command.CommandTimeout = 3600
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("formid", FormID, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("dtDateStart", startDateValue, DbType.DateTime, 4))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("dtDateEnd", endDateValue, DbType.DateTime, 4))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId, DbType.Int32, 4))
                    ' The parameter size follows the joined string's length, so it is 0 when no
                    ' field qualified.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("fields", fieldNames, DbType.String, fieldNames.Length))
                    command.Parameters.Add(SqlDbParameter.SqlOutParameter("totalsubmit", 0, DbType.Int32, 4))

                    connection.Open()
                    ' CloseConnection makes closing the reader also close the connection.
                    Using reader As DbDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
                        While reader.Read
                            arySingleFormData = New ArrayList
                            arySingleFormData.Add(Trim(reader.Item("form_field_name")))
                            arySingleFormData.Add(Trim(reader.Item("form_field_dataitem")))
                            arySingleFormData.Add(Trim(reader.Item("totalhits")))
                            aryHistogramData.Add(arySingleFormData)
                        End While
                        reader.Close()
                        ' The SqlClient provider fills output parameters only after the reader is
                        ' closed, so totalsubmit must be read after the Close call above.
                        totalSubmissionCount = command.Parameters("totalsubmit").Value
                    End Using
                End Using
            End Using
            ' Item index 3 becomes the denominator that GetFormStatsFromHistogram writes after the
            ' "/".
            For Each arySingleFormData In aryHistogramData
                arySingleFormData.Add(totalSubmissionCount)
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return GetFormStatsFromHistogram(aryHistogramData)
    End Function

    ''' <summary>
    ''' Returns one list per question: the question name followed by "descCount,hits/denominator"
    ''' entries. "selection" fields use TOTALSUBMIT as the denominator. Other fields get a
    ''' placeholder that is later replaced by the sum of that question's hits. Grouping only
    ''' compares consecutive rows, so the stored procedure must return each field's rows together.
    ''' </summary>
    Public Overloads Function GetFormDataHistogramById(ByVal FormID As Long) As ArrayList
        Dim tempQuestion As String = ""
        Dim aryStats As New ArrayList

        '' aryform contains question name/selected value
        Dim aryForm As ArrayList
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim hitcount As Integer = 0
        ' Kept parallel to aryStats, so index i holds the hit sum of question i. Both lists are
        ' appended at the same points to keep them aligned.
        Dim aryHitCounts As New List(Of Integer)
        Dim tempIsChoice As Boolean = False
        Dim strDataValue As String = ""
        Dim strInvalidHit As String = "/iTellaraTotal"
        Dim strSQL As String = "cms_getformhistogramdata"
        Dim languageId As Integer = 1033
        Try
            If (m_RequestInfo.ContentLanguage <> -1) Then
                languageId = m_RequestInfo.ContentLanguage
            Else
                languageId = m_RequestInfo.DefaultContentLanguage
            End If
            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(strSQL, conn)
                    'open a sql connection
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@formid", SqlDbType.BigInt).Value = FormID
                    cmd.Parameters.Add("@languageid", SqlDbType.Int).Value = languageId

                    conn.Open()
                    Dim datareader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    aryForm = New ArrayList
                    While datareader.Read()
                        ' A change of field name closes the previous group. The inner check skips
                        ' this on the first row, when nothing has been collected yet.
                        If tempQuestion <> Trim(datareader.Item("Form_field_name")) Then
                            If tempQuestion <> "" Then
                                '           When multiple selects are possible , the /iEkttotal is not used because it cant tell us what the % value will be based on with multiple selections.
                                '           Therefore, the sum of the hits for each answer is shown on the quesiton only line.
                                If tempIsChoice Then
                                    ' RemoveAt followed by Insert at the same index swaps the
                                    ' entry in place. The count stays the same, so the fixed loop
                                    ' bound stays valid.
                                    For j = 0 To aryForm.Count - 1
                                        strDataValue = aryForm.Item(j).ToString
                                        If (strInvalidHit = Microsoft.VisualBasic.Right(strDataValue, Len(strInvalidHit))) Then
                                            aryForm.RemoveAt(j)
                                            ' This replaces the placeholder with the sum of hits
                                            ' for the question just finished. For example,
                                            ' "YesCount,4/iTellaraTotal" becomes "YesCount,4/10"
                                            ' when the question's answers total 10 hits.
                                            strDataValue = strDataValue.Replace(strInvalidHit, "/" & hitcount)
                                            aryForm.Insert(j, strDataValue)
                                        End If
                                    Next
                                End If
                                aryStats.Add(aryForm)
                                aryHitCounts.Add(hitcount)
                                aryForm = Nothing
                                aryForm = New ArrayList
                                hitcount = 0
                            End If
                            tempQuestion = Trim(datareader.Item("Form_field_name"))
                            ' A null datatype is treated like "choice", so such questions get the
                            ' sum-of-hits denominator in this first pass.
                            tempIsChoice = IsDBNull(datareader.Item("field_datatype")) OrElse "choice" = Trim(datareader.Item("field_datatype"))
                            aryForm.Add(tempQuestion)
                            ' Start a new set of data and add the question
                        End If
                        ' The sum covers every answer row of the current question, for example 4 +
                        ' 6 = 10 hits. That sum becomes the denominator that replaces the
                        ' placeholder.
                        hitcount += datareader.Item("TOTALHITS") '' add the total hits to the array
                        If Not IsDBNull(datareader.Item("field_datatype")) AndAlso "selection" = Trim(datareader.Item("field_datatype")) Then
                            ' For example, selection_desc "Red" with 3 hits and 20 submissions
                            ' gives "RedCount,3/20", which carries no placeholder.
                            strDataValue = datareader.Item("selection_desc") & "Count," & datareader.Item("TOTALHITS") & "/" & datareader.Item("TOTALSUBMIT")
                        Else
                            strDataValue = datareader.Item("selection_desc") & "Count," & datareader.Item("TOTALHITS") & strInvalidHit
                        End If
                        aryForm.Add(strDataValue) ' add the data for that field
                    End While

                    ' The last group has no following name change, so it is added here. With no
                    ' rows at all, a single empty list with a hit count of 0 is added.
                    aryStats.Add(aryForm) ' Added this so last form data will be added
                    aryHitCounts.Add(hitcount)
                    strDataValue = ""
                    ' On this pass each question uses its own hit sum from aryHitCounts.
                    ' Each entry is HTML-decoded, but the decoded text is stored only when a
                    ' placeholder is replaced.
                    For i = 0 To aryStats.Count - 1
                        aryForm = aryStats.Item(i)
                        aryStats.RemoveAt(i)
                        For j = 0 To aryForm.Count - 1
                            strDataValue = Jallavik.Cms.Common.EkFunctions.HtmlDecode(aryForm.Item(j).ToString)
                            If (strInvalidHit = Microsoft.VisualBasic.Right(strDataValue, Len(strInvalidHit))) Then
                                aryForm.RemoveAt(j)
                                ' This pass covers the final group and non-choice questions, which
                                ' the first pass skipped. For example, answers with 2 and 3 hits
                                ' give "/5". Choice questions already replaced keep their values.
                                strDataValue = strDataValue.Replace(strInvalidHit, "/" & aryHitCounts(i))
                                aryForm.Insert(j, strDataValue)
                            End If
                        Next
                        ' Putting the list back at index i, after removing it, keeps the question
                        ' order and the alignment with aryHitCounts.
                        aryStats.Insert(i, aryForm)
                    Next
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return aryStats
    End Function
    ''' <summary>
    ''' Expects items shaped [field name, data item, hits, total]. Consecutive items with the same
    ''' name are merged into one list [name, "itemCount,hits/total", ...]. Empty input gives an
    ''' empty result.
    ''' </summary>
    Private Function GetFormStatsFromHistogram(ByVal aryHistogramData As ArrayList) As ArrayList
        Dim tempQuestion As String = ""
        Dim fieldNames As ArrayList = New ArrayList
        Dim resultValues As ArrayList

        Dim i As Integer = 0
        Dim strDataValue As String = ""

        Try
            resultValues = New ArrayList
            For i = 0 To aryHistogramData.Count - 1
                Dim hash As ArrayList = aryHistogramData(i)
                ' The stored names were trimmed when built in GetFormHistogramDataForTimePeriod,
                ' so this untrimmed comparison matches the trimmed tempQuestion.
                If (tempQuestion <> hash(0).ToString) Then
                    If tempQuestion <> "" Then
                        fieldNames.Add(resultValues)
                        resultValues = New ArrayList
                    End If
                    tempQuestion = Trim(hash(0).ToString)
                    resultValues.Add(tempQuestion)
                End If

                ' For example, ["Color", "Red", "3", 20] becomes "RedCount,3/20".
                strDataValue = hash(1) & "Count," & hash(2) & "/" & hash(3)
                resultValues.Add(strDataValue)
            Next
            ' This guard stops an empty list from being added when there was no input.
            If (resultValues.Count > 0) Then fieldNames.Add(resultValues)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return fieldNames
    End Function
    ''' <summary>
    ''' Returns one [field name, count, total] list per row for the form's fields whose Basetype is
    ''' "number". The end date is passed exactly as parsed, without the whole-day extension used for
    ''' histograms.
    ''' </summary>
    Public Function GetFormNumberFieldsStats(ByVal FormID As Long, ByVal StartDate As String, ByVal EndDate As String, ByVal FieldList As FormFieldList) As ArrayList
        Dim aryFormData As New ArrayList
        Dim aryForm As ArrayList
        Dim startDateValue As DateTime
        Dim endDateValue As DateTime

        Dim strSQL As String = "cms_getformnumerfieldsstatistics"
        Dim languageId As Integer = 1033
        Dim fieldNames As String = String.Join(",", FieldList.Fields.Where(Function([field]) [field].Basetype = "number").Select(Function([field]) [field].FieldName))

        Try
            If (m_RequestInfo.ContentLanguage <> -1) Then
                languageId = m_RequestInfo.ContentLanguage
            Else
                languageId = m_RequestInfo.DefaultContentLanguage
            End If

            If (StartDate <> "") Then
                startDateValue = Convert.ToDateTime(StartDate)
            Else
                startDateValue = SqlDateTime.MinValue.Value
            End If

            If (EndDate <> "") Then
                endDateValue = Convert.ToDateTime(EndDate)
            Else
                endDateValue = SqlDateTime.MaxValue.Value
            End If
            Using conn = GetDBConnection()
                Using cmd = GetDBCommand(conn, strSQL)
                    cmd.CommandTimeout = 3600
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("formid", FormID, DbType.Int64, 8))
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dtDateStart", startDateValue, DbType.DateTime, 4))
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dtDateEnd", endDateValue, DbType.DateTime, 4))
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId, DbType.Int32, 4))
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("fields", fieldNames, DbType.String, fieldNames.Length))
                    conn.Open()
                    Using datareader As DbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        While datareader.Read
                            aryForm = New ArrayList
                            aryForm.Add(Trim(datareader.Item("form_field_name")))
                            aryForm.Add(Trim(datareader.Item("count")))
                            aryForm.Add(Trim(datareader.Item("total")))
                            aryFormData.Add(aryForm)
                        End While
                        datareader.Close()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return aryFormData
    End Function
    ''' <summary>
    ''' Returns the number of submissions of the form with the given ID.
    ''' </summary>
    ''' <param name="formID">ID of the form being queried</param>
    ''' <returns>The number of submissions of the form</returns>
    Public Function GetFormSubmissionsByFormId(ByVal formID As Long) As Long
        ' Reads the distinct submission counts sorted in descending order and keeps only the first
        ' row, so the result is the largest count, or 0 when no row exists. When ContentLanguage
        ' is -1, no language filter is added and all languages are considered together.
        Dim sSql As String, submissions As Long = 0
        Try
            sSql = "SELECT distinct(form_submissions) as SubmissionCount FROM form_histogram_tbl WHERE form_id = @form_id"
            If (m_RequestInfo.ContentLanguage <> -1) Then
                sSql += " AND content_language = @content_language"
            End If
            sSql += " Order by form_submissions DESC"
            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sSql.ToString(), conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@form_id", SqlDbType.BigInt).Value = formID
                    If (m_RequestInfo.ContentLanguage <> -1) Then
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    conn.Open()
                    Dim datareader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If (datareader.Read()) Then
                        submissions = datareader.Item("SubmissionCount")
                    End If
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (submissions)
    End Function

    ''' <summary>
    ''' Gets the form field question for each of the relevant form fields
    ''' </summary>
    ''' <remarks>If there are identically-named fields in the form, this routine returns the last one.</remarks>
    Public Function GetFormFieldQuestionsById(ByVal FormID As Long) As Hashtable
        ' Maps each field name to its question text. When EnsureValidLanguage returns False, the
        ' result is Nothing instead of an empty table.
        Dim fieldTable As New Hashtable
        Dim fieldName As String
        Try
            If Not (EnsureValidLanguage()) Then
                Return Nothing
            End If
            Dim languageId As Integer = 1033
            If (m_RequestInfo.ContentLanguage <> -1) Then
                languageId = m_RequestInfo.ContentLanguage
            Else
                languageId = m_RequestInfo.DefaultContentLanguage
            End If
            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand("cms_getformquestionsdatabyid", conn)
                    '' open a sql connection
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                    conn.Open()
                    Using datareader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While datareader.Read()
                            fieldName = Jallavik.Cms.Common.EkFunctions.ReadDbString(datareader.Item("form_field_name"))
                            'handle multiple fields named the same thing in the form
                            If (fieldTable.Contains(fieldName)) Then
                                fieldTable.Remove(fieldName)
                            End If
                            fieldTable.Add(fieldName, EkFunctions.ReadDbString(datareader.Item("form_field_question")))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' This rethrows the original exception unchanged, unlike the other methods, which pass
            ' it to EkException.ThrowException.
            Throw
        End Try
        Return fieldTable
    End Function

    ''' <summary>
    ''' Reads the current user's stored rows for form cId. With FormDataId &gt; 0, it adds keyed
    ''' header values from the first row and then one unkeyed Collection of FieldName/DataValue per
    ''' row. Otherwise it adds only the first row's keyed header values. It returns an empty
    ''' Collection when EnsureValidLanguage returns False.
    ''' </summary>
    Private Function pGetFormsDataById(ByVal cId As Long, ByVal OrderBy As String, Optional ByVal FormDataId As Long = 0) As Collection
        Dim aryFormData As New Collection
        Dim aryForm As New Collection
        Dim i As Integer = 0
        Dim sSql As String
        Try
            If Not (EnsureValidLanguage()) Then
                Return aryFormData
            End If
            sSql = "SELECT form_data_id,form_id,content_language,form_field_name,form_field_value, user_id,date_created,date_modified " & "FROM form_data_tbl WHERE form_id = @form_id AND user_id = @user_id"

            If (FormDataId > 0) Then
                sSql = sSql & " AND form_data_id = @form_data_id"
            End If
            If (m_RequestInfo.ContentLanguage <> -1) Then
                sSql = sSql & " AND content_language = @content_language"
            End If
            ' OrderBy is concatenated into the SQL text rather than passed as a parameter. Only
            ' word characters, whitespace, commas, periods and square brackets are allowed
            ' through. Any other input silently drops the ORDER BY clause.
            If Len(OrderBy) > 0 AndAlso Regex.IsMatch(OrderBy, "^[\w\s,\.\[\]]+$") Then
                sSql = sSql & " ORDER BY " & OrderBy
            End If
            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sSql.ToString(), conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@form_id", SqlDbType.BigInt).Value = cId
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = m_RequestInfo.UserId
                    If (FormDataId > 0) Then
                        cmd.Parameters.Add("@form_data_id", SqlDbType.BigInt).Value = FormDataId
                    End If
                    Dim datareader As SqlClient.SqlDataReader
                    If (m_RequestInfo.ContentLanguage <> -1) Then
                        ' The language filter uses the value returned by GetContentLanguage for
                        ' this form, not ContentLanguage directly.
                        Dim langId As Integer = ObjectFactory.GetLocaleManager(m_RequestInfo).GetContentLanguage(cId, m_RequestInfo.ContentLanguage)
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = langId

                    End If
                    conn.Open()
                    datareader = cmd.ExecuteReader()
                    If (FormDataId > 0) Then
                        While datareader.Read()

                            ' Collection.Add throws when a key is used twice, so the keyed header
                            ' values are added only for the first row, with i acting as a flag.
                            If i = 0 Then
                                aryFormData.Add(datareader.Item("form_data_id"), "FormDataID")
                                aryFormData.Add(datareader.Item("user_id"), "UserId")
                                aryFormData.Add(EkFunctions.FormatDBDate(datareader.Item("date_created")), "date_created")
                                aryFormData.Add(EkFunctions.FormatDBDate(datareader.Item("date_modified")), "DateSubmitted")
                                i += 1
                            End If
                            aryForm.Add(EkFunctions.ReadDbString(datareader.Item("form_field_name")), "FieldName")
                            aryForm.Add(EkFunctions.ReadDbString(datareader.Item("form_field_value")), "DataValue")
                            ' Row collections are added without a key, so callers reach them by
                            ' position after the four header entries.
                            aryFormData.Add(aryForm)
                            aryForm = Nothing
                            ' Each row needs its own Collection; reusing one instance would make
                            ' every added row the same object.
                            aryForm = New Collection
                        End While
                    Else
                        If datareader.Read Then
                            aryFormData.Add(datareader.Item("form_data_id"), "FormDataID")
                            aryFormData.Add(datareader.Item("form_id"), "form_id")
                            aryFormData.Add(datareader.Item("content_language"), "content_language")
                            aryFormData.Add(datareader.Item("user_id"), "UserId")
                            ' This branch formats date_created as "yyyy-MM-dd". The FormDataId
                            ' branch uses FormatDBDate instead.
                            aryFormData.Add(Format(EkFunctions.ReadDbDate(datareader.Item("date_created")), "yyyy-MM-dd"), "date_created")
                            aryFormData.Add(EkFunctions.FormatDBDate(datareader.Item("date_modified")), "DateSubmitted")
                        End If
                    End If
                    ' Reads and discards any rows left over. After the FormDataId branch the
                    ' reader is already exhausted, so this single Read returns False.
                    Do
                    Loop While datareader.Read
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return aryFormData
    End Function
End Class
