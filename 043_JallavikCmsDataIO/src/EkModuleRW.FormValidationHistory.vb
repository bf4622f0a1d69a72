' Stores and reads form data for a content system through SQL Server: validation rules in an edit
' table and in history snapshots, form records, histogram options and per-field questions.
' Editable rules live in form_validation_edit. AddValidationToHistory copies a rule into
' form_validation_history under a history id the caller supplies. ResetFormValidationEdit finds
' the highest history id for a content item, reads that snapshot back and passes each rule to
' UpdateRule. Many methods first call EnsureValidLanguage and use m_RequestInfo.ContentLanguage,
' and each query opens its own SqlConnection from m_RequestInfo.ConnectionString.
Imports Jallavik.Cms
Imports System.Data.SqlClient
Imports CmsCommon = Jallavik.Cms.Common
Imports Jallavik.Cms.Common

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

	#Region "Form Validation history"

    ''' <summary>
    ''' Writes one rule into the history table in two steps: it looks up the content item's folder,
    ''' then inserts the row. ValidationData must hold the keys content_id, validation_id, user_id,
    ''' validation_type, min_val, max_val, validation_message, date_modified and date_created. Rules
    ''' inserted with the same hId form one snapshot, which GetMaxFormValidationHisID and
    ''' GetHistoryFormValidations later read back as a group.
    ''' </summary>
    Public Function AddValidationToHistory(ByVal hId As Long, ByVal ValidationData As Collection) As Boolean
        Dim retBool As Boolean
        Dim folderid As Long
        Try
            Dim Sql As String

            'get content Id
            If Not EnsureValidLanguage() Then
                Return retBool
            End If
            ' The folder is looked up here rather than taken from the caller. If no content row
            ' matches, folderid keeps its default of 0 and that 0 is still inserted.
            Sql = "SELECT folder_id from content Where content_id = @content_id"

            Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
                Using commandA As New SqlCommand(Sql, connA)
                    With commandA
                        .CommandType = CommandType.Text
                        .Parameters.Add("@content_id", SqlDbType.BigInt).Value = CType(ValidationData.Item("content_id"), Long)
                    End With
                    connA.Open()
                    ' The reader is not closed explicitly; it stops being usable when connA is
                    ' disposed at the end of this Using block, before the second connection opens.
                    Dim readerA As SqlDataReader = commandA.ExecuteReader()
                    If readerA.Read() Then
                        folderid = readerA("folder_id")
                    End If
                End Using
            End Using


            Sql = "INSERT INTO form_validation_history (history_id, validation_id, content_id, content_language,folder_id, user_id, validation_type, min_value, max_value, validation_message, date_modified, date_created, date_inserted)"
            ' date_inserted is set on the server with GETUTCDATE(), while date_modified and
            ' date_created come from the caller's collection.
            Sql = Sql & " VALUES(@history_id, @validation_id, @content_id, @content_language, @folder_id, @user_id, @validation_type, @min_value, @max_value, @validation_message, @date_modified, @date_created, GETUTCDATE())"

            Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
                Using commandA As New SqlCommand(Sql.ToString(), connA)
                    With commandA
                        .CommandType = CommandType.Text
                        .Parameters.Add("@history_id", SqlDbType.BigInt).Value = hId
                        .Parameters.Add("@validation_id", SqlDbType.BigInt).Value = CType(ValidationData.Item("validation_id"), Long)
                        .Parameters.Add("@content_id", SqlDbType.BigInt).Value = CType(ValidationData.Item("content_id"), Long)
                        .Parameters.Add("@content_language", SqlDbType.Int).Value = CType(m_RequestInfo.ContentLanguage, Integer)
                        .Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CType(folderid, Long)
                        .Parameters.Add("@user_id", SqlDbType.BigInt).Value = CType(ValidationData.Item("user_id"), Long)
                        .Parameters.Add("@validation_type", SqlDbType.BigInt).Value = CType(ValidationData.Item("validation_type"), Long)
                        .Parameters.Add("@min_value", SqlDbType.NVarChar, 50).Value = CType(ValidationData.Item("min_val"), String)
                        .Parameters.Add("@max_value", SqlDbType.NVarChar, 50).Value = CType(ValidationData.Item("max_val"), String)
                        .Parameters.Add("@validation_message", SqlDbType.NVarChar, 255).Value = CType(ValidationData.Item("validation_message"), String)
                        ' Dates go through EkFunctions.FormatDate with the provider name. The
                        ' edit-table insert uses Convert.ToDateTime instead.
                        .Parameters.Add("@date_modified", SqlDbType.DateTime).Value = CmsCommon.EkFunctions.FormatDate(ValidationData.Item("date_modified"), m_RequestInfo.ProviderInvariantName)
                        .Parameters.Add("@date_created", SqlDbType.DateTime).Value = CmsCommon.EkFunctions.FormatDate(ValidationData.Item("date_created"), m_RequestInfo.ProviderInvariantName)
                    End With
                    connA.Open()
                    commandA.ExecuteNonQuery()
                End Using
            End Using
            retBool = False

        Catch ex As Exception
            ' Any failure, including a missing collection key or a bad cast, is handed to
            ' EkException.ThrowException.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return retBool
    End Function

#End Region

#Region "Form Validation Edit"

    ''' <summary>
    ''' Deletes every edit-table rule for content item ID. When ContentLanguage is -1 the language
    ''' filter is left out, so rules for all languages of that item are removed. For example, item
    ''' 42 with rules in languages 1033 and 1036 loses both under -1, but only the 1033 rules when
    ''' the language is 1033.
    ''' </summary>
    Public Function DeleteEditFrmValidation(ByVal ID As Long) As Boolean
        Try
            Dim ret As Boolean = False
            Dim sql As String

            If Not EnsureValidLanguage() Then
                Return ret
            End If
            sql = "DELETE FROM form_validation_edit WHERE content_id = @content_id"
            If (m_RequestInfo.ContentLanguage <> -1) Then
                sql = sql & " AND content_language=@content_language"
            End If
            Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
                Using commandA As New SqlCommand(sql.ToString(), connA)
                    With commandA
                        .CommandType = CommandType.Text
                        .Parameters.Add("@content_id", SqlDbType.BigInt).Value = ID
                        If (m_RequestInfo.ContentLanguage <> -1) Then
                            .Parameters.Add("@content_language", SqlDbType.Int).Value = CType(m_RequestInfo.ContentLanguage, Integer)
                        End If
                    End With
                    connA.Open()
                    commandA.ExecuteNonQuery()
                End Using
            End Using
            Return False

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one rule into form_validation_edit. It reads the keys min_val and max_val, which are
    ''' the names GetEditFormValidations produces, so a rule read from there can be written back
    ''' here. The user comes from userID, not from the collection. There is no Try block, so
    ''' database errors propagate straight to the caller.
    ''' </summary>
    Public Function InsertIntoFrmValidationEditTbl(ByVal userID As Long, ByVal ValidationData As Collection) As Boolean
        If Not EnsureValidLanguage() Then
            ' Exit Function returns the default Boolean (False) without touching the database.
            Exit Function
        End If

        Dim Sql As String = "INSERT INTO form_validation_edit (validation_id, content_id, content_language,user_id, validation_type, min_value, max_value, validation_message, date_modified, date_created)"

        Sql = Sql & " VALUES(@validation_id, @content_id, @content_language, @user_id, @validation_type, @min_value, @max_value, @validation_message, @date_modified, @date_created)"
        Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
            Using commandA As New SqlCommand(Sql.ToString(), connA)
                With commandA
                    .CommandType = CommandType.Text
                    .Parameters.Add("@validation_id", SqlDbType.BigInt).Value = CType(ValidationData.Item("validation_id"), Long)
                    .Parameters.Add("@content_id", SqlDbType.BigInt).Value = CType(ValidationData.Item("content_id"), Long)
                    .Parameters.Add("@content_language", SqlDbType.Int).Value = CType(m_RequestInfo.ContentLanguage, Integer)
                    .Parameters.Add("@user_id", SqlDbType.BigInt).Value = CType(userID, Long)
                    ' validation_type is bound as Int here, while the history insert binds it as
                    ' BigInt.
                    .Parameters.Add("@validation_type", SqlDbType.Int).Value = CType(ValidationData.Item("validation_type"), Integer)
                    .Parameters.Add("@min_value", SqlDbType.NVarChar, 50).Value = CType(ValidationData.Item("min_val"), String)
                    .Parameters.Add("@max_value", SqlDbType.NVarChar, 50).Value = CType(ValidationData.Item("max_val"), String)
                    .Parameters.Add("@validation_message", SqlDbType.NVarChar, 255).Value = CType(ValidationData.Item("validation_message"), String)
                    .Parameters.Add("@date_modified", SqlDbType.DateTime).Value = Convert.ToDateTime(ValidationData.Item("date_modified"))
                    .Parameters.Add("@date_created", SqlDbType.DateTime).Value = Convert.ToDateTime(ValidationData.Item("date_created"))
                End With
                connA.Open()
                commandA.ExecuteNonQuery()
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Restores the edit rules of content item ID from its latest history snapshot. If no history
    ''' exists, mHisId is 0 and nothing is written.
    ''' </summary>
    Public Function ResetFormValidationEdit(ByVal ID As Long, ByVal CallerID As Long) As Boolean
        Dim mHisId As Long
        Dim FormVals As Collection = Nothing
        Dim fv As Collection = Nothing
        Try
            Dim ret As Boolean = False
            If Not EnsureValidLanguage() Then
                Return ret
            End If
            mHisId = GetMaxFormValidationHisID(ID)
            If mHisId > 0 Then
                FormVals = GetHistoryFormValidations(mHisId)
                If FormVals.Count > 0 Then
                    ' Each fv is one rule collection built by GetHistoryFormValidations.
                    For Each fv In FormVals
                        ''reset user_id of the current login user.
                        fv.Remove("user_id")
                        fv.Add(CallerID, "user_id")
                        ' The rules are replayed in the order GetHistoryFormValidations read them,
                        ' and each row carries CallerID as its user.
                        UpdateRule(fv)
                    Next
                End If
            End If
            Return False

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' Both references are cleared in Finally, so this runs on the error path as well.
            FormVals = Nothing
            fv = Nothing
        End Try
    End Function

    'get Max History ID for validation rules by content_Id.
    Public Function GetMaxFormValidationHisID(ByVal ID As Long) As Long
        ' Returns the largest history_id recorded for content item ID. When ContentLanguage is -1,
        ' all languages are included. For example, history ids 3 and 7 for item 42 give 7.
        Try
            Dim sql As String
            Dim retID As Long
            If Not EnsureValidLanguage() Then
                Return retID
            End If
            sql = "SELECT MAX(history_id) as HistoryID" & _
                                 " FROM form_validation_history" & _
                                 " WHERE content_id = @content_id"
            If (m_RequestInfo.ContentLanguage <> -1) Then
                sql = sql & " AND content_language=@content_language"
            End If
            Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
                Using commandA As New SqlCommand(sql.ToString(), connA)
                    With commandA
                        .CommandType = CommandType.Text
                        .Parameters.Add("@content_id", SqlDbType.BigInt).Value = ID
                        If (m_RequestInfo.ContentLanguage <> -1) Then
                            .Parameters.Add("@content_language", SqlDbType.Int).Value = CType(m_RequestInfo.ContentLanguage, Integer)
                        End If
                    End With
                    connA.Open()
                    Dim readerA As SqlDataReader = commandA.ExecuteReader()

                    If (readerA.Read()) Then
                        ' MAX over zero rows still returns one row, whose value is NULL. The
                        ' IsDBNull check leaves retID at 0, which ResetFormValidationEdit treats
                        ' as "no history".
                        If Not (IsDBNull(readerA("HistoryID"))) Then
                            retID = readerA("HistoryID")
                        End If
                    End If
                End Using
            End Using
            Return retID

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns a Collection of per-rule Collections for one history id. It returns Nothing when the
    ''' language check fails and an empty Collection when no rows match. The history rows are not
    ''' filtered by language here.
    ''' </summary>
    Public Function GetHistoryFormValidations(ByVal ID As Long) As Collection
        Dim RetObj As New Collection
        Dim ValObj As New Collection
        Dim sql As String

        Try
            If Not EnsureValidLanguage() Then
                Return Nothing
            End If
            sql = " SELECT validation_id, content_id, content_language,user_id, validation_type, min_value, max_value, validation_message, date_created, date_modified"
            ' The parameter name @histroy_id is only matched against the Add call below, so the
            ' two spellings must stay identical.
            sql = sql & " FROM form_validation_history WHERE form_validation_history.history_id = @histroy_id"
            Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
                Using commandA As New SqlCommand(sql.ToString(), connA)
                    commandA.CommandType = CommandType.Text
                    commandA.Parameters.Add("@histroy_id", SqlDbType.BigInt).Value = ID
                    connA.Open()
                    Dim readerA As SqlDataReader = commandA.ExecuteReader()

                    While (readerA.Read())

                        RetObj.Add(CType(readerA("validation_id"), Long), "validation_id")
                        ' user_id, content_id, content_language and validation_type are read
                        ' through DbHelper.GetInt. validation_id is read with a direct cast.
                        RetObj.Add(DbHelper.GetInt(readerA, "user_id"), "user_id")
                        RetObj.Add(DbHelper.GetInt(readerA, "content_id"), "content_id")
                        RetObj.Add(DbHelper.GetInt(readerA, "content_language"), "content_language")
                        RetObj.Add(DbHelper.GetInt(readerA, "validation_type"), "validation_type") 'Returns the EnumId from cms_enums table
                        RetObj.Add(DbHelper.GetString(readerA, "validation_message"), "validation_message")
                        ' Keys here are min_value and max_value, unlike min_val and max_val in
                        ' GetEditFormValidations.
                        RetObj.Add(DbHelper.GetString(readerA, "min_value"), "min_value")
                        RetObj.Add(DbHelper.GetString(readerA, "max_value"), "max_value")
                        RetObj.Add(CmsCommon.EkFunctions.ReadDbDate(readerA("date_created")), "date_created")
                        RetObj.Add(CmsCommon.EkFunctions.ReadDbDate(readerA("date_modified")), "date_modified")
                        ValObj.Add(RetObj)
                        ' A fresh Collection is created for each row. Reusing one instance would
                        ' make every entry in ValObj point to the same object, and the duplicate
                        ' keys would throw on the second row.
                        RetObj = Nothing
                        RetObj = New Collection
                    End While
                End Using
            End Using
            GetHistoryFormValidations = ValObj

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Reads edit-table rules joined to cms_enums on validation_type. A positive RuleId selects
    ''' that single rule. Otherwise it selects every rule whose content_id appears in form_tbl for
    ''' FormId, ordered by validation_id. Both arguments are untyped and converted with CLng. There
    ''' is no Try block and no language filter.
    ''' </summary>
    Public Function GetEditFormValidations(ByVal FormId, ByVal RuleId) As Collection
        Dim RetObj As New Collection
        Dim ValObj As New Collection
        GetEditFormValidations = Nothing
        Dim sql As String = "SELECT validation_id, content_id, content_language,user_id, validation_type, min_value, max_value, validation_message, date_created, date_modified"
        sql &= " FROM form_validation_edit, cms_enums"
        If CLng(RuleId) > 0 Then
            sql &= " WHERE form_validation_edit.validation_type = cms_enums.enum_id AND validation_id=@validation_id"
        Else
            sql &= " WHERE form_validation_edit.content_id IN (select distinct content_id from form_tbl where form_id=@form_id ) AND form_validation_edit.validation_type=cms_enums.enum_id ORDER BY validation_id"
        End If

        Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
            Using commandA As New SqlCommand(sql.ToString(), connA)
                commandA.CommandType = CommandType.Text
                ' Both parameters are always added, even though each SQL branch references only
                ' one of them.
                commandA.Parameters.Add("@validation_id", SqlDbType.BigInt).Value = CLng(RuleId)
                commandA.Parameters.Add("@form_id", SqlDbType.BigInt).Value = CLng(FormId)
                connA.Open()
                Dim readerA As SqlDataReader = commandA.ExecuteReader()

                While (readerA.Read())

                    RetObj.Add(CType(readerA("validation_id"), Long), "validation_id")
                    RetObj.Add(CType(readerA("content_id"), Long), "content_id")
                    ' content_language is stored as Long here, whereas GetHistoryFormValidations
                    ' stores it through GetInt.
                    RetObj.Add(CType(readerA("content_language"), Long), "content_language")
                    RetObj.Add(CType(readerA("user_id"), Long), "user_id")
                    RetObj.Add(CType(readerA("validation_type"), Long), "validation_type") 'Returns the EnumId from cms_enums table
                    RetObj.Add(CmsCommon.EkFunctions.ReadDbString(readerA("min_value")), "min_val")
                    RetObj.Add(CmsCommon.EkFunctions.ReadDbString(readerA("max_value")), "max_val")
                    RetObj.Add(CmsCommon.EkFunctions.ReadDbString(readerA("validation_message")), "validation_message")
                    RetObj.Add(CmsCommon.EkFunctions.ReadDbDate(readerA("date_created")), "date_created")
                    RetObj.Add(CmsCommon.EkFunctions.ReadDbDate(readerA("date_modified")), "date_modified")
                    ValObj.Add(RetObj)
                    RetObj = Nothing
                    RetObj = New Collection
                End While
            End Using
        End Using
        GetEditFormValidations = ValObj
    End Function

