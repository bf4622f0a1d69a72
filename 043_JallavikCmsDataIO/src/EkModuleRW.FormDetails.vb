' Reads and writes a content system's form definitions and their submitted field data, working
' directly on form_tbl and form_data_tbl or through stored procedures. Each method opens its own
' SqlConnection from m_RequestInfo.ConnectionString and disposes it before returning, so calls can
' be made in any order and no state is shared beyond m_RequestInfo. Results come back as VB
' Collections, each row a nested Collection keyed by upper-case column names such as
' "FORM_FIELD_NAME". The current content language in m_RequestInfo decides which language rows are
' read or changed, and -1 there means no single language is chosen.
Imports System.Data.SqlClient

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

#Region "Private members"
#End Region
    ''' <summary>
    ''' Returns every submitted field row of one form between two dates, one keyed Collection per
    ''' row. FormData must hold FORM_ID, START_DATE and END_DATE, because Collection.Item throws
    ''' when a key is missing. Field_Name and Query_Language are optional.
    ''' </summary>
    Public Function GetAllFormData(ByVal FormData As Collection) As Collection
        Dim FormData1 As New Collection
        Dim AllData As New Collection
        Dim sQuery As String = ""
        Dim dtStart As Object
        Dim dtEnd As Object

        Dim iQueryLanguage As Integer = 0

        Dim iContentLanguage As Integer = 0


        ' AndAlso stops the Item lookup when the key is absent. An empty field name leaves sQuery
        ' as "".
        If (Common.EkFunctions.DoesKeyExist(FormData, "Field_Name") AndAlso FormData.Item("Field_Name") <> "") Then
            sQuery = CStr(FormData.Item("Field_Name"))
        End If
        If (Common.EkFunctions.DoesKeyExist(FormData, "Query_Language") AndAlso FormData.Item("Query_Language") <> "") Then
            iQueryLanguage = CType(FormData.Item("Query_Language"), Integer)
        End If
        ' Worked example: with ContentLanguage 1033 and no Query_Language, iQueryLanguage stays 0,
        ' so 1033 is used. A Query_Language of "-1", or a ContentLanguage of -1, switches to
        ' DefaultContentLanguage.
        If (m_RequestInfo.ContentLanguage <> -1) And (iQueryLanguage <> -1) Then
            iContentLanguage = m_RequestInfo.ContentLanguage
        Else
            iContentLanguage = m_RequestInfo.DefaultContentLanguage
        End If
        ' The day bounds are appended here so the start covers the start date from midnight and
        ' the end runs to the last second of the end date.
        dtStart = Common.EkFunctions.GetStartDate(FormData.Item("START_DATE") & " 00:00:00.000")
        dtEnd = Common.EkFunctions.GetEndDate(FormData.Item("END_DATE") & " 23:59:59.000")
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand("dbo.cms_getallformdata", connection)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("form_id", CLng(FormData.Item("FORM_ID")), System.Data.DbType.Int64, 8))
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("dtDateStart", dtStart, System.Data.DbType.DateTime, 4))
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("dtDateEnd", dtEnd, System.Data.DbType.DateTime, 4))
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("content_language", iContentLanguage, System.Data.DbType.Int32, 4))
                ' user_id, pagesize and pageindex are passed as fixed values, so none of them come
                ' from the caller.
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("user_id", 0, System.Data.DbType.Int64, 8))
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("form_field_name", sQuery, System.Data.DbType.String, 50))
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("pagesize", 1, System.Data.DbType.Int32, 4))
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("pageindex", 9999, System.Data.DbType.Int32, 4))
                command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlOutParameter("recordsaffected", 0, System.Data.DbType.Int32, 4))
                connection.Open()
                Dim reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    ' The column names become the keys callers use. A key may be added only once
                    ' per Collection, which is why FormData1 is replaced after each row.
                    FormData1.Add(Convert.ToInt64(reader("form_data_id")), "FORM_DATA_ID")
                    FormData1.Add(Convert.ToInt64(reader("form_id")), "FORM_ID")
                    FormData1.Add(CLng(reader("content_language")), "CONTENT_LANGUAGE")
                    FormData1.Add(Common.EkFunctions.ReadDbString(reader("form_field_name")), "FORM_FIELD_NAME")
                    FormData1.Add(Common.EkFunctions.ReadDbString(reader("form_field_value")), "FORM_FIELD_VALUE")
                    FormData1.Add(Convert.ToInt64(reader("user_id")), "USER_ID")
                    ' Both dates are formatted for display in the user's time zone, so callers
                    ' receive display values rather than raw database DateTimes.
                    FormData1.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(reader("date_modified"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DATE_MODIFIED")
                    FormData1.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(reader("date_created"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DATE_CREATED")
                    AllData.Add(FormData1)
                    ' A new Collection is started so the next row neither overwrites nor clashes
                    ' with the keys of the one just stored in AllData.
                    FormData1 = New Collection
                End While

            End Using
        End Using
        Return AllData
    End Function

    ''' <summary>
    ''' Returns the field rows of a single submission, identified by FormID and FormDataID. By
    ''' default the rows are limited to the current content language.
    ''' </summary>
    Public Function GetFormFieldDataByDataId(ByVal FormID As Long, ByVal FormDataID As Long, Optional ByVal bWithContentLang As Boolean = True) As Collection
        Dim dic As New Collection
        Dim oEnum As New Collection
        Try
            Dim query As String = "SELECT form_data_id,form_id,content_language,form_field_name,form_field_value,user_id,date_modified,date_created"
            query = query & " FROM form_data_tbl WHERE form_id=@form_id AND form_data_id=@form_data_id"
            ' The language filter applies only when bWithContentLang is True and a language is
            ' set. The same test is repeated when parameters are added, and both must stay in
            ' step, or the SQL would name a parameter that was never supplied.
            If bWithContentLang Then
                If m_RequestInfo.ContentLanguage <> -1 Then
                    query = query & " AND content_language=@content_language"
                End If
            End If
            ' Ordering by field name gives a stable field order within the submission.
            query = query & " ORDER BY form_data_id,form_id,form_field_name"
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(query.ToString, connection)
                    Dim uReader As SqlDataReader
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = CObj(FormID)
                    command.Parameters.Add("@form_data_id", SqlDbType.BigInt).Value = CObj(FormDataID)
                    If bWithContentLang Then
                        If m_RequestInfo.ContentLanguage <> -1 Then
                            command.Parameters.Add("@content_language", SqlDbType.Int).Value = CObj(m_RequestInfo.ContentLanguage)
                        End If
                    End If
                    connection.Open()
                    uReader = command.ExecuteReader()
                    While uReader.Read()
                        ' A fresh Collection per row keeps the keyed Adds unique. Reusing one
                        ' would throw on the second row's "FORM_DATA_ID".
                        dic = New Collection
                        dic.Add(Convert.ToInt64(uReader("form_data_id")), "FORM_DATA_ID")
                        dic.Add(Convert.ToInt64(uReader("form_id")), "FORM_ID")
                        dic.Add(CLng(uReader("content_language")), "CONTENT_LANGUAGE")
                        dic.Add(Common.EkFunctions.ReadDbString(uReader("form_field_name")), "FORM_FIELD_NAME")
                        dic.Add(Common.EkFunctions.ReadDbString(uReader("form_field_value")), "FORM_FIELD_VALUE")
                        dic.Add(Convert.ToInt64(uReader("user_id")), "USER_ID")
                        dic.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(uReader("date_modified"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DATE_MODIFIED")
                        dic.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(uReader("date_created"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DATE_CREATED")
                        oEnum.Add(dic)
                    End While
                End Using
            End Using
            Return oEnum
        Catch ex As Exception
            ' Any failure, including a missing column or a failed conversion, is handed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the stored value of each submitted field for one existing submission and records
    ''' UserId as the editor. It only updates rows that already exist: a field name with no matching
    ''' row for this form, submission and language changes nothing.
    ''' </summary>
    Public Sub UpdateFormFieldData(ByVal FormID As Long, ByVal FormDataID As Long, ByVal SubmittedData As Jallavik.Cms.FormSubmittedData, ByVal UserId As Long)
        Dim CID As Integer
        Dim i As Integer
        Dim oFormFieldDataItem As Jallavik.Cms.FormFieldDataItem
        Dim sQuery As String = ""
        ' Nothing is written if the language check fails, if SubmittedData or its DataItems is
        ' Nothing, or if DataItems is empty.
        If (EnsureValidLanguage()) Then
            If (Not (IsNothing(SubmittedData))) Then
                If (Not (IsNothing(SubmittedData.DataItems))) Then
                    If SubmittedData.DataItems.Length <> 0 Then
                        ' A ContentLanguage of -1 falls back to DefaultContentLanguage, so the
                        ' update always targets exactly one language.
                        If (m_RequestInfo.ContentLanguage <> -1) Then
                            CID = m_RequestInfo.ContentLanguage
                        Else
                            CID = m_RequestInfo.DefaultContentLanguage
                        End If
                        sQuery = "UPDATE form_data_tbl SET user_id=@user_id, date_modified=GETUTCDATE(), form_field_value=@form_field_value WHERE form_id=@form_id AND form_data_id=@form_data_id AND content_language=@content_language AND form_field_name=@form_field_name"
                        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                            Using command As New SqlCommand(sQuery.ToString(), connection)
                                command.CommandType = CommandType.Text
                                ' One open connection and one command serve the whole loop. Each
                                ' field becomes its own UPDATE, with no transaction around them,
                                ' so an exception partway leaves the earlier fields already
                                ' changed.
                                connection.Open()
                                For i = 0 To (SubmittedData.DataItems.Length - 1)
                                    oFormFieldDataItem = SubmittedData.DataItems(i)
                                    ' The parameters must be cleared before they are re-added.
                                    ' Otherwise the second pass would add duplicate parameter
                                    ' names to the same command.
                                    command.Parameters.Clear()
                                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CObj(UserId)
                                    command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = CObj(FormID)
                                    command.Parameters.Add("@form_data_id", SqlDbType.BigInt).Value = CObj(FormDataID)
                                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = CObj(CID)
                                    ' A size of -1 sends the value as nvarchar(max), so long field
                                    ' values are not cut. Field names are limited to 50
                                    ' characters.
                                    command.Parameters.Add("@form_field_value", SqlDbType.NVarChar, -1).Value = CObj(oFormFieldDataItem.DataValue)
                                    command.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = CObj(oFormFieldDataItem.FieldName)
                                    command.ExecuteNonQuery()
                                    oFormFieldDataItem = Nothing
                                Next i
                            End Using
                        End Using
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists the distinct field names stored in submissions of one form, each wrapped with the
    ''' FORM_ID it was asked for.
    ''' </summary>
    Public Function GetFormFieldsById(ByVal FormID As Long) As Collection
        Dim dic As New Collection
        Dim oEnum As New Collection
        Try
            Dim query As String = ("SELECT distinct form_field_name from form_data_tbl where form_id=@form_id")
            If m_RequestInfo.ContentLanguage <> -1 Then
                query = query & (" AND content_language = @content_language")
            End If
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(query.ToString(), connection)
                    Dim datareader As SqlDataReader

                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = CObj(FormID)

                    If m_RequestInfo.ContentLanguage <> -1 Then
                        Dim languageId As Integer
                        ' The filter uses the language returned by the locale manager for this
                        ' form, which may differ from ContentLanguage itself.
                        languageId = ObjectFactory.GetLocaleManager(m_RequestInfo).GetContentLanguage(FormID, m_RequestInfo.ContentLanguage)
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = CObj(languageId)
                    End If

                    connection.Open()
                    datareader = command.ExecuteReader

                    While datareader.Read()
                        dic = New Collection
                        ' FORM_ID is copied from the argument rather than read from the row,
                        ' because the query selects only form_field_name.
                        dic.Add(FormID, "FORM_ID")
                        dic.Add(Common.EkFunctions.ReadDbString(datareader("form_field_name")), "FORM_FIELD_NAME")
                        oEnum.Add(dic)
                    End While
                End Using
            End Using
            Return oEnum
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the form tied to a content id. It returns the first entry found, or an empty
    ''' Collection when there is none, so callers get Nothing only if an exception is raised.
    ''' </summary>
    Public Function GetFormByContentID(ByVal cId As Long) As Collection
        Dim oReturn As Collection = Nothing
        Dim temp As Collection
        Try
            temp = pGetAllFormsInfo(cId, Common.EkEnumeration.CMSFormGetType.ByContentId, "")
            If (temp.Count <> 0) Then
                ' Collection indexes start at 1, so Item(1) is the first form returned by
                ' pGetAllFormsInfo.
                oReturn = CType(temp.Item(1), Collection)
            Else
                oReturn = New Collection
            End If
            Return oReturn
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The return value is already captured before Finally runs, so clearing these locals
            ' does not affect what the caller receives.
            oReturn = Nothing
            temp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns all forms in a folder, exactly as pGetAllFormsInfo builds them. OrderBy is passed
    ''' through unchanged.
    ''' </summary>
    Public Function GetFormsByFolderID(ByVal FldID As Long, Optional ByVal OrderBy As String = "") As Collection
        Try
            ' Assigning to the function name sets the return value, and no Return statement is
            ' needed.
            GetFormsByFolderID = pGetAllFormsInfo(FldID, Common.EkEnumeration.CMSFormGetType.ByFolderID, OrderBy)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetFormByContentID, but by form id. It yields the first match or an empty
    ''' Collection.
    ''' </summary>
    Public Function GetFormById(ByVal cId As Long) As Collection
        Dim oReturn As Collection = Nothing
        Dim temp As Collection
        Try
            temp = pGetAllFormsInfo(cId, Common.EkEnumeration.CMSFormGetType.ById, "")
            If (temp.Count <> 0) Then
                oReturn = CType(temp.Item(1), Collection)
            Else
                oReturn = New Collection
            End If
            Return oReturn
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Saves a form's title, description, mail settings, output and options through
    ''' dbo.cms_updateformbyid. formObj must hold every key read below, because a missing key
    ''' throws.
    ''' </summary>
    Public Function UpdateFormById(ByVal formObj As Collection) As Boolean

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand("dbo.cms_updateformbyid", connection)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add("@formid", SqlDbType.BigInt).Value = CObj(System.Convert.ToInt64(formObj("FormID")))
                ' ContentLanguage is passed as is, including -1, and how the procedure treats that
                ' value is decided on the database side.
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = CObj(m_RequestInfo.ContentLanguage)
                command.Parameters.Add("@form_title", SqlDbType.NVarChar, 75).Value = CObj(formObj("FormTitle"))
                command.Parameters.Add("@form_description", SqlDbType.NVarChar, 255).Value = CObj(formObj("FormDescription"))
                command.Parameters.Add("@mail_to", SqlDbType.NVarChar, 255).Value = CObj(formObj("MailTo"))
                command.Parameters.Add("@mail_from", SqlDbType.NVarChar, 75).Value = CObj(formObj("MailFrom"))
                command.Parameters.Add("@mail_cc", SqlDbType.NVarChar, 255).Value = CObj(formObj("MailCc"))
                command.Parameters.Add("@mail_subject", SqlDbType.NVarChar, 128).Value = CObj(formObj("MailSubject"))
                command.Parameters.Add("@mail_preamble", SqlDbType.NVarChar, 128).Value = CObj(formObj("MailPreamble"))
                ' SendXmlPacket and Autofill are converted with CInt, so they must hold numeric
                ' values or Booleans, which CInt maps to -1 or 0.
                command.Parameters.Add("@send_xml_packet", SqlDbType.Int).Value = CInt(formObj("SendXmlPacket"))
                command.Parameters.Add("@form_data", SqlDbType.NVarChar).Value = CObj(formObj("FormOutput"))
                command.Parameters.Add("@autofill", SqlDbType.Int).Value = CInt(formObj("Autofill"))
                command.Parameters.Add("@email_message", SqlDbType.NVarChar).Value = CObj(formObj("EmailMessage"))
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
        ' Returns False after the update has run. Failures surface as exceptions, not through this
        ' result.
        Return False
    End Function

    ''' <summary>
    ''' Renames a form. When ContentLanguage is -1 the language clause is left out, so every
    ''' language row of that form gets the new title.
    ''' </summary>
    Public Sub UpdateFormTitle(ByVal FormId As Long, ByVal FormTitle As String)
        Dim sSql As String
        sSql = "update form_tbl set form_title=@form_title where form_id = @form_id"
        If (m_RequestInfo.ContentLanguage <> -1) Then
            sSql = sSql & " AND content_language=@content_language"
        End If
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(sSql.ToString, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@form_title", SqlDbType.NVarChar).Value = CObj(FormTitle)
                command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = CObj(FormId)
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = CObj(m_RequestInfo.ContentLanguage)
                End If
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Increments the form's seq_num in two steps: first it reads the current value, then it
    ''' updates it for the current language. If no form_tbl row matches FormId, nothing is changed.
    ''' </summary>
    Public Function UpdatePollRev(ByVal FormId As Long) As Boolean
        Dim RetVal As String = String.Empty
        Dim bPullFormVersion As Boolean = False
        Try
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                ' The read has no language filter, so it only checks that some row for the form
                ' exists and what its seq_num holds.
                Using command As New SqlCommand("SELECT seq_num FROM form_tbl WHERE form_id=@form_id", connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("form_id", SqlDbType.BigInt).Value = CObj(FormId)
                    connection.Open()
                    Dim reader As SqlDataReader = command.ExecuteReader()
                    If reader.Read() Then
                        RetVal = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("seq_num"))
                        bPullFormVersion = True
                    End If
                End Using
            End Using
            If bPullFormVersion Then 'if we successfully pulled a version number we can increment it
                ' The update uses its own connection, opened after the first one is disposed, so
                ' the read and the write are not atomic.
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Dim sql As String = String.Empty
                    ' If the value read is a non-empty string, for example "4", the update
                    ' computes seq_num + 1, giving 5. If it reads as an empty string, seq_num is
                    ' set to 1 instead.
                    If RetVal <> String.Empty Then
                        sql = ("UPDATE form_tbl SET seq_num = seq_num + 1 WHERE form_id = @form_id AND content_language = @content_language")
                    Else
                        sql = ("UPDATE form_tbl SET seq_num = 1 WHERE form_id = @form_id AND content_language = @content_language")
                    End If
                    Using command As New SqlCommand(sql.ToString(), connection)
                        command.CommandType = CommandType.Text
                        command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = CObj(FormId)
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = CObj(m_RequestInfo.ContentLanguage)
                        connection.Open()
                        command.ExecuteNonQuery()
                    End Using
                End Using
            End If
            ' Returns False on every path that completes. The outcome is visible only in form_tbl.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Scans a comma-separated setting and returns the first token that equals "db", "mail" or
    ''' "both" after trimming. The comparison is case-sensitive, so "DB" is skipped.
    ''' </summary>
    Public Function IsEmailOrDb(ByVal formData As String) As String
        Dim pos As Integer = 0
        Dim delimidData As String() = Nothing
        Try
            ' An invalid language gives "" before the string is examined.
            If Not EnsureValidLanguage() Then Return ""
            delimidData = formData.Split(","c)
            ' Worked example: "xml, mail ,db" splits into three tokens, the second trims to
            ' "mail", and "mail" is returned before "db" is reached.
            While delimidData.GetUpperBound(0) >= pos
                If delimidData(pos).Trim() = "db" Then
                    Return "db"
                ElseIf delimidData(pos).Trim() = "mail" Then
                    Return "mail"
                ElseIf delimidData(pos).Trim() = "both" Then
                    Return "both"
                End If
                pos = pos + 1
            End While
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' Reached when no token matches, when formData is empty, or when ThrowException returns.
        Return ""
    End Function

    ''' <summary>
    ''' Counts how many separate submissions the current request user has made to one form.
    ''' pollFieldName, when given, limits the count to submissions containing that field.
    ''' </summary>
    Public Function GetFormSubmissionCountById(ByVal cId As Long, Optional ByVal pollFieldName As String = "") As Long
        ' Starts at 0, so a failed language check or a query with no row returns 0.
        Dim iCount As Long 'this is the return value.
        If Not (EnsureValidLanguage()) Then
            Return iCount
        End If

        Dim sSql As String
        ' Counting distinct form_data_id turns field rows into submissions. Two submissions of
        ' three fields each make six rows but count as 2.
        sSql = "SELECT count(distinct form_data_id) as SubmissionCount FROM form_data_tbl WHERE (form_id = @form_id and user_id = @user_id"
        If (pollFieldName <> "") Then
            sSql &= " and form_field_name=@form_feild_name"
        End If
        ' The parenthesis closes the form, user and optional field-name tests, and the language
        ' test is then joined with AND outside it.
        sSql &= ")"
        If (m_RequestInfo.ContentLanguage <> -1) Then
            sSql = sSql & " AND content_language=@content_language"
        End If
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(sSql.ToString, connection)
                Dim uReader As SqlDataReader
                command.CommandType = CommandType.Text
                command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = CObj(cId)
                command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CObj(m_RequestInfo.UserId)
                If (pollFieldName <> "") Then
                    command.Parameters.Add("@form_feild_name", SqlDbType.NVarChar).Value = CObj(pollFieldName)
                End If
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    Dim languageId As Integer
                    ' As in GetFormFieldsById, the language value comes from the locale manager
                    ' for this form rather than straight from ContentLanguage.
                    languageId = ObjectFactory.GetLocaleManager(m_RequestInfo).GetContentLanguage(cId, m_RequestInfo.ContentLanguage)
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = CObj(languageId)
                End If
                connection.Open()
                uReader = command.ExecuteReader()
                While uReader.Read()
                    ' The aggregate yields a single row, so the loop assigns the count once.
                    iCount = CLng(uReader("SubmissionCount"))

                End While
            End Using
        End Using
        Return iCount
    End Function

End Class
