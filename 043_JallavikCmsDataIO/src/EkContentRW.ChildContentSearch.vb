' Searches CMS content in a set of folders and returns the hits as VB Collections keyed by field
' name. FindAllChildContentInfo builds one parameterized SQL statement over the live content
' table, with a UNION ALL over pending content_edit rows in preview mode. It filters by text,
' language, folder permissions and publish state, then adds to each row a template URL and a
' quicklink fetched in one batch call. SearchContentMetaData matches metadata values in either the
' edit or the live meta tables. GetInternalTitleSearch forwards to pGetInternalContentSearch.
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
	Inherits EkModuleRW

#Region "Search"

#Region "FindAllChildContentInfo"
	''' <summary>
	''' Returns one Collection per matching item, each keyed by names such as "ID", "Title",
	''' "FolderID", "TemplateFileName" and "QuickLink". Returns an empty Collection when nothing
	''' matches. SearchText is ByRef, so the caller's variable receives the quote-doubled text
	''' produced below.
	''' </summary>
	Public Function FindAllChildContentInfo(ByVal FolderIDs As String, ByRef SearchText As String, ByVal SearchType As String, ByVal AllowFragments As Integer, ByVal OrderBy As String, ByVal OrderDir As String, ByVal PreviewMode As Boolean) As Collection
		Dim TempCol As Collection = New Collection
		Dim LibRecordCOl As Collection = New Collection
		Dim LibFileNames As Collection = New Collection
		Dim dr As System.Data.Common.DbDataReader = Nothing
		Dim TemplateFileName As String = "", ParentCol As Collection = New Collection, sql As String
		Dim SearchTextRaw() As String, SearchTextSQL As String = "", i As Integer, PreviewCount As Boolean = False, QuickLinkKey As String
		Dim delim As String
		Dim TemplateInfoList As TemplateData() = Nothing, SQParams As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter), RecordCount As Integer = 0, FolderString As String = ""

		'** Selects must include Published from the content table and contnet_edit.*.  Preview is assumed to be
		'**	rare and in those cases a seperate select is used to capture the edit table changes from the content table.

		' ** Where clause should include the procedure parameters into the sql statement. This is a string iterations on the strings the link into the sql.
		' ** This is a string iteration to mimic the parameters.
		Try
			' Templates for all folders are loaded once here, and each row then looks up its own
			' file name from this array inside the read loop.
			TemplateInfoList = LoadTemplateByFolderList(FolderIDs)

			'** Preview standards/things to know
			'	Select must include content_edit table columns and set to the live fields for the case of no match to an edit table entry
			'	Never show anything with status of I or D
			'	always use content table status otherwise delete with records in edit tables won't show in search as prior record exists in live table
			'	must also match foler_id and not hide pages from the page folders else pages won't show in any teasers
			If PreviewMode Then
				'** Check if any folders have previews
				If PreviewMode Then
					' This list comes straight from FolderIDs and is used only for the count
					' query. Each id becomes its own Int64 parameter, so "3,7" yields
					' "@folderId_1,@folderId_2" after the trailing comma is cut.
					Dim folders As String() = FolderIDs.Split(","c)
					For Each folder As String In folders
						RecordCount += 1
						SQParams.Add(SqlDbParameter.SqlInParameter("@folderId_" & RecordCount.ToString(), folder, DbType.Int64, 8))
						FolderString += ("@folderId_" & RecordCount.ToString() & ",")
					Next
					If Len(FolderString) > 0 Then
						FolderString = Left(FolderString, Len(FolderString) - 1)
					End If
					' The row count becomes a Boolean, so any edit row in these folders (count >
					' 0) makes PreviewCount True, and that alone decides whether the UNION half is
					' built.
					PreviewCount = Convert.ToBoolean(MyBase.ExecSQLReturnValue("select count(*) from content_edit where folder_id in (" & FolderString & ")", SQParams))
				End If
			End If

			' The main query starts a fresh parameter list and numbers its folder parameters from
			' 1 again, so it does not mix with the count query's parameters.
			SQParams = New System.Collections.Generic.List(Of SqlClient.SqlParameter)

			' Only the listed keys map to fixed column names, and any other value falls back to
			' the last edit date. No caller text reaches the ORDER BY clause.
			Select Case LCase(OrderBy)
				Case "id"
					OrderBy = "content_id"
				Case "title"
					OrderBy = "content_title"
				Case "datecreated"
					' With the UNION in place, ORDER BY has to name a column of the combined
					' result, so the *_date aliases produced by GetDateRequest are used. Without
					' the UNION, the plain table column is used.
					If PreviewMode Then
						If PreviewCount Then
							OrderBy = "date_created_date"
						Else
							OrderBy = "date_created"
						End If
					Else
						OrderBy = "date_created"
					End If
				Case "editdate"
					If PreviewMode Then
						If PreviewCount Then
							OrderBy = "last_edit_date_date"
						Else
							OrderBy = "last_edit_date"
						End If
					Else
						OrderBy = "last_edit_date"
					End If
				Case "lasteditlname"
					OrderBy = "last_edit_lname"
				Case "lasteditfname"
					OrderBy = "last_edit_fname"
				Case "userid"
					OrderBy = "user_id"
				Case Else
					If (PreviewMode AndAlso PreviewCount <> False) Then
						OrderBy = "last_edit_date_date"
					Else
						OrderBy = "last_edit_date"
					End If
			End Select
			' Doubling single quotes happens before the split, so every token and the exact phrase
			' carry the doubled form.
			SearchText = Replace(SearchText, "'", "''")
			SearchType = UCase(SearchType)
			If SearchText <> "" Then
				If SearchType = "AND" Then
					' Splitting on a single space gives empty tokens for repeated spaces. In this
					' AND branch each token, empty or not, adds its own LIKE clause.
					SearchTextRaw = Split(SearchText, " ")
					SearchTextSQL = ""
					RecordCount = 0
					For i = LBound(SearchTextRaw) To UBound(SearchTextRaw)
						RecordCount += 1
						SearchTextSQL += "AND (content.content_html LIKE @searchString_" & RecordCount & ")"
						' When AllowFragments is nonzero the token may match inside a word, for
						' example "cat" becomes "%cat%" with size 5. When it is zero, the pattern
						' "% cat %" (size 7) needs a space on both sides.
						If AllowFragments <> 0 Then
							SQParams.Add(SqlDbParameter.SqlInParameter("@searchString_" & RecordCount, "%" & SearchTextRaw(i) & "%", DbType.String, SearchTextRaw(i).Length + 2))
						Else
							SQParams.Add(SqlDbParameter.SqlInParameter("@searchString_" & RecordCount, "% " & SearchTextRaw(i) & " %", DbType.String, SearchTextRaw(i).Length + 4))
						End If
					Next i
				ElseIf SearchType = "OR" Then
					SearchTextRaw = Split(SearchText, " ")
					SearchTextSQL = "AND ( "
					RecordCount = 0
					For i = LBound(SearchTextRaw) To UBound(SearchTextRaw)
						' Empty tokens from doubled spaces are skipped. When SearchText is only
						' spaces, Trim makes it blank, so the tokens are kept and each becomes a
						' "%%"-style pattern.
						If SearchTextRaw(i) = "" AndAlso Trim(SearchText) <> "" Then Continue For
						RecordCount += 1
						SearchTextSQL += "content.content_html LIKE @searchString_" & RecordCount & " OR "
						If AllowFragments <> 0 Then
							SQParams.Add(SqlDbParameter.SqlInParameter("@searchString_" & RecordCount, "%" & SearchTextRaw(i) & "%", DbType.String, SearchTextRaw(i).Length + 2))
						Else
							SQParams.Add(SqlDbParameter.SqlInParameter("@searchString_" & RecordCount, "% " & SearchTextRaw(i) & " %", DbType.String, SearchTextRaw(i).Length + 4))
						End If
					Next i
					' Cutting 3 characters removes the final "OR ". For one term, "AND (
					' content.content_html LIKE @searchString_1 OR " becomes "AND (
					' content.content_html LIKE @searchString_1 )".
					SearchTextSQL = Left(SearchTextSQL, Len(SearchTextSQL) - 3) & ")" 'Trim last OR and concat rParen
				ElseIf SearchType = "EXACTPHRASE" Then
					' The whole search text, spaces included, is used as a single pattern.
					SearchTextSQL = "AND (content.content_html LIKE @searchString)"
					If AllowFragments <> 0 Then
						SQParams.Add(SqlDbParameter.SqlInParameter("@searchString", "%" & SearchText & "%", DbType.String, SearchText.Length + 2))
					Else
						SQParams.Add(SqlDbParameter.SqlInParameter("@searchString", "% " & SearchText & " %", DbType.String, SearchText.Length + 4))
					End If
				End If
			Else
				' An empty search still adds a clause that is always true, so the surrounding SQL
				' keeps the same shape.
				SearchTextSQL = "AND content.content_html LIKE N'%'" 'Old version searched for this as a test, just always return true
			End If

			RecordCount = 0
			FolderString = ""
			' The main query takes the folder list after MyBase.GetValididatedLongIntList has
			' processed it. The same placeholder string is reused in the NOT IN subquery and the
			' UNION half.
			For Each folderId As String In MyBase.GetValididatedLongIntList(FolderIDs).Split(",".ToCharArray())
				RecordCount += 1
				SQParams.Add(SqlDbParameter.SqlInParameter("@folderId_" & RecordCount.ToString(), folderId, DbType.Int64, 8))
				FolderString += ("@folderId_" & RecordCount.ToString() & ",")
			Next
			If Len(FolderString) > 0 Then
				FolderString = Left(FolderString, Len(FolderString) - 1)
			End If
			' Date columns go through GetDateRequest with the provider name. The reader later
			' reads them as date_created_date, last_edit_date_date, go_live_date and
			' end_date_date.
			sql = "SELECT content.content_id," & _
				" content.content_title," & _
				" content.content_status," & _
				" content.searchable," & _
				" content.image," & _
				" content.content_language, " & _
				Common.EkFunctions.GetDateRequest("content.date_created", "", m_RequestInfo.ProviderInvariantName) & "," & _
				" content.last_edit_lname," & _
				" content.last_edit_fname, " & _
				Common.EkFunctions.GetDateRequest("content.last_edit_date", "", m_RequestInfo.ProviderInvariantName) & "," & _
				" content.user_id," & _
				" content.folder_id," & _
				" content.inherit_permissions," & _
				" content.inherit_permissions_from, " & _
				Common.EkFunctions.GetDateRequest("content.go_live", "", m_RequestInfo.ProviderInvariantName) & ", " & _
				Common.EkFunctions.GetDateRequest("content.end_date", "", m_RequestInfo.ProviderInvariantName) & ",content.end_date_action,content.content_type," & _
				" content.published,content.private as private_content, content_folder_tbl.private_content as folder_private_content," & _
				" content.content_teaser" & _
				" FROM content, content_folder_tbl" & _
				" WHERE (content.searchable = 1) "

			' A ContentLanguage of -1 means no language filter.
			If (m_RequestInfo.ContentLanguage <> -1) Then
				sql &= " and (content.content_language = @contentLanguage)"
				SQParams.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
			End If

			' The item must sit in one of the folders and join content_folder_tbl either on its
			' own folder or, when it inherits permissions, on the folder it inherits from. This
			' block is left open with one parenthesis until the publish filter is appended.
			sql &= " AND (((content.folder_id IN (" & FolderString & "))" & _
							" AND (((content.inherit_permissions = 0) AND (content.folder_id = content_folder_tbl.folder_id) )" & _
							" OR ((content.inherit_permissions = 1) AND (content.inherit_permissions_from = content_folder_tbl.folder_id) )) " & _
						SearchTextSQL & ") " ' End of live table select

			If PreviewMode Then
				If PreviewCount Then
					' In preview, any item with a content_edit row in the same language is
					' dropped from the live half and returned by the second select instead,
					' so each item appears once.
					sql += "AND (content.content_id NOT IN (SELECT " & " content_id FROM content_edit WHERE (folder_id IN (" & FolderString & ")) AND (content_edit.content_language = content.content_language))) " 'Close first block and weed out duplicate content rows
				End If
			End If

			' This ")" closes the group opened above. Then only published items, or unpublished
			' ones with status 'P', are kept.
			sql += ") AND ((content.published = 1) OR ((content.published = 0) AND (content.content_status = 'P'))) "

			If PreviewMode Then
				If PreviewCount Then
					' The preview half keeps status, publish flag, folder and permission columns
					' from content and takes title, image, editor, dates and teaser from
					' content_edit. The column order matches the live select so the UNION ALL
					' lines up.
					sql += "UNION ALL SELECT content.content_id," & _
						" content_edit.content_title," & _
						" content.content_status," & _
						" content.searchable," & _
						" content_edit.image," & _
						" content.content_language, " & _
						Common.EkFunctions.GetDateRequest("content.date_created", "", m_RequestInfo.ProviderInvariantName) & "," & _
						" content_edit.last_edit_lname," & _
						" content_edit.last_edit_fname, " & _
						Common.EkFunctions.GetDateRequest("content_edit.last_edit_date", "", m_RequestInfo.ProviderInvariantName) & "," & _
						" content.user_id," & _
						" content.folder_id," & _
						" content.inherit_permissions," & _
						" content.inherit_permissions_from, " & _
						Common.EkFunctions.GetDateRequest("content_edit.go_live", "", m_RequestInfo.ProviderInvariantName) & ", " & _
						Common.EkFunctions.GetDateRequest("content_edit.end_date", "", m_RequestInfo.ProviderInvariantName) & ",content_edit.end_date_action,content.content_type," & _
						" content.published,content.private as private_content, content_folder_tbl.private_content as folder_private_content, content_edit.content_teaser" & _
						" FROM content, content_edit, content_folder_tbl" & _
						" WHERE (content.searchable = 1) "

					' This reuses the @contentLanguage parameter already added for the live half,
					' so no second Add is needed.
					If (m_RequestInfo.ContentLanguage <> -1) Then
						sql &= " and (content.content_language = @contentLanguage)"
					End If

					sql &= " AND (((content.folder_id IN (" & FolderString & "))" & _
									" AND (((content.inherit_permissions = 0) AND (content.folder_id = content_folder_tbl.folder_id) )" & _
									" OR ((content.inherit_permissions = 1) AND (content.inherit_permissions_from = content_folder_tbl.folder_id) )) " & _
								Replace(SearchTextSQL, "content.content_html", "content_edit.content_html") & ") " & _
									"AND ((content.published = 1) OR ((content.published = 0) AND (content.content_status = 'P'))) " & _
									"AND (content.content_id = content_edit.content_id) AND (content.content_language = content_edit.content_language)) " '	Close AND parens for folder and Where
				End If
			End If

			' The direction is kept only if it is ASC or DESC after trimming and upper-casing.
			' Otherwise it is left empty and SQL sorts ascending by default.
			Select Case UCase(Trim(OrderDir))
				Case "ASC", "DESC"
					OrderDir = UCase(Trim(OrderDir))
				Case Else
					OrderDir = ""
			End Select
			sql &= "ORDER BY " & OrderBy & " " & OrderDir & " "
			dr = MyBase.ExecSQLReturnDR(sql, SQParams)
			'** Get all the live records
			While dr.Read()
				TempCol.Add(Convert.ToInt64(dr("content_id")), "ID")
				TempCol.Add(Common.EkFunctions.ReadDbString(dr("content_title")), "Title")
				TempCol.Add(Common.EkFunctions.ReadDbString(dr("content_status")), "Status")
				TempCol.Add(CType(dr("content_language"), Integer), "Language")
				TempCol.Add(Common.EkFunctions.ReadDbString(dr("image")), "Image")
				TempCol.Add(Common.EkFunctions.ReadDbDate(dr("date_created_date")), "DateCreated")
				' The display date is built from the value just added under "DateCreated", so that
				' Add must come first.
				TempCol.Add(Common.EkFunctions.FormatDisplayDate(TempCol("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")
				TempCol.Add(Common.EkFunctions.ReadDbString(dr("last_edit_lname")), "LastEditLName")
				TempCol.Add(Common.EkFunctions.ReadDbString(dr("last_edit_fname")), "LastEditFName")
				TempCol.Add(Common.EkFunctions.ReadDbDate(dr("last_edit_date_date")), "LastEditDate")
				TempCol.Add(Common.EkFunctions.FormatDisplayDate(TempCol("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
				If IsDBNull(dr("user_id")) Then
					' A null user_id is stored as an empty string rather than a number, so
					' consumers of "UserID" may get either type.
					TempCol.Add("", "UserID")
				Else
					TempCol.Add(Convert.ToInt64(dr("user_id")), "UserID")
				End If
				TempCol.Add(Convert.ToInt64(dr("folder_id")), "FolderID")
				TempCol.Add(CType(dr("inherit_permissions"), Integer), "Inherited")
				TempCol.Add(Convert.ToInt64(dr("inherit_permissions_from")), "InheritedFrom")
				TempCol.Add(Common.EkFunctions.GetDateValue(dr("go_live_date")), "GoLive")
				TempCol.Add(Common.EkFunctions.FormatDisplayDate(TempCol("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")
				TempCol.Add(Common.EkFunctions.GetDateValue(dr("end_date_date")), "EndDate")
				If IsDBNull(dr("end_date_action")) Then
					' A null end_date_action defaults to 1.
					TempCol.Add(1L, "EndDateAction")
				Else
					TempCol.Add(CType(dr("end_date_action"), Long), "EndDateAction")
				End If
				TempCol.Add(CType(dr("content_type"), Long), "ContentType")
				TempCol.Add(Common.EkFunctions.FormatDisplayDate(TempCol("EndDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate")
				TempCol.Add(CType(dr("published"), Integer), "Published")
				' When the item inherits permissions (nonzero), its privacy comes from the
				' folder's flag. Otherwise it comes from the item's own flag.
				If TempCol("Inherited") Then
					TempCol.Add(CType(dr("folder_private_content"), Integer), "PrivateContent")
				Else
					TempCol.Add(CType(dr("private_content"), Integer), "PrivateContent")
				End If
				'** lookup template file name
				TemplateFileName = GetTemplateFileFromArray(TemplateInfoList, TempCol("FolderID"))
				' If the template already has a query string, id is appended with "&". For example
				' "page.aspx?x=1" becomes "page.aspx?x=1&id=42", and "page.aspx" becomes
				' "page.aspx?id=42".
				If (TemplateFileName.IndexOf("?") > 0) Then
					delim = "&"
				Else
					delim = "?"
				End If
				TempCol.Add(m_RequestInfo.SitePath & TemplateFileName & delim & "id=" & TempCol("ID"), "TemplateFileName")
				TempCol.Add(Common.EkFunctions.ReadDbString(dr("content_teaser")), "ContentTeaser")

				' Outside preview, an unpublished item with a go-live value is kept only once that
				' time is at or before the current UTC time. All other rows are kept as read.
				If (TempCol("Published") = 0 And Len(TempCol("GoLive")) And Not PreviewMode) Then
					If Common.EkFunctions.ReadDbDate(TempCol("GoLive")) <= Date.UtcNow Then
						LibRecordCOl.Add(TempCol)
					End If
				Else
					LibRecordCOl.Add(TempCol)
				End If

				' A new Collection is needed for each row because the previous one is now held by
				' LibRecordCOl.
				TempCol = New Collection()
			End While
			'*** Load Quicklink info
			If LibRecordCOl.Count > 0 Then
				' Content/folder pairs for all kept rows are collected so that quicklinks and
				' forms come back in one call instead of one call per item.
				ParentCol = New Collection()
				For i = 1 To LibRecordCOl.Count
					TempCol = New Collection()
					TempCol.Add(LibRecordCOl(i)("ID"), "ContentID")
					TempCol.Add(LibRecordCOl(i)("FolderID"), "ParentID")
					ParentCol.Add(TempCol)
				Next
				LibFileNames = GetLibItemByContentAndParentv2_2("quicklinks,forms", ParentCol, True)
			End If

			For i = 1 To LibRecordCOl.Count
				' The lookup key is "ID-FolderID", for example "42-7". Only the first entry's
				' libraryfilename under that key is used.
				QuickLinkKey = CStr(LibRecordCOl(i)("ID")) & "-" & CStr(LibRecordCOl(i)("FolderID"))
				If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(LibFileNames, QuickLinkKey) Then
					Dim mystring As String = LibFileNames(QuickLinkKey)(1)("libraryfilename")
					' Catalog entries keep the library file name as returned. All other types get
					' the site path prepended.
					If (LibRecordCOl(i)("ContentType") <> EkEnumeration.CMSContentType.catalog_entry) Then
						mystring = m_RequestInfo.SitePath & mystring
					End If
					LibRecordCOl(i).Add(mystring, "QuickLink")
				Else
					' Every record gets a "QuickLink" key, empty when no library item exists, so
					' readers can index it without checking.
					LibRecordCOl(i).Add("", "QuickLink")
				End If
			Next
		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			' The reader is closed whether or not the query or the row loop failed. dr is still
			' Nothing if the failure came before the query ran.
			MyBase.CloseReader(dr)
		End Try
		Return LibRecordCOl
	End Function
#End Region   ' FindAllChildContentInfo()

	''' <summary>
	''' Looks up items whose metadata value contains SearchTerm, in the edit tables when Preview is
	''' true and in the live tables otherwise. It returns ContentID, ContentLanguage, ContentTitle
	''' and FolderID per hit, ordered by folder and then title.
	''' </summary>
	Public Function SearchContentMetaData(ByVal SearchTerm As String, ByVal FolderIDs As String, ByVal UserId As Int64, ByVal Preview As Boolean) As Collection
		Dim sqlQuery As String
		Dim rowCol As Collection
		Dim ReturnCol As Collection = New Collection

		Try
			If Preview Then
				'get from edit tables
				sqlQuery = "SELECT content_edit.content_title,content_edit.content_id,content_edit.content_language,content_edit.folder_id "
				sqlQuery &= " FROM content_edit,edit_meta_tbl"
				sqlQuery &= " WHERE (edit_meta_tbl.meta_value LIKE @search_term)"
				sqlQuery &= " AND content_edit.content_id = edit_meta_tbl.content_id  AND content_edit.content_language=edit_meta_tbl.content_language "
				' The folder list is passed as one string parameter and split into ids on the
				' server by SplitId, so the IN list needs no per-id parameters.
				sqlQuery &= " AND (content_edit.folder_id IN (select id from SplitId(@folder_ids, ',')))"
				' A UserId of 0 means no author filter. @user_id is still added below but is only
				' referenced when this clause is present.
				If (0 <> UserId) Then sqlQuery &= " AND content_edit.user_id = @user_id"
				sqlQuery &= " ORDER BY content_edit.folder_id,content_edit.content_title"
			Else
				'get from live tables
				sqlQuery = "SELECT content.content_title,content.content_id,content.content_language,content.folder_id "
				sqlQuery &= " FROM content, content_meta_tbl"
				sqlQuery &= " WHERE (content_meta_tbl.meta_value LIKE @search_term)"
				sqlQuery &= " AND content.content_id = content_meta_tbl.content_id  AND content.content_language=content_meta_tbl.content_language "
				sqlQuery &= " AND (content.folder_id IN (select id from SplitId(@folder_ids, ',')))"
				If (0 <> UserId) Then sqlQuery &= " AND content.user_id = @user_id"
				sqlQuery &= " ORDER BY content.folder_id,content.content_title"
			End If

			' This method opens its own SqlConnection instead of using the base class helpers. The
			' Using blocks dispose the connection, command and reader even when reading throws.
			Using connection As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
				Using command As SqlCommand = New SqlCommand(sqlQuery, connection)
					command.CommandType = CommandType.Text
					' The term is wrapped in % so it can match anywhere in the metadata value.
					command.Parameters.Add("@search_term", SqlDbType.NVarChar).Value = ("%" & SearchTerm & "%")
					command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
					command.Parameters.Add("@folder_ids", SqlDbType.NVarChar).Value = MyBase.GetValididatedLongIntList(FolderIDs)
					connection.Open()

					Using readerObject As SqlDataReader = command.ExecuteReader()
						While readerObject.Read()
							rowCol = New Collection
							rowCol.Add(Convert.ToInt64(readerObject("content_id")), "ContentID")
							rowCol.Add(CLng(readerObject("content_language")), "ContentLanguage")
							rowCol.Add(EkFunctions.ReadDbString(readerObject("content_title")), "ContentTitle")
							rowCol.Add(Convert.ToInt64(readerObject("folder_id")), "FolderID")
							ReturnCol.Add(rowCol)
						End While
					End Using
				End Using
			End Using
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try

		Return ReturnCol
	End Function ' SearchContentMetaData

	Public Function GetInternalTitleSearch(ByVal ContentTitle As String, ByVal SearchType As String, ByVal FolderIDs As String, ByVal UserId As Int64, ByVal Preview As Boolean) As Collection
		' Passes its arguments unchanged to pGetInternalContentSearch with the content type fixed
		' to CMSContentType.Content.
		Return pGetInternalContentSearch(ContentTitle, SearchType, FolderIDs, UserId, Preview, EkEnumeration.CMSContentType.Content)
	End Function

#End Region

End Class
