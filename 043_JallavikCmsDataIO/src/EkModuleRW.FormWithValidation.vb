' Loads one form's content and its validation rules from the database and packs them into a
' FormData. A nested helper class offers typed field readers over an IDataReader. Each reader
' falls back to a default when a column is null, DBNull or not numeric, and reports any failure as
' a new exception that names the helper method. GetFormWithValidation chooses the language and the
' preview or active stored procedure, and retries with the active procedure when a preview lookup
' finds nothing. It then maps the first result set to form fields and the second to an array of
' validation rules, and releases the reader, command and connection in Finally.
Imports Jallavik.Cms.Common

Partial Public Class EkModuleRW
    Inherits EkLibraryRW
#Region "Member Variables"

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Shared readers that each take the value from a single try, catch any error and set the
    ''' function result in Finally, so on a normal return the caller gets either the read value or
    ''' the supplied default.
    ''' </summary>
    Private Class DbHelper

        ''' <summary>
        ''' Returns the field as an Integer only when IsANumber accepts it, otherwise defaultValue;
        ''' for example, a DBNull column with defaultValue 5 gives 5, while a numeric value too
        ''' large for Integer fails the conversion and goes to Catch.
        ''' </summary>
        Public Shared Function GetInt(ByVal dataReader As IDataReader, ByVal fieldName As String, Optional ByVal defaultValue As Integer = 0) As Integer
            Dim retValue As Integer = defaultValue

            Try
                If (IsANumber(dataReader, fieldName)) Then
                    retValue = dataReader.Item(fieldName)
                End If
            Catch ex As Exception
                ' Passes on a new exception whose message names only this helper method, not the
                ' details of the caught one.
                EkException.ThrowException(New Exception("EkModuleRW::DbHelper::GetInt"))
            Finally
                GetInt = retValue
            End Try

        End Function

        ''' <summary>
        ''' Same flow as GetInt but converts to Long, so numbers beyond the Integer range still fit.
        ''' </summary>
        Public Shared Function GetLong(ByVal dataReader As IDataReader, ByVal fieldName As String, Optional ByVal defaultValue As Long = 0) As Long
            Dim retValue As Long = defaultValue

            Try
                If (IsANumber(dataReader, fieldName)) Then
                    retValue = dataReader.Item(fieldName)
                End If
            Catch ex As Exception
                EkException.ThrowException(New Exception("EkModuleRW::DbHelper::GetLong"))
            Finally
                GetLong = retValue
            End Try

        End Function

        ''' <summary>
        ''' A null or DBNull field gives defaultValue, which is the empty string unless the caller
        ''' passes another; any other value comes back through ToString, so the number 42 becomes
        ''' "42".
        ''' </summary>
        Public Shared Function GetString(ByVal dataReader As IDataReader, ByVal fieldName As String, Optional ByVal defaultValue As String = "") As String
            Dim retValue As String = defaultValue

            Try
                If Not (IsNothing(dataReader.Item(fieldName))) AndAlso Not (IsDBNull(dataReader.Item(fieldName))) Then
                    retValue = dataReader.Item(fieldName).ToString
                End If
            Catch ex As Exception
                EkException.ThrowException(New Exception("EkModuleRW::DbHelper::GetString"))
            Finally
                GetString = retValue
            End Try

        End Function

        ''' <summary>
        ''' Builds a SQL literal fragment: a value abc becomes 'abc' with single quotes around it,
        ''' and null or DBNull gives the default " NULL " with its surrounding spaces, ready to
        ''' splice into statement text.
        ''' </summary>
        Public Shared Function GetDbNullString(ByVal dataReader As IDataReader, ByVal fieldName As String, Optional ByVal defaultValue As String = " NULL ") As String
            Dim retValue As String = defaultValue

            Try
                If Not (IsNothing(dataReader.Item(fieldName))) AndAlso Not (IsDBNull(dataReader.Item(fieldName))) Then
                    retValue = "'" & dataReader.Item(fieldName).ToString & "'"
                End If
            Catch ex As Exception
                EkException.ThrowException(New Exception("EkModuleRW::DbHelper::GetDbNullString"))
            Finally
                GetDbNullString = retValue
            End Try

        End Function

        ''' <summary>
        ''' Numeric fields come back as integer text and anything else as " NULL ", giving an
        ''' unquoted SQL fragment.
        ''' </summary>
        Public Shared Function GetDbNullIntString(ByVal dataReader As IDataReader, ByVal fieldName As String, Optional ByVal defaultValue As String = " NULL ") As String
            Dim retValue As String = defaultValue

            Try
                If IsANumber(dataReader, fieldName) Then
                    ' CInt rounds fractional values to the nearest integer, with ties going to the
                    ' even one, so 7.6 gives "8" and 2.5 gives "2".
                    retValue = CInt(dataReader.Item(fieldName)).ToString
                End If
            Catch ex As Exception
                EkException.ThrowException(New Exception("EkModuleRW::DbHelper::GetDbNullIntString"))
            Finally
                GetDbNullIntString = retValue
            End Try

        End Function

        ''' <summary>
        ''' Although it is typed As Object, a present value is returned as its ToString text, not as
        ''' the raw field object; null or DBNull returns defaultValue, which is Nothing by default.
        ''' </summary>
        Public Shared Function GetObject(ByVal dataReader As IDataReader, ByVal fieldName As String, Optional ByVal defaultValue As Object = Nothing) As Object
            Dim retValue As Object = defaultValue

            Try
                If Not (IsNothing(dataReader.Item(fieldName))) AndAlso Not (IsDBNull(dataReader.Item(fieldName))) Then
                    retValue = dataReader.Item(fieldName).ToString
                End If
            Catch ex As Exception
                EkException.ThrowException(New Exception("EkModuleRW::DbHelper::GetObject"))
            Finally
                GetObject = retValue
            End Try

        End Function

        ''' <summary>
        ''' True only when the field holds a real value that EkFunctions.IsNumeric accepts; GetInt,
        ''' GetLong and GetDbNullIntString rely on it to choose between converting and falling back
        ''' to the default.
        ''' </summary>
        Public Shared Function IsANumber(ByVal dataReader As IDataReader, ByVal fieldName As String) As Boolean
            Dim retValue As Boolean = False

            Try
                ' Null and DBNull are ruled out first, so IsNumeric only ever sees an actual
                ' value; any error from the field lookup itself goes to Catch.
                If Not (IsNothing(dataReader.Item(fieldName))) AndAlso Not (IsDBNull(dataReader.Item(fieldName))) Then
                    If EkFunctions.IsNumeric(dataReader.Item(fieldName)) Then
                        retValue = True
                    End If
                End If
            Catch ex As Exception
                EkException.ThrowException(New Exception("EkModuleRW::DbHelper::IsANumber"))
            Finally
                IsANumber = retValue
            End Try

        End Function
    End Class