#End Region

#Region "Form"

    Public Function AddNewForm(ByVal calObj As Collection) As Boolean
        Dim FormID As Long
        Dim Validationcollection As New Collection

        Try
            If Convert.ToInt64(calObj("ContentID")) <> 0 Then
                FormID = CType(calObj("ContentID"), Long)
            Else
                FormID = MyBase.GetTableMaxID("form_tbl", 1)
            End If

            Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
                Using commandA As New SqlCommand("dbo.cms_addnewform", connA)
                    With commandA
                        .CommandType = CommandType.StoredProcedure

                        .Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                        .Parameters.Add("@content_language", SqlDbType.Int).Value = CType(m_RequestInfo.ContentLanguage, Integer)
                        ' The NVarChar lengths (75, 255, 128) set the parameter sizes. @form_data
                        ' and @email_message have no size, so SqlClient sizes them from the value.
                        .Parameters.Add("@form_title", SqlDbType.NVarChar, 75).Value = calObj("FormTitle")
                        .Parameters.Add("@form_description", SqlDbType.NVarChar, 255).Value = calObj("FormDescription")
                        .Parameters.Add("@mail_to", SqlDbType.NVarChar, 255).Value = calObj("MailTo")
                        .Parameters.Add("@mail_from", SqlDbType.NVarChar, 75).Value = calObj("MailFrom")
                        .Parameters.Add("@mail_cc", SqlDbType.NVarChar, 255).Value = calObj("MailCc")
                        .Parameters.Add("@mail_subject", SqlDbType.NVarChar, 128).Value = calObj("MailSubject")
                        .Parameters.Add("@mail_preamble", SqlDbType.NVarChar, 128).Value = calObj("MailPreamble")
                        .Parameters.Add("@content_id", SqlDbType.BigInt).Value = FormID
                        ' SendXmlPacket and Autofill are cast to Integer. The remaining values are
                        ' passed as stored in calObj.
                        .Parameters.Add("@send_xml_packet", SqlDbType.Int).Value = CType(calObj("SendXmlPacket"), Integer)

                        .Parameters.Add("@form_data", SqlDbType.NVarChar).Value = calObj("FormOutput")
                        .Parameters.Add("@autofill", SqlDbType.Int).Value = CType(calObj("Autofill"), Integer)
                        .Parameters.Add("@email_message", SqlDbType.NVarChar).Value = calObj("EmailMessage")
                    End With
                    connA.Open()
                    commandA.ExecuteNonQuery()
                End Using
            End Using

            Return False

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function


