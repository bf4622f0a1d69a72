Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Common.EkConstants
Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Utils

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

#Region "Forms Folder-Type:22"

    ''' <summary>
    ''' Returns one keyed Collection per row, or Nothing when the language check fails, so callers
    ''' must test for Nothing before iterating.
    ''' </summary>
    Private Function pGetAllFormsInfo(ByVal ItemId As Int64, ByVal RequestType As CMSFormGetType, ByVal OrderBy As String) As Collection
		Dim aryFormsList As New Collection
		Dim aryformInfo As New Collection

		if Not EnsureValidLanguage() Then
			return nothing
		end if

		' create connection and command 
		Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
			Using command As New System.Data.SqlClient.SqlCommand("dbo.cms_GetAllFormsInfo", connection)
				command.CommandType = System.Data.CommandType.StoredProcedure

				' set parameters
				command.Parameters.Add("@ItemType", System.Data.SqlDbType.Int).Value = RequestType
				command.Parameters.Add("@ItemId", System.Data.SqlDbType.BigInt).Value = ItemId 'form_id
				command.Parameters.Add("@PreferredLanguageId", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
				command.Parameters.Add("@DefaultLanguageId", System.Data.SqlDbType.Int).Value = m_RequestInfo.DefaultContentLanguage

				' open connection
				connection.Open()

				' store values from command into reader
				Dim objReader As SqlDataReader = command.ExecuteReader()

				'if object has value
				Do While objReader.Read()
					' add values into the object
					aryformInfo.Add(Convert.ToInt64(objReader("content_id")), "ContentID")
					aryformInfo.Add(Convert.ToInt64(objReader("form_id")), "FormID")
					aryformInfo.Add(CLng(objReader("content_language")), "ContentLanguage") 'get from DB
					If IsDBNull(objReader("seq_num")) Then  'get from DB
						' A NULL seq_num becomes an empty string and any other value an Integer,
						' so "PollRev" can hold either type.
						aryformInfo.Add("", "PollRev")
					Else
						aryformInfo.Add(CInt(objReader("seq_num")), "PollRev")
					End If
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("form_title")), "FormTitle") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("form_description")), "FormDescription") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("content_title")), "ContentTitle") 'get from db
					aryformInfo.Add(Convert.ToInt64(objReader("folder_id")), "FolderID")
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("content_html")), "ContentHtml") 'get from db
					aryformInfo.Add(CInt(objReader("inherit_permissions")), "InheritPermissions") 'get from db
					aryformInfo.Add(Convert.ToInt64(objReader("inherit_permissions_from")), "InheritPermissionsFrom")
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("content_status")), "ContentStatus") 'get from db

					If EkFunctions.FormatDBDate(objReader("go_live")) <> "" Then
						aryformInfo.Add(EkFunctions.ReadDbDate(objReader("go_live")), "GoLive")
					Else
						aryformInfo.Add("", "GoLive")
					End If

					If EkFunctions.FormatDBDate(objReader("end_date")) <> "" Then
						aryformInfo.Add(EkFunctions.ReadDbDate(objReader("end_date")), "EndDate")
					Else
						aryformInfo.Add("", "EndDate")
					End If


					If (IsDBNull(objReader("end_date_action"))) Then
						' A NULL end_date_action defaults to 1.
						aryformInfo.Add(1L, "EndDateAction")
					Else
						aryformInfo.Add(CLng(objReader("end_date_action")), "EndDateAction")
					End If


					' These reads of "GoLive" and "EndDate" need those keys to be added first, so
					' each display entry must stay after its source entry.
					aryformInfo.Add(EkFunctions.FormatDisplayDate(aryformInfo("GoLive"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayGoLive")
					aryformInfo.Add(EkFunctions.FormatDisplayDate(aryformInfo("EndDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayEndDate")


					If EkFunctions.FormatDBDate(objReader("last_edit_date")) <> "" Then
						aryformInfo.Add(EkFunctions.ReadDbDate(objReader("last_edit_date")), "LastEditDate")
					Else
						' Missing edit and creation dates become DateTime.MinValue, while missing
						' GoLive and EndDate become empty strings.
						aryformInfo.Add(New DateTime(), "LastEditDate")
					End If
					aryformInfo.Add(EkFunctions.FormatDisplayDate(aryformInfo("LastEditDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastEditDate")

					If EkFunctions.FormatDBDate(objReader("date_created")) <> "" Then
						aryformInfo.Add(EkFunctions.ReadDbDate(objReader("date_created")), "DateCreated")
					Else
						aryformInfo.Add(New DateTime(), "DateCreated")
					End If
					aryformInfo.Add(EkFunctions.FormatDisplayDate(aryformInfo("DateCreated"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateCreated")
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("last_edit_lname")), "LastEditLname") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("last_edit_Fname")), "LastEditFname") 'get from db
					aryformInfo.Add(CType(objReader("private_content"), Boolean), "PrivateContent") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("form_data")), "FormData") 'get from db

					If (IsDBNull(objReader("autofill"))) Then
						' A NULL autofill is read as True.
						aryformInfo.Add(True, "Autofill")
					Else
						aryformInfo.Add(CType(objReader("autofill"), Boolean), "Autofill")
					End If

					aryformInfo.Add(EkFunctions.ReadDbString(objReader("mail_to")), "MailTo") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("mail_from")), "MailFrom") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("mail_cc")), "MailCc") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("mail_preamble")), "MailPreamble") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("send_xml_packet")), "SendXmlPacket") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("mail_subject")), "MailSubject") 'get from db
					aryformInfo.Add(EkFunctions.ReadDbString(objReader("email_message")), "EmailMessage") 'get from db
					'add to collection 
					aryFormsList.Add(aryformInfo)
					' The row Collection was added to aryFormsList by reference, so the next row
					' needs a fresh one. Refilling the old one would change the stored row and
					' fail on its existing keys.
					aryformInfo = Nothing
					aryformInfo = New Collection
				Loop
			End Using
		End Using
		Return aryFormsList
	End Function

	''' <summary>
	''' Inserts the form settings held in CalObj under keys such as "FormTitle", "MailTo" and
	''' "FormOutput" for the request language.
	''' </summary>
	Public Function AddNewFormV42(ByVal CalObj As Collection) As Long
		Dim formID As Long
		Try
			formID = Convert.ToInt64(CalObj("ContentID"))
			Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
				Using command As New System.Data.SqlClient.SqlCommand("dbo.cms_addnewform", connection)
					command.CommandType = System.Data.CommandType.StoredProcedure
					' The same ContentID is sent as both @form_id and @content_id, and that id is
					' what the function returns.
					command.Parameters.Add("@form_id", System.Data.SqlDbType.BigInt).Value = formID
					command.Parameters.Add("@content_language", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
					' For these sized NVarChar parameters a longer string is cut to the declared
					' size before it is sent. @form_data has no size, so it is sent whole.
					command.Parameters.Add("@form_title", System.Data.SqlDbType.NVarChar, 75).Value = CalObj("FormTitle")
					command.Parameters.Add("@form_description", System.Data.SqlDbType.NVarChar, 255).Value = CalObj("FormDescription")
					command.Parameters.Add("@mail_to", System.Data.SqlDbType.NVarChar, 255).Value = CalObj("MailTo")
					command.Parameters.Add("@mail_from", System.Data.SqlDbType.NVarChar, 75).Value = CalObj("MailFrom")
					command.Parameters.Add("@mail_cc", System.Data.SqlDbType.NVarChar, 255).Value = CalObj("MailCc")
					command.Parameters.Add("@mail_subject", System.Data.SqlDbType.NVarChar, 128).Value = CalObj("MailSubject")
					command.Parameters.Add("@mail_preamble", System.Data.SqlDbType.NVarChar, 128).Value = CalObj("MailPreamble")
					command.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = formID
					command.Parameters.Add("@send_xml_packet", System.Data.SqlDbType.Int).Value = CInt(CalObj("SendXmlPacket"))
					command.Parameters.Add("@form_data", System.Data.SqlDbType.NVarChar).Value = CalObj("FormOutput")
					' CInt of a Boolean True gives -1, not 1, so the value sent depends on whether
					' "Autofill" holds a Boolean or a number.
					command.Parameters.Add("@autofill", System.Data.SqlDbType.Int).Value = CInt(CalObj("Autofill"))
					command.Parameters.Add("@email_message", System.Data.SqlDbType.NVarChar).Value = CalObj("EmailMessage")
					connection.Open()
					command.ExecuteNonQuery()
				End Using
			End Using
			Return formID
		Catch ex As Exception
			AddNewFormV42 = 0
			EkException.ThrowException(ex)
		End Try
	End Function

	Public Function DeleteAllFormsByContentID(ByVal ContID As Int64) As Boolean
		Dim strSql As String
		Dim strVal As String = ""
		Dim arrVal() As String
		Dim arrContentLang() As String
		Dim ind As Integer
		Dim sRawDataJob As String = ""
		Try
			If Not EnsureValidLanguage() Then
				Exit Try
			End If
			strSql = "SELECT form_id ,content_language FROM form_tbl WHERE content_id = @content_id"
			' A ContentLanguage of -1 drops the language filter, so forms of every language
			' version of the content are deleted.
			If (m_RequestInfo.ContentLanguage <> -1) Then
				strSql &= " AND content_language=@content_language"
			End If
			Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
				Using command As New System.Data.SqlClient.SqlCommand(strSql.ToString(), connection)
					command.CommandType = System.Data.CommandType.Text
					command.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = ContID
					If (m_RequestInfo.ContentLanguage <> -1) Then
						command.Parameters.Add("@content_language", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
					End If
					connection.Open()
					Dim objReader As SqlDataReader = command.ExecuteReader
					' form_id and content_language are gathered into two parallel comma lists in
					' the same row order, so position ind pairs each form with its own language.
					' Rows (12, 1) and (15, 2) give "12,15" and "1,2".
					Do While objReader.Read
						If strVal.Length Then
							strVal &= "," & objReader.Item("form_id")
						Else
							strVal = objReader.Item("form_id")
						End If
						If Len(sRawDataJob) Then
							sRawDataJob &= "," & objReader.Item("content_language")
						Else
							sRawDataJob = objReader.Item("content_language")
						End If
					Loop
				End Using
			End Using
			If ((strVal.Length) > 0) Then
				' With a single row there is no comma, so the lone id and language are passed
				' without splitting.
				If InStr(1, strVal, ",") Then
					arrVal = Split(strVal, ",", -1, CompareMethod.Binary)
					arrContentLang = Split(sRawDataJob, ",", -1, CompareMethod.Binary)
					For ind = LBound(arrVal) To UBound(arrVal)
						Me.DeleteFormByID(Convert.ToInt64(arrVal(ind)), arrContentLang(ind))
					Next
				Else
					Me.DeleteFormByID(Convert.ToInt64(strVal), sRawDataJob)
				End If
			End If
			' The result is False here and also when the language check exits early.
			Return False
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
	End Function

	'Delete Form Validation messages with zero result (INVALID)
	Public Function DeleteFormValidation(ByVal ID As Long) As Boolean
		Dim updatesql As String
		Try
			If Not EnsureValidLanguage() Then
				Exit Try
			End If
			' Only rows of the current request language are deleted. Other language versions of
			' the same content keep their validation rows.
			updatesql = "DELETE FROM form_validation WHERE content_id = @content_id AND content_language = @content_language"

			' create connection and command 
			Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
				Using command As New System.Data.SqlClient.SqlCommand(updatesql, connection)
					command.CommandType = System.Data.CommandType.Text
					command.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = ID
					command.Parameters.Add("@content_language", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
					connection.Open()
					command.ExecuteNonQuery()
				End Using
			End Using

			Return False

		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
	End Function

	''' <summary>
	''' Synchronizes the form_fielddef_histogram_tbl table with the form-related
	''' field definition coming from the form_fielddef_tbl upon versioning approval
	''' </summary>
	''' <param name="ID">Identifier of the form we are getting data from</param>
	''' <param name="aryFormFieldLIst">Array of fields parsed from the form definition</param>
	''' <returns>True if succeeded / False otherwise</returns>
	Public Function SynchronizeHistogramTable(ByVal ID As Long, _
		ByVal aryFormFieldLIst As Jallavik.Cms.FormFieldList) As Boolean

		' The result is set only here, so every path that returns gives False.
		SynchronizeHistogramTable = False

		' A missing field list or an ID of 0 returns before any database work.
		If IsNothing(aryFormFieldLIst) Or ID = 0 Then Return False

		Try

			Dim return_history_id As Int64 = 0
			Dim return_data_value As Long = 0
			' history_id stays 0 throughout and is passed as is to both update calls.
			Dim history_id As Int64 = 0	'--- specific ID used for this function

			Dim drRowHistogram As ArrayList
			Dim record_found As Boolean = False
			' r is the 1-based position of the record in arrNewFormData and is sent as seq_num, so
			' the third designed field gets 3. It advances for matched and inserted records alike.
			Dim r As Int32 = 1

			'--- return ArrayList of histogram field definition data

			Dim arrHistogramData As ArrayList = Me.GetFormChoiceSetFromHistogram(ID)

			'--- return ArrayList of new field definition data parsed from the new Form 
			'--- (use the original new Form's ID)

			Dim arrNewFormData As ArrayList = Me.GetDesignedFormChoiceSet(ID, aryFormFieldLIst)

			'--- aggregate the obsolete duplicate entities within the
			'--- form_fielddef_histogram-related Histogram
			'--- (it may happen if the user mixed up the checkboxes with radiobuttons as a Membership field
			'--- when creating the Form)
			'--- due to the business rule preventing from using identical source names within the same Form definition
			'--- we pad their corresponding source names with the value of their hsitory_id 'past-tense' text
			'--- which works as a Choice Name and remains unchanged
			'--- and their control_name 'present-tense' text which is a Source Name used for the upcoming updates 
			'--- (the value we round with has nothing to do with the Form itself)

			Me.AggregateHistogramFieldDuplicates(ID, arrHistogramData)

			'--- we go over every field the History Field Def has

			For Each drRowHistogram In arrHistogramData

				'--- check if this row exists in the form_fielddef_tbl entry (as defined in the new Form)
				record_found = False
				' History rows match on index 0 against the designed choice name and index 4
				' against the question name. Index 2 is the history id, index 3 the data value,
				' and index 1 is passed on for removal.
				Dim drRowForm As ArrayList

				'--- we go over every row of the new Form's related form_fielddef_histogram entry
				For Each drRowForm In arrNewFormData
					'--- cmsform.content_language field type is set to nvarchar(255), so we should not care about
					'--- role of the datareaders, ADO.NET will take care of it 
					'--- Besides, in the Form design we may not alter the Source Name, but the control name
					'--- and the Source is the table's key value, so we do not compare the control_name
					'--- we compare question_name instead

					If ((Jallavik.Cms.Common.EkFunctions.GetDbString(drRowForm(0), , True) = drRowHistogram(0)) And _
						(Jallavik.Cms.Common.EkFunctions.GetDbString(drRowForm(2), , True) = drRowHistogram(4))) _
						Then

						'--- Found. We do not need to insert the record.
						record_found = True

						Exit For

					End If
				Next
				drRowForm = Nothing

				' A history entry with no designed field of the same choice and question name goes
				' to RemoveHistogramEntry. This pass runs over the whole history before any
				' designed record is written.
				If Not record_found Then

					'--- we just need to mark the field definition record as deleted for the upcoming versions

					RemoveHistogramEntry _
						(ID, drRowHistogram(4), drRowHistogram(0), _
						drRowHistogram(1))

				End If
			Next

			drRowHistogram = Nothing

			Dim arrRecord As ArrayList

			' Designed rows hold choice name (0), choice description (1), question name (2) and
			' data type (3), as the argument order of UpdateHistogramFieldDef below shows.
			For Each arrRecord In arrNewFormData

				'--- check if this record is already in the history
				record_found = False

				'--- in the histogram_field_def_tbl Data Type value may be stored as 'BOOLEAN'
				'--- or as 'VARCHAR' so we should distinguisn it here
				'--- we can secure the filter only with nvarchar() functiob

				If arrRecord(3).ToString.ToLower = "boolean" Then

					For Each drRowHistogram In arrHistogramData
						'--- cmsform.content_language field type is set to nvarchar(255), so we should not care about
						'--- role of the datareaders, ADO.NET will take care of it 
						'--- Besides, in the Form design we may not alter the Source Name, but the control name
						'--- and the Source is the table's key value, so we do not compare the control_name
						'--- we compare question_name instead
						If ((drRowHistogram(0) = Jallavik.Cms.Common.EkFunctions.GetDbString(arrRecord(0), , True)) And _
							 (drRowHistogram(4) = Jallavik.Cms.Common.EkFunctions.GetDbString(arrRecord(2), , True))) Then

							'--- Found. We do not need to insert the record.
							'--- We have to save History ID and numeric value for this Source
							return_history_id = drRowHistogram(2)
							return_data_value = drRowHistogram(3)
							record_found = True
							Exit For

						End If
					Next

				Else	'--- we do not really need more filters - just the field name and source name

					For Each drRowHistogram In arrHistogramData
						'--- cmsform.content_language field type is set to nvarchar(255), so we should not care about
						'--- role of the datareaders, ADO.NET will take care of it 
						'--- Besides, in the Form design we may not alter the Source Name, but the control name
						'--- and the Source is the table's key value, so we do not compare the control_name
						'--- we compare question_name instead
						If ((drRowHistogram(0) = Jallavik.Cms.Common.EkFunctions.GetDbString(arrRecord(0), , True)) And _
							 (drRowHistogram(4) = Jallavik.Cms.Common.EkFunctions.GetDbString(arrRecord(2), , True))) Then

							'--- Found. We do not need to insert the record.
							'--- We have to save History ID and numeric value for this Source
							return_history_id = drRowHistogram(2)
							return_data_value = drRowHistogram(3)
							record_found = True
							Exit For

						End If
					Next
				End If

				drRowHistogram = Nothing

				' A match on choice and question name updates the existing entry with its stored
				' history id and data value instead of inserting a new one.
				If record_found Then
					'--- call function to update the existing record
					'--- In Form Design the Field Name is the only editable content whether
					'--- all the other fields are either system-generated or the user cannot change them
					Me.UpdateSingleHistogramFieldDef _
						(ID, _
						arrRecord(0), arrRecord(1), return_history_id, _
						return_data_value, history_id, arrRecord(2), r)

				Else

					' Nothing resets return_data_value between records, but it changes only on a
					' match, so with an empty history it is still 0 here. Otherwise a new record
					' takes the value at index 3 of the first history row, not of any matched row.
					If arrHistogramData.Count > 0 Then

						'--- The data value of a record we are going to insert is determined by histogram data
						return_data_value = arrHistogramData(0)(3)

					End If

					'--- UpdateHistogramFieldDef should assign unique enumid values to CheckBox controls
					'--- We can't insert minus 1 (-1) at any circumstances

					Me.UpdateHistogramFieldDef _
					 (ID, arrRecord(2), arrRecord(1), _
					 arrRecord(0), return_data_value, arrRecord(3), history_id, r)

				End If

				r += 1

			Next
			arrRecord = Nothing
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
	End Function 'SynchronizeHistogramTable

	''' <summary>
	''' Retrieving the Form's Design History ID, which holds the information about the Form 
	''' as for the moment the Form is actually approved for the web site
	''' </summary>
	''' <param name="FormId">Identifier of the Form we are after</param>
	''' <returns>The history ID associated with the active version 
	''' of the Form or 0 if no active version found</returns>
	''' <remarks></remarks>
	Private Function GetFormDesignHistoryID(ByVal FormId As Long) As Long

		'--- returns the history_id of the Form's Design which is currently active
		GetFormDesignHistoryID = 0

		Dim sql As String

		' TOP 1 with ORDER BY history_id DESC picks the newest approved ('A') history row for the
		' request language. With no such row, or a non-numeric id, the result stays 0.
		sql = "SELECT TOP 1 history_id FROM content_history "
		sql &= " WHERE content_id = @content_id"
		sql &= " AND content_language = @content_language"
		sql &= " AND content_status = 'A'"
		sql &= " ORDER BY history_id DESC"


		' create connection and command 
		Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
			Using command As New System.Data.SqlClient.SqlCommand(sql.ToString(), connection)
				command.CommandType = System.Data.CommandType.Text

				' set parameters
				command.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = FormId
				command.Parameters.Add("@content_language", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

				connection.Open()

				Dim objReader As SqlDataReader = command.ExecuteReader()

				Do While objReader.Read

					If Jallavik.Cms.Common.EkFunctions.IsNumeric(objReader("history_id")) Then
						GetFormDesignHistoryID = CLng(objReader("history_id"))
					End If

				Loop

			End Using
		End Using

	End Function 'GetFormDesignHistoryID

	''' <summary>
	''' Updates the form_fielddef_histogram_tbl table with the form-related
	''' fields definition. The difference from UpdateHistogramFieldDef() 
	''' is that the data for this function is retrieved from the form_fielddef_tbl 
	''' table for the user-designed Form
	''' </summary>
	''' <param name="FormId">Identifier of the form we are getting data from</param>
	''' <param name="strQuestionName">Name of the field (the question itself easy to read for the end user)</param>
	''' <param name="strChoiceDesc">Choice (source) description (optional)</param>
	''' <param name="strChoiceName">Choice (source) name (system-relevant name for the source)</param>
	''' <param name="iSubmissionCount">Number of content submissions for this field name</param>
	''' <param name="strDataType">Data type for this field controls' data type</param>
	''' <param name="iHistoryId">Unique history identifier for the choice record</param>
	''' <param name="seq_num">Order (sequence) id of the field on the form (optional)</param>
	''' <remarks>Function -  May 2010</remarks>
	Private Sub UpdateHistogramFieldDef _
	(ByVal FormId As Long, _
	ByVal strQuestionName As String, _
	ByVal strChoiceDesc As String, _
	ByVal strChoiceName As String, _
	ByVal iSubmissionCount As Long, _
	ByVal strDataType As String, _
	ByVal iHistoryId As Long, _
	ByVal seq_num As Integer)

		Dim nDefAlias As Integer = m_RequestInfo.DefaultContentLanguage

		' Descriptions longer than 1500 characters keep their first 1499. A 1600-character text
		' becomes 1499 characters, while one of exactly 1500 is kept whole.
		If Len(strChoiceDesc) > 1500 Then 'If exceed the length
			strChoiceDesc = strChoiceDesc.Substring(0, 1499)
		End If

		Try
			' A ContentLanguage of 0 or below, such as -1, falls back to the default content
			' language.
			If m_RequestInfo.ContentLanguage > 0 Then nDefAlias = m_RequestInfo.ContentLanguage

			AddFormHistogramData(FormId, nDefAlias, _
				strQuestionName, strChoiceDesc, strChoiceName, 0, _
				iSubmissionCount, iHistoryId, strDataType, seq_num, "")

		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
	End Sub 'UpdateHistogramFieldDef()

#End Region

End Class