#End Region

#Region "Methods"

    ''' <summary>
    ''' Gets a form with it's validation
    ''' </summary>
    ''' <param name="Id">Form Id</param>
    ''' <returns>FormData</returns>
    Public Function GetFormWithValidation(ByVal Id As Long, ByVal LanguageId As Integer) As FormData
        ' Stays Nothing when Id is not positive or no form row is found, so callers get Nothing
        ' rather than an empty FormData.
        Dim retData As FormData = Nothing
        ' Grows by one slot per validation row; it stays Nothing when the second result set has no
        ' rows.
        Dim validationData As FormValidationData() = Nothing
        Dim langId As Integer = 0
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Dim readSuccess As Boolean = False
        ' The active-form procedure is the default; preview mode switches it below.
        Dim sSQL As String = "cms_getformwithvalidation"
        Dim dbConn As System.Data.Common.DbConnection = Nothing
        Dim dbComm As System.Data.Common.DbCommand = Nothing

        Try
            ' An Id of zero or less skips all database work and the method returns Nothing.
            If Id > 0 Then
                ' A request content language of -1 means the default language is used and the
                ' LanguageId argument is ignored; for example, with ContentLanguage -1, a default
                ' of 1033 and LanguageId 2, langId becomes 1033.
                If (Me.m_RequestInfo.ContentLanguage = -1) Then
                    langId = Me.m_RequestInfo.DefaultContentLanguage
                Else
                    langId = LanguageId
                End If
                If Me.m_RequestInfo.PreviewMode Then
                    sSQL = "cms_getpreviewform"
                End If
                dbConn = Provider.CreateConnection()
                dbConn.ConnectionString = Me.m_RequestInfo.ConnectionString
                dbComm = Provider.CreateCommand()
                dbComm.Connection = dbConn
                dbComm.CommandText = sSQL
                dbComm.CommandType = CommandType.StoredProcedure

                dbComm.Parameters.Clear()
                ' Id goes as an 8-byte Int64 and both language values as 4-byte Int32; the default
                ' language is sent alongside the chosen one.
                dbComm.Parameters.Add(SqlDbParameter.SqlCreateParameter("id", Id, DbType.Int64, 8, ParameterDirection.Input))
                dbComm.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageid", langId, DbType.Int32, 4, ParameterDirection.Input))
                dbComm.Parameters.Add(SqlDbParameter.SqlCreateParameter("DefaultLanguageId", Me.m_RequestInfo.DefaultContentLanguage, DbType.Int32, 4, ParameterDirection.Input))
                ' On Oracle, results come back through two cursor output parameters, matching the
                ' form row and the validation rows that are read as two result sets below.
                If (Me.m_RequestInfo.ProviderInvariantName = Common.EkEnumeration.Database.Oracle) Then
                    dbComm.Parameters.Add(Me.CreateCursorOutParameter("cur_out1"))
                    dbComm.Parameters.Add(Me.CreateCursorOutParameter("cur_out2"))
                End If
                dbConn.Open()
                reader = dbComm.ExecuteReader
                ' readSuccess records whether the first result set has a row; it decides both the
                ' preview fallback and whether a FormData is built.
                readSuccess = reader.Read()
                ' In preview mode with no preview row, the same query is rebuilt against the
                ' active-form procedure, so a form with no pending preview still loads its active
                ' copy.
                If (Not readSuccess And Me.m_RequestInfo.PreviewMode) Then 'Use active form
                    ' The first reader, command and connection must be released here, because the
                    ' variables are reassigned below and Finally only sees the last objects.
                    reader.Close()
                    dbComm.Dispose()
                    dbConn.Close()
                    dbConn.Dispose()
                    sSQL = "cms_getformwithvalidation"
                    dbConn = Provider.CreateConnection()
                    dbConn.ConnectionString = Me.m_RequestInfo.ConnectionString
                    dbComm = Provider.CreateCommand()
                    dbComm.Connection = dbConn
                    dbComm.CommandText = sSQL
                    dbComm.CommandType = CommandType.StoredProcedure

                    dbComm.Parameters.Clear()
                    dbComm.Parameters.Add(SqlDbParameter.SqlCreateParameter("id", Id, DbType.Int64, 8, ParameterDirection.Input))
                    dbComm.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageid", langId, DbType.Int32, 4, ParameterDirection.Input))
                    dbComm.Parameters.Add(SqlDbParameter.SqlCreateParameter("DefaultLanguageId", Me.m_RequestInfo.DefaultContentLanguage, DbType.Int32, 4, ParameterDirection.Input))
                    If (Me.m_RequestInfo.ProviderInvariantName = Common.EkEnumeration.Database.Oracle) Then
                        dbComm.Parameters.Add(Me.CreateCursorOutParameter("cur_out1"))
                        dbComm.Parameters.Add(Me.CreateCursorOutParameter("cur_out2"))
                    End If
                    dbConn.Open()
                    reader = dbComm.ExecuteReader
                    ' If this second read also finds no row, readSuccess stays False and the
                    ' method returns Nothing.
                    readSuccess = reader.Read()
                End If
                If (readSuccess) Then
                    retData = New FormData
                    retData.Id = Id
                    ' langId is replaced with the row's own content_language, so LanguageId
                    ' reflects the stored row rather than the language that was requested.
                    langId = CType(reader.Item("content_language"), Integer)
                    retData.LanguageId = langId
                    retData.FolderId = reader.Item("folder_id")
                    retData.Html = EkFunctions.ReadDbString(reader.Item("content_html"))
                    retData.Title = EkFunctions.ReadDbString(reader.Item("content_title"))
                    retData.UserId = CType(EkFunctions.ReadDbString(reader.Item("user_id")), Long)
                    retData.Teaser = EkFunctions.ReadDbString(reader.Item("content_teaser"))
                    retData.ContType = CType(EkFunctions.ReadDbString(reader.Item("content_type")), Integer)
                    retData.EditorFirstName = EkFunctions.ReadDbString(reader.Item("last_edit_fname"))
                    retData.EditorLastName = EkFunctions.ReadDbString(reader.Item("last_edit_lname"))
                    retData.Comment = EkFunctions.ReadDbString(reader.Item("last_edit_comment"))
                    retData.IsPrivate = EkFunctions.ReadDbBool(reader.Item("private"))
                    retData.Image = EkFunctions.ReadDbString(reader.Item("image"))
                    ' The thumbnail is derived from the image path, not read from a column.
                    retData.ImageThumbnail = EkFunctions.GetThumbnailForContent(retData.Image)

                    retData.IsPublished = EkFunctions.ReadDbBool(reader.Item("published"))
                    ' Counts validation rows; it is reset and used once the second result set is
                    ' reached.
                    Dim iCt As Integer
                    ' Each date read has its own empty Catch, so an unreadable date leaves that
                    ' property as it was and the form still loads; the matching Display value is
                    ' then formatted from whatever the property holds.
                    Try
                        retData.GoLive = CType(EkFunctions.GetDateValue(reader.Item("go_live")), String)
                    Catch ex As Exception
                    End Try
                    ' The display value is formatted with the valid content language and the
                    ' user's time zone.
                    retData.DisplayGoLive = EkFunctions.FormatDisplayDate(retData.GoLive, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    Try
                        retData.EndDate = CType(EkFunctions.GetDateValue(reader.Item("end_date")), String)
                    Catch ex As Exception
                    End Try
                    retData.DisplayEndDate = EkFunctions.FormatDisplayDate(retData.EndDate, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    retData.EndDateAction = reader.Item("end_date_action")
                    Try
                        ' DateCreated is converted to Date, whereas GoLive, EndDate and
                        ' LastEditDate are held as strings.
                        retData.DateCreated = CType(EkFunctions.GetDateValue(reader.Item("date_created")), Date)
                    Catch ex As Exception
                    End Try
                    retData.DisplayDateCreated = EkFunctions.FormatDisplayDate(retData.DateCreated, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    Try
                        retData.LastEditDate = CType(EkFunctions.GetDateValue(reader.Item("last_edit_date")), String)
                    Catch ex As Exception
                    End Try
                    retData.DisplayLastEditDate = EkFunctions.FormatDisplayDate(retData.LastEditDate, GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    retData.Status = EkFunctions.ReadDbString(reader.Item("content_status"))
                    retData.Quicklink = EkFunctions.ReadDbString(reader.Item("filename"))

                    retData.Description = EkFunctions.ReadDbString(reader.Item("form_description"))
                    retData.MailTo = EkFunctions.ReadDbString(reader.Item("mail_to"))
                    retData.MailCc = EkFunctions.ReadDbString(reader.Item("mail_cc"))
                    retData.MailFrom = EkFunctions.ReadDbString(reader.Item("mail_from"))
                    retData.MailPreamble = EkFunctions.ReadDbString(reader.Item("mail_preamble"))
                    retData.MailSubject = EkFunctions.ReadDbString(reader.Item("mail_subject"))
                    retData.StoreDataTo = EkFunctions.ReadDbString(reader.Item("form_data"))
                    ' Any nonzero whole number turns Autofill on: for example, 2 gives True and 0
                    ' gives False.
                    retData.Autofill = (EkFunctions.ReadDbWholeNumber(reader.Item("autofill"), 1) <> 0)
                    retData.SendXmlPacket = EkFunctions.ReadDbWholeNumber(reader.Item("send_xml_packet"))
                    ' The numeric seq_num is stored as text, so 3 becomes "3".
                    retData.PollRevision = Convert.ToString(EkFunctions.ReadDbWholeNumber(reader.Item("seq_num")))
                    retData.EmailMessage = EkFunctions.ReadDbString(reader.Item("email_message"))
                    iCt = 0
                    ' Moves to the second result set, which holds the validation rows; if it is
                    ' empty or absent, the loop reads nothing and Validation stays Nothing.
                    reader.NextResult()
                    Do While (reader.Read)
                        ' Each row grows the array by one slot and keeps earlier entries: the
                        ' first row makes one slot, and after three rows the indexes run from 0 to
                        ' 2.
                        ReDim Preserve validationData(iCt)
                        validationData(iCt) = New FormValidationData
                        validationData(iCt).Id = EkFunctions.ReadDbLongNumber(reader.Item("validation_id"), 0)
                        validationData(iCt).Message = EkFunctions.ReadDbString(reader.Item("validation_message"))
                        validationData(iCt).Type = EkFunctions.ReadDbString(reader.Item("validation_type"))
                        validationData(iCt).JsCall = EkFunctions.ReadDbString(reader.Item("enum_postjscall"))
                        validationData(iCt).MaxVal = EkFunctions.ReadDbString(reader.Item("max_value"))
                        validationData(iCt).MinVal = EkFunctions.ReadDbString(reader.Item("min_value"))
                        iCt += 1
                    Loop
                    retData.Validation = validationData
                End If
            End If
        Catch ex As Exception
            ' Any failure in the query or the field mapping is passed on with the original
            ' exception.
            EkException.ThrowException(ex)
        Finally
            ' The reader, command and connection are released in that order, each only if it was
            ' created, so an error before ExecuteReader or Open does not cause a second failure
            ' here.
            If (Not (reader Is Nothing)) Then
                reader.Close()
            End If
            If (Not (dbComm Is Nothing)) Then
                dbComm.Dispose()
            End If
            If (Not (dbConn Is Nothing)) Then
                dbConn.Close()
                dbConn.Dispose()
            End If
            reader = Nothing
            dbComm = Nothing
            dbConn = Nothing
        End Try
        ' Nothing unless a form row was read and mapped.
        Return (retData)
    End Function


#End Region
End Class