#End Region

#Region "Histogram"


	#Region "add form fields to form_histogram_tbl"

	''' <summary>
	''' Builds the histogram options for each field of a form by calling AddSingleHistogramField
	''' with the form id, the field name, a display value, a data value and the lower-cased
	''' datatype. A boolean field yields two options. A field with a datalist yields one option per
	''' datalist item. Other fields yield none. When Fields is Nothing or empty, nothing is added.
	''' </summary>
	Public Function AddNewFormHistogram(ByVal FormId As Long, ByVal FieldList As Cms.FormFieldList) As Boolean
		Dim i As Integer
		Dim DloIdx As Integer
		Dim datalistName As String
		Dim fieldName As String
		Dim DloItem As Cms.FormFieldDatalistItem
		Dim DloDispValue As String

		If (Not FieldList.Fields Is Nothing AndAlso FieldList.Fields.Length > 0) Then
			For i = 0 To FieldList.Fields.Length - 1
				If ("boolean" = FieldList.Fields(i).Datatype.ToLower()) Then
					''''''''''''''''''''''''''
					' BOOLEAN
					''''''''''''''''''''''''''
					fieldName = CmsCommon.EkFunctions.GetDbString(FieldList.Fields(i).FieldName)

						' For a boolean field the display and data values are fixed: checked/true
						' and unchecked/false.
						AddSingleHistogramField(FormId, fieldName, "checked", "true", FieldList.Fields(i).Datatype.ToLowerInvariant())
						AddSingleHistogramField(FormId, fieldName, "unchecked", "false", FieldList.Fields(i).Datatype.ToLowerInvariant())
				ElseIf (Len(FieldList.Fields(i).DatalistName) > 0) Then
					''''''''''''''''''''''''''
					' DATA VALUES
					''''''''''''''''''''''''''
					fieldName = FieldList.Fields(i).FieldName
					' The datalist is found by comparing names across FieldList.Datalists. If
					' several datalists share a name, each one adds its items.
					datalistName = FieldList.Fields(i).DatalistName
					' Find datalist
					For DloIdx = 0 To FieldList.Datalists.Length - 1
						If (datalistName = FieldList.Datalists(DloIdx).Name) Then
							' Found the datalist, now render an option for each datalist item
							For Each DloItem In FieldList.Datalists(DloIdx).DatalistItems
								''''''''''''''''''''''''''''''''''''''''''''''''''''''
								' Insert a histogram option for each datalist option
								''''''''''''''''''''''''''''''''''''''''''''''''''''''
								DloDispValue = DloItem.DisplayValue
								' The field name, display value and data value all pass through
								' EkFunctions.GetDbString before the call. In the boolean branch
								' this applies only to the field name.
								AddSingleHistogramField(FormId, _
								CmsCommon.EkFunctions.GetDbString(fieldName), _
								CmsCommon.EkFunctions.GetDbString(DloDispValue), _
								CmsCommon.EkFunctions.GetDbString(DloItem.DataValue), _
								FieldList.Fields(i).Datatype.ToLowerInvariant())
							Next
						End If
					Next DloIdx

				End If
			Next
		End If

	End Function
