' Reads the menu items of all menus under one ancestor menu, in the request's content language,
' and returns them as a Collection of per-item Collections keyed by name. A single SQL query joins
' each item to its live and edit-state content, library rows, folder domains and URL alias, and
' the rows come back in order_loc order. Each reader row is either skipped or turned into one
' keyed Collection, with a ContentType picked from the item, content and library types.
' PreviewMode switches title, status, type and dates to edit-state values and keeps unpublished
' items, and PrivateExists is set ByRef when any returned row is private.
Imports Jallavik.Cms.Common
Imports System.Data.SqlClient

Partial Public Class EkContentRW
	Inherits EkModuleRW

	'This function returns recordcollection of data from menu_tbl 
	Public Overloads Function GetAllMenuDataForAncestor(ByVal MenuID As Object, ByVal LangID As Object, ByVal PreviewMode As Boolean, ByRef PrivateExists As Boolean) As Object
		Dim strSQL As String = ""
		' MenuInfoRecordCollection holds the keyed values of the current row only;
		' SiteInfoRecordCollection is the unkeyed list of those row collections that the function
		' returns.
		Dim MenuInfoRecordCollection, SiteInfoRecordCollection As New Collection
		Dim GoLive, EndDate As Object
		' Holds the current row's menu item type; it is used for the publish filter, stored as
		' ItemType and checked again when choosing LibItemFileName.
		Dim i As Integer = 0
		Dim content_type As Integer = 0
		Dim qAlias As String = ""
		Dim fileName As String = ""

		Try
			' Columns from menu_tbl and menu_to_item_tbl get an mti_ alias and content columns a
			' con_ alias; content and content_edit are both selected so the loop can choose
			' between live and edit-state values per row.
			strSQL &= " SELECT menu_tbl.ancestor_id as mti_ancestor_id, "
			strSQL &= " menu_tbl.content_language as con_content_language,"
			strSQL &= " menu_tbl.parent_id as mti_parent_id,"
			strSQL &= " menu_tbl.template_link as mti_menu_template,"
			strSQL &= " menu_to_item_tbl.content_language as mti_content_language,"
			strSQL &= " menu_to_item_tbl.mnu_id as mti_mnu_id,"
			strSQL &= " menu_to_item_tbl.item_id as mti_item_id,"
			strSQL &= " menu_to_item_tbl.item_type as mti_item_type,"
			strSQL &= " menu_to_item_tbl.item_title as mti_item_title,"
			strSQL &= " menu_to_item_tbl.item_image as mti_item_image,"
			strSQL &= " menu_to_item_tbl.item_image_override as mti_item_image_override,"
			strSQL &= " menu_to_item_tbl.item_link as mti_item_link,"
			strSQL &= " menu_to_item_tbl.item_target as mti_item_target,"
			strSQL &= " menu_to_item_tbl.order_loc as mti_order_loc,"
			strSQL &= " menu_to_item_tbl.item_description as mti_item_description,"
			strSQL &= " menu_to_item_tbl.id as mti_id,"
			strSQL &= " menu_to_item_tbl.link_type as mti_link_type,"
			strSQL &= " content.content_title as con_content_title,"
			strSQL &= " content_edit.content_title as con_edit_content_title,"
			' The private column combines content.private with the isprivatecontent database
			' function, called on the library's content id and the menu language through
			' m_strNullFunction; the loop reads it for ContentIsPrivate and PrivateExists.
			strSQL &= m_strNullFunction & "(content.private," & m_strFunctionPrefix & "isprivatecontent(library.content_id,menu_tbl.content_language)) as private,content.content_type as con_content_type,"
			strSQL &= " content_edit.content_type as con_edit_content_type,"
			strSQL &= " content.content_status as con_content_status,"
			strSQL &= " content_edit.content_status as con_edit_content_status,"
			strSQL &= " content.private as private_content,"
			strSQL &= " content.published as con_published,content.go_live,content_edit.go_live as con_edit_go_live,content.end_date,content_edit.end_date as con_edit_end_date,"
			strSQL &= " content.end_date_action as con_content_end_date_action,"

			strSQL &= " library_1.lib_title as lib_lib_title,"
			strSQL &= " library_1.filename as lib_filename, library.filename as lib_filename2, "
			strSQL &= "library.content_id as lib_to_content_id,"
			strSQL &= "library.libtype_id as lib_to_lib_type"

			strSQL &= "," & m_strNullFunction & "(content_folder_tbl.staginghost_domain_name,' ') staginghost_domain_name," & m_strNullFunction & "(content_folder_tbl.productionhost_domain_name,' ') productionhost_domain_name"
			strSQL &= ",url_alias_tbl.alias_pagename as alias_pagename"
			strSQL &= " FROM menu_tbl "
			' The WHERE clause tests menu_tbl columns, so only items whose menu row matches on
			' language and menu id are returned.
			strSQL &= " RIGHT JOIN menu_to_item_tbl ON ((menu_tbl.content_language = menu_to_item_tbl.content_language) AND (menu_tbl.mnu_id = menu_to_item_tbl.mnu_id)) "
			' library is joined on the item id as a library id, feeding lib_filename2,
			' lib_to_content_id and lib_to_lib_type; library_1 (joined below by content id, type
			' and language) is the content's own library row.
			strSQL &= " LEFT JOIN library ON  menu_to_item_tbl.item_id = library.lib_id "

			strSQL &= " LEFT JOIN content ON ((menu_to_item_tbl.content_language = content.content_language) AND (menu_to_item_tbl.item_id = content.content_id))"
			strSQL &= " LEFT JOIN content_edit ON ((menu_to_item_tbl.content_language = content_edit.content_language) AND (menu_to_item_tbl.item_id = content_edit.content_id))"
			strSQL &= " LEFT JOIN content_folder_tbl on (content_folder_tbl.folder_id = content.folder_id) LEFT JOIN library library_1 ON (content.content_language = library_1.content_language) AND (content.content_id = library_1.content_id and content.content_type= library_1.content_type)"
			' The alias row must match the content's alias id, the item id and the item language;
			' without a match alias_pagename comes back null.
			strSQL &= " LEFT JOIN url_alias_tbl on (content.alias_id=url_alias_tbl.alias_id and menu_to_item_tbl.item_id=url_alias_tbl.content_id and menu_to_item_tbl.content_language=url_alias_tbl.content_language)"
			' Both values are bound as parameters, and the same language value filters the menu
			' row and the item row.
			strSQL = strSQL & " Where (menu_tbl.ancestor_id= @ancestor_id) And (menu_tbl.content_language= @content_language) And (menu_to_item_tbl.content_language= @content_language)"
			strSQL = strSQL & " ORDER BY menu_to_item_tbl.order_loc"


			Using con As New SqlConnection(m_RequestInfo.ConnectionString)
				Using cmd As New SqlCommand(strSQL, con)
					cmd.CommandType = CommandType.Text
					cmd.Parameters.Add("@ancestor_id", SqlDbType.BigInt).Value = MenuID
					' The language comes from m_RequestInfo.ContentLanguage, not from a method
					' argument.
					cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

					con.Open() 'open connection
					' The Using blocks close the reader, command and connection when the loop ends
					' or an exception leaves it.
					Using dr As SqlDataReader = cmd.ExecuteReader()
						While dr.Read()
							Dim libtype = 0
							' content_type is reset and libtype is declared inside the loop, so
							' each row starts at 0; a row with no library type never enters the
							' embedded-file check further down.
							content_type = 0
							i = EkFunctions.ReadDbWholeNumber(dr("mti_item_type"))
							' Outside preview, rows with item type 1, 8 or 9 are skipped when
							' con_published is non-null and 0; a null con_published still lets the
							' row through. Example: item type 1, con_published 0 is skipped when
							' PreviewMode is False and kept when it is True.
							If (i = 1 Or i = 8 Or i = 9) AndAlso ((Not dr.IsDBNull(dr.GetOrdinal("con_published"))) And EkFunctions.ReadDbWholeNumber(dr("con_published")) = 0) And (Not PreviewMode) Then
								Continue While
							End If

							' A keyed Collection.Add fails on a duplicate key, so each key is
							' added once per row; later changes go through Remove followed by Add.
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_mnu_id")), "MenuID")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("mti_content_language")), "ItemLanguage")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_parent_id")), "MenuParentID")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_menu_template")), "MenuTemplate")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbLongNumber(dr("mti_item_id")), "ItemID")
							MenuInfoRecordCollection.Add(i, "ItemType")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_item_title")), "ItemTitle")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_item_image")), "ItemImage")

							' ImageOverride is True only for a non-null value of exactly 1; null,
							' 0 or 2 all give False.
							If Not IsDBNull(dr("mti_item_image_override")) Then
								If EkFunctions.ReadDbWholeNumber(dr("mti_item_image_override")) = 1 Then
									MenuInfoRecordCollection.Add(True, "ImageOverride")
								Else
									MenuInfoRecordCollection.Add(False, "ImageOverride")
								End If
							Else
								MenuInfoRecordCollection.Add(False, "ImageOverride")
							End If

							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_item_link")), "ItemLink")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_item_target")), "ItemTarget")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("mti_content_language")), "ContentLanguage")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("mti_order_loc")), "OrderLoc")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("mti_item_description")), "ItemDescription")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbLongNumber(dr("mti_id")), "id")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("mti_link_type")), "LinkType")


							' Edit-state title, status and type are used only in preview and only
							' when the edit title is non-empty. The same test is repeated for the
							' start and end dates, so all of them come from the same table.
							If (EkFunctions.ReadDbString(dr("con_edit_content_title")).Length > 0) And (PreviewMode = True) Then
								MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("con_edit_content_title")), "ContentTitle")
								MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("con_edit_content_status")), "ContentStatus")
								content_type = EkFunctions.ReadDbWholeNumber(dr("con_edit_content_type"))
							Else
								MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("con_content_title")), "ContentTitle")
								MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("con_content_status")), "ContentStatus")
								content_type = EkFunctions.ReadDbWholeNumber(dr("con_content_type"))
							End If
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("private")), "ContentIsPrivate")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("con_published")), "ContentPublished")
							' Any private row sets PrivateExists to True; it is never set to False
							' here, so the caller's starting value remains when no row is private.
							If Convert.ToBoolean(EkFunctions.ReadDbWholeNumber(dr("private"))) Then
								PrivateExists = True
							End If
							' With a non-zero library type, libtype 3 plus content type 0 becomes
							' 7. A content type from 100 to 2099 other than 104 becomes 8 when
							' lib_to_content_id is non-null, or is stored as 7 for libtype 1 or 2.
							' Any other type is stored unchanged. Example: content type 1500,
							' libtype 4 and a lib_to_content_id of 12 give 8.
							If (Not IsDBNull(dr("lib_to_lib_type")) AndAlso dr("lib_to_lib_type") <> 0) Then
								libtype = EkFunctions.ReadDbWholeNumber(dr("lib_to_lib_type"))
								If libtype = 3 And content_type = 0 Then
									content_type = 7
								End If
								If content_type <> 104 AndAlso ((content_type >= 100 AndAlso content_type <= 1099 _
									   OrElse (content_type >= 1100 AndAlso content_type <= 2099))) Then
									If Not ((libtype = 1) OrElse (libtype = 2)) Then
										If Not IsDBNull(dr("lib_to_content_id")) Then
											content_type = 8
										End If
										MenuInfoRecordCollection.Add(content_type, "ContentType")
									Else 'MEDIA FILES (Images , Files)
										MenuInfoRecordCollection.Add(CType(7, EkEnumeration.CMSContentType), "ContentType")
									End If
								Else
									MenuInfoRecordCollection.Add(content_type, "ContentType")
								End If
							Else
								' Without a library type, 100 to 2099 other than 104 maps to 8,
								' 104 maps to 1, and everything else maps to 7. This includes 0,
								' which is what a row with no content row gets.
								If content_type <> 104 AndAlso ((content_type >= 100 AndAlso content_type <= 1099 _
									   OrElse (content_type >= 1100 AndAlso content_type <= 2099))) Then
									MenuInfoRecordCollection.Add(CType(8, EkEnumeration.CMSContentType), "ContentType")
								ElseIf content_type = 104 Then
									MenuInfoRecordCollection.Add(CType(1, EkEnumeration.CMSContentType), "ContentType")
								Else
									MenuInfoRecordCollection.Add(CType(7, EkEnumeration.CMSContentType), "ContentType")
								End If
							End If

							If (EkFunctions.ReadDbString(dr("con_edit_content_title")).Length > 0) And (PreviewMode = True) Then
								GoLive = EkFunctions.FormatDBDate(dr("con_edit_go_live"))
							Else
								GoLive = EkFunctions.FormatDBDate(dr("go_live"))
							End If
							' ContentStartDate holds either a date from ReadDbDate or an empty
							' string when FormatDBDate returned an empty value; ContentEndDate
							' below follows the same rule.
							If (GoLive <> "") Then
								MenuInfoRecordCollection.Add(EkFunctions.ReadDbDate(GoLive), "ContentStartDate")
							Else
								MenuInfoRecordCollection.Add("", "ContentStartDate")
							End If

							If (EkFunctions.ReadDbString(dr("con_edit_content_title")).Length > 0) And (PreviewMode = True) Then
								EndDate = EkFunctions.FormatDBDate(dr("con_edit_end_date"))
							Else
								EndDate = EkFunctions.FormatDBDate(dr("end_date"))
							End If
							If (EndDate <> "") Then
								MenuInfoRecordCollection.Add(EkFunctions.ReadDbDate(EndDate), "ContentEndDate")
							Else
								MenuInfoRecordCollection.Add("", "ContentEndDate")
							End If
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("con_content_end_date_action")), "ContentEndDateAction")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbWholeNumber(dr("con_content_language")), "ContentLang")
							' AliasLink is always stored. QuickLink takes the alias only when the
							' redirector is on and the alias is non-empty, and otherwise takes the
							' content's library_1 file name.
							qAlias = EkFunctions.ReadDbString(dr("alias_pagename"))
							MenuInfoRecordCollection.Add(qAlias, "AliasLink")

							If m_RequestInfo.RedirectorOn AndAlso qAlias <> "" Then
								MenuInfoRecordCollection.Add(qAlias, "QuickLink")
							Else
								MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("lib_filename")), "QuickLink")
							End If

							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("lib_lib_title")), "LibItemTitle")

							' LibItemFileName prefers the content's library_1 file name and falls
							' back to the item's own library file name when that is empty; for
							' item type 2 it always takes the item's own file name.
							fileName = EkFunctions.ReadDbString(dr("lib_filename"))
							If fileName = "" Or i = 2 Then
								fileName = EkFunctions.ReadDbString(dr("lib_filename2"))
							End If
							MenuInfoRecordCollection.Add(fileName, "LibItemFileName")

							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("staginghost_domain_name")), "StagingDomain")
							MenuInfoRecordCollection.Add(EkFunctions.ReadDbString(dr("productionhost_domain_name")), "ProductionDomain")

							' For libtype 4 the file counts as embedded when its name has a dot
							' and the part before the first dot contains javascript:void window,
							' in any case. For libtype 1 it is judged by the GUID shape of the
							' file name.
							If libtype = 4 Or libtype = 1 Then
								Dim isEmbedded As Boolean = False
								Dim fileItems As String()
								Dim fileValue As Integer

								If libtype = 4 Then
									fileItems = MenuInfoRecordCollection("LibItemFileName").ToString.Split(".")
									If fileItems.Length > 1 AndAlso fileItems(0).ToLowerInvariant.IndexOf("javascript:void window") > -1 Then
										isEmbedded = True
									End If
								ElseIf libtype = 1 Then
									' Takes the text after the last slash, or the whole name when
									' there is none, because LastIndexOf returns -1. Example:
									' /uploads/abc.png has length 16 and last slash at 8, so
									' Substring(9, 7) gives abc.png.
									fileValue = MenuInfoRecordCollection("LibItemFileName").ToString.Length
									Dim lastSepIndex As Integer = MenuInfoRecordCollection("LibItemFileName").ToString.LastIndexOf("/")
									Dim dateDir As String = MenuInfoRecordCollection("LibItemFileName").ToString.Substring(lastSepIndex + 1, fileValue - lastSepIndex - 1)
									fileItems = dateDir.Split(".")
									If fileItems.Length > 1 Then
										' Every one of the 32 lowercased characters must be a
										' digit or a to f; one other character clears the flag.
										If fileItems(0).ToString.Length = 32 Then
											'check for 32 byte, all hexadecimal GUId (files that don't use date based folder structure)
											fileItems(0) = fileItems(0).ToLowerInvariant
											isEmbedded = True
											For j As Integer = 0 To 31
												' check that every character is useful in determining the value of a hexadecimal number
												Dim hexChar As String = fileItems(0).Substring(j, 1)
												If Not (EkFunctions.IsNumeric(hexChar) Or hexChar = "a" Or hexChar = "b" Or hexChar = "c" Or hexChar = "d" Or hexChar = "e" Or hexChar = "f") Then
													' Invalid character found; therefore hexadecimal check is false
													isEmbedded = False
												End If
											Next
										ElseIf fileItems(0).ToString.Length = 36 Then
											'check for 36 byte, Guid with 4 dashes (files that use date based folder structure)
											fileItems = fileItems(0).Split("-")
											' The 36-character form counts as embedded when
											' splitting on dashes gives five parts and parts 0, 2
											' and 4 have lengths 8, 4 and 12. Example: an
											' 8-4-4-4-12 dashed name passes.
											If fileItems.Length = 5 AndAlso fileItems(0).ToString.Length = 8 _
													   And fileItems(2).ToString.Length = 4 And fileItems(4).ToString.Length = 12 Then
												isEmbedded = True
											End If
										End If
									End If
								End If

								If isEmbedded Then ' we need to make sure that if we dealing with an image or file that we
									' check it's name so that we can determine if it's embedded content.
									If EkFunctions.DoesKeyExist(MenuInfoRecordCollection, "ContentType") Then
										MenuInfoRecordCollection.Remove("ContentType")
										MenuInfoRecordCollection.Add(CType(8, EkEnumeration.CMSContentType), "ContentType")
									End If
									If EkFunctions.DoesKeyExist(MenuInfoRecordCollection, "QuickLink") AndAlso MenuInfoRecordCollection("QuickLink") = "" Then
										MenuInfoRecordCollection.Remove("QuickLink")
										MenuInfoRecordCollection.Add(MenuInfoRecordCollection("LibItemFileName"), "QuickLink")
									End If
								End If
							End If

							' The row collection is stored without a key and a new one is created,
							' so the next row cannot change a stored row or collide with its keys.
							SiteInfoRecordCollection.Add(MenuInfoRecordCollection)
							MenuInfoRecordCollection = New Collection
						End While
					End Using 'dr
				End Using 'cmd
			End Using 'Con
		Catch ex As Exception
			' Any exception from building, running or reading the query is passed to
			' EkException.ThrowException.
			EkException.ThrowException(ex)
		End Try
		' The result is empty when no row matches or every row was skipped by the publish filter.
		Return SiteInfoRecordCollection

	End Function

End Class