#End Region

	#Region "Form Field Question"

	''' <summary>
	''' Deletes the stored questions for a form, only for the current language unless
	''' ContentLanguage is -1, in which case all languages are cleared. It does not call
	''' EnsureValidLanguage and returns True once the delete has run.
	''' </summary>
	Public Function ClearFormFieldQuestions(ByVal FormId As Long) As Boolean
		Dim sql As String = "DELETE FROM form_questions_tbl WHERE form_id = @form_id"
		If m_RequestInfo.ContentLanguage <> -1 Then
			sql &= " AND content_language = @content_language"
		End If
		Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
			Using commandA As New SqlCommand(sql.ToString(), connA)
				commandA.CommandType = CommandType.Text
				commandA.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
				If m_RequestInfo.ContentLanguage <> -1 Then
					commandA.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(m_RequestInfo.ContentLanguage)
				End If
				connA.Open()
				commandA.ExecuteNonQuery()
			End Using
		End Using
		Return True
	End Function

	''' <summary>
	''' Adds one field question through the stored procedure cms_insertformfieldquestion, under the
	''' current language. It returns False without any database call when the language check fails.
	''' Field names are sized to 50 characters and questions to 2000.
	''' </summary>
	Public Function InsertFormFieldQuestion(ByVal FormId As Long, ByVal FormField As String, ByVal FormQuestion As String) As Boolean
		If False = EnsureValidLanguage() Then
			Return False
		End If
		Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
			Using commandA As New SqlCommand("dbo.cms_insertformfieldquestion", connA)
				commandA.CommandType = CommandType.StoredProcedure
				commandA.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
				commandA.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(m_RequestInfo.ContentLanguage)
				commandA.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = FormField
				commandA.Parameters.Add("@form_field_question", SqlDbType.NVarChar, 2000).Value = FormQuestion
				connA.Open()
				commandA.ExecuteNonQuery()
			End Using
		End Using
		Return True
	End Function



	#End Region

	''' <summary>
	''' Fills in field_datatype for the histogram rows of one field per call. It picks the first
	''' distinct field name that still has a NULL datatype and looks that name up in hDataType.
	''' </summary>
	Private Sub UpdateHistogramDataType(ByVal FormId As Long, ByVal hDataType As System.Collections.Hashtable)
		Dim fldName As String = String.Empty
		Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
			Using commandA As New SqlCommand("select DISTINCT form_field_name FROM form_histogram_tbl WHERE form_id = @form_id AND field_datatype IS NULL", connA)
				commandA.CommandType = CommandType.Text
				commandA.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
				connA.Open()
				Dim readerA As SqlDataReader = commandA.ExecuteReader()
				' Only the first row is read. With no ORDER BY, which field is picked when several
				' lack a datatype, for example age and email, depends on the server.
				If (readerA.Read()) Then
					' The name is trimmed before the hashtable lookup, so the keys in hDataType
					' must be the trimmed field names.
					fldName = Trim(readerA("form_field_name"))
				End If
			End Using
		End Using
		If (fldName <> String.Empty) Then
			' A name that is missing from hDataType leaves its rows untouched. The next call will
			' select a field again from the rows that are still NULL.
			If (hDataType.ContainsKey(fldName)) Then
				Using connA As New SqlConnection(m_RequestInfo.ConnectionString)
					' The update matches on form and field name only, so every histogram row of
					' that field gets the datatype, not just the rows that were NULL.
					Using commandA As New SqlCommand("UPDATE form_histogram_tbl set field_datatype=@field_datatype WHERE form_id=@form_id AND form_field_name=@form_field_name", connA)
						commandA.CommandType = CommandType.Text
						commandA.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
						commandA.Parameters.Add("@field_datatype", SqlDbType.NVarChar, 50).Value = hDataType(fldName)
						commandA.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = fldName
						connA.Open()
						commandA.ExecuteNonQuery()
					End Using
				End Using
			End If
		End If
    End Sub

#End Region

End Class
