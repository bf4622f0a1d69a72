' Runs an asset search through the asset management service, then loads the matching content rows
' from the database and turns them into SearchContentItem results. The service hits are stored on
' the request as SearchCacheData, so a later call that already carries SearchResults skips the
' service and reuses them. Each hit ID becomes a numbered SQL parameter in an IN list, optionally
' narrowed by language. The rows read back are kept only if they sit in the target folders, and
' asset rows then get rank, size and file details from the matching hit. Some index-service errors
' are rethrown with extra text and others are swallowed.
#Region "Imports"

Imports Jallavik.Cms.Common
Imports System.Data.SqlClient
Imports System.Text

#End Region

Partial Public Class EkContentRW
	Inherits EkModuleRW

	''' <summary>
	''' oSR is updated in place because fresh service hits are written to oSR.SearchResults. The
	''' function returns Nothing when there are no stored hits and either no service is available or
	''' the service returns Nothing; it also returns Nothing when no database row passes the folder
	''' filter.
	''' </summary>
	Public Function SearchAssetsOnly(ByRef oSR As SearchAssetRequest) As SearchContentItem()
		Dim m_dSQLText As New StringBuilder
		Dim m_arrayContentItem() As SearchContentItem = Nothing
		Dim searchText As String = ""
		Dim searchMDArray() As ASM.AssetConfig.SearchMetaData = Nothing
		Dim assetSrchData As ASM.AssetConfig.AssetSearchRequestData
		Dim retData() As ASM.AssetConfig.SearchData = Nothing
		Dim arrIDs As String = ""
		Dim b As Boolean
		Dim lastDmsIndex As Integer = 0
		Dim newDmsIndex As Integer = 0
		Dim relevance As Double
		Dim cnt As Integer = 0
		Dim candidateContentID As Long = 0
		Dim candidateFolderID As Long = 0
		Dim candidateContentLanguage As Integer = 0
		Dim candidateContentType As Integer = 0
		Try
			Dim assetSvcRef As AssetManagement.AssetManagementService = Nothing
			' The service object is created only when the context is valid; otherwise only results
			' already stored on the request can be used.
			If EkFunctions.IsContextValid Then
				assetSvcRef = New AssetManagement.AssetManagementService
			End If

			assetSrchData = New ASM.AssetConfig.AssetSearchRequestData
			searchText = oSR.SearchText.Trim
			' A lone "%" is treated the same as an empty search string.
			If (searchText = "" Or searchText = "%") Then
				searchText = ""
			End If
			Dim queryType As ASM.AssetConfig.enQueryType
			' The request's AnyWords maps to the service's Wildcard query type. Any value not
			' listed, AllWords and ExactPhrase aside, falls back to AnyWords.
			Select Case oSR.SearchType
				Case EkEnumeration.SearchTypes.AllWords
					queryType = ASM.AssetConfig.enQueryType.AllWords
				Case EkEnumeration.SearchTypes.ExactPhrase
					queryType = ASM.AssetConfig.enQueryType.ExactPhrase
				Case EkEnumeration.SearchTypes.AnyWords
					queryType = ASM.AssetConfig.enQueryType.Wildcard
				Case Else
					queryType = ASM.AssetConfig.enQueryType.AnyWords
			End Select
			pConvertAssetSearchMetaData(oSR.AssetSearchItems, searchMDArray)

			With assetSrchData
				.AssetType = "*"
				.ClientID = GetMyAssetMgtID()
				.Language = oSR.ItemLanguageID
				.QueryType = queryType
				.SearchInstance = ASM.AssetConfig.enSearchInstance.Content
				.SearchMetaDataArray = searchMDArray
				If oSR.OrderByDirection = EkEnumeration.OrderByDirection.Ascending Then
					.SearchOrder = ASM.AssetConfig.enSearchOrder.Ascending
				Else
					.SearchOrder = ASM.AssetConfig.enSearchOrder.Descending
				End If
				.SearchString = searchText
				.SortOrder = ASM.AssetConfig.enSortOrder.Relevance
				' The folder restriction is sent to the service only for workarea searches.
				If oSR.isWorkareaSearch Then
					.FolderID = oSR.FolderID
				End If
				' The start record comes from the request's DMS page index, so repeated calls can
				' page through the service results.
				.RecordToStart = oSR.DMSLastPageIndex
			End With

			' Get list of AMS assets
			If oSR.SearchResults Is Nothing AndAlso assetSvcRef IsNot Nothing Then
				retData = assetSvcRef.Search(assetSrchData)
				If Not (IsNothing(retData)) Then
					' Put the search data in the cache format so it's consistent with the cached data
					Dim [let] As Integer = retData.Length - 1
					Dim searchResults([let]) As SearchCacheData
					For ctr As Integer = 0 To [let]
						searchResults(ctr) = New SearchCacheData()
						searchResults(ctr).ID = retData(ctr).ID
						searchResults(ctr).Rank = retData(ctr).Rank
						searchResults(ctr).Size = retData(ctr).Size
					Next

					oSR.SearchResults = searchResults
					cnt = oSR.SearchResults.Length
				Else
					Return Nothing
				End If
			End If
			If oSR.SearchResults Is Nothing Then
				Return Nothing
			End If
			cnt = oSR.SearchResults.Length

			' With 3 hits this builds "@asset_id0,@asset_id1,@asset_id2". The values are bound
			' later with the same index, so both loops must walk SearchResults in the same order.
			If (oSR.SearchResults IsNot Nothing AndAlso oSR.SearchResults.Length > 0) Then
				Dim dataTable As New StringBuilder
				Dim firstRecord As Boolean = True
				For i As Integer = 0 To oSR.SearchResults.Length - 1
					If (firstRecord) Then
						firstRecord = False
					Else
						dataTable.Append(",")
					End If
					dataTable.Append("@asset_id" & i)
				Next

				arrIDs = dataTable.ToString()
			End If
			' TargetFolderDescriptionList must not be Nothing. Each comma-separated description is
			' resolved to folder IDs under oSR.FolderID, and the IDs are gathered into a hashtable
			' used as a set, so an ID is added only once.
			Dim needFilterByFolders As Boolean = oSR.TargetFolderDescriptionList.Length > 0
			Dim hFolders As New Hashtable
			If needFilterByFolders Then
				Dim folders() As String = Split(oSR.TargetFolderDescriptionList, ",")
				Dim FolderID As Long
				Dim fldr As String
				needFilterByFolders = (folders.GetLength(0) > 0)
				If needFilterByFolders Then
					For Each fldr In folders
						Dim cFolder As Collection = GetAllSubFolderIdsCol(oSR.FolderID, fldr)
						For Each FolderID In cFolder
							If Not hFolders.Contains(FolderID) Then
								hFolders.Add(FolderID, True)
							End If
						Next
					Next
				End If
			End If
			' With no hits the clause becomes IN (NULL), which matches no row, so the result stays
			' Nothing.
			If arrIDs = "" Then
				arrIDs = "NULL"
			End If
			m_dSQLText.Append("SELECT asset_id, content_id, content_type, content_title, content_language, content_text, ")
			m_dSQLText.Append("last_edit_date, last_edit_fname, last_edit_lname, content_status, asset_id, content_teaser, ")
			m_dSQLText.Append("go_live, end_date, private_content, asset_version, folder_id ")
			m_dSQLText.Append("FROM content WHERE asset_id is not null and ( asset_id IN (" & arrIDs & "))")
			'optional Language Parameter
			If (oSR.ItemLanguageID <> -1) Then
				m_dSQLText.Append(" AND content_language= @content_language")
			ElseIf (m_RequestInfo.ContentLanguage <> -1) Then
				m_dSQLText.Append(" AND content_language= @content_language")
			End If

			Using con As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
				Using cmd As SqlCommand = New SqlCommand(m_dSQLText.ToString(), con)
					cmd.CommandType = CommandType.Text
					'Adds the parameters to the command object
					If oSR.SearchResults IsNot Nothing Then
						For p As Integer = 0 To oSR.SearchResults.Length - 1
							' A hit with a null ID is bound as an empty string so that every
							' placeholder still has a value.
							cmd.Parameters.Add("@asset_id" & p, SqlDbType.NVarChar).Value = If(oSR.SearchResults(p).ID, "")
						Next
					End If

					If (oSR.ItemLanguageID <> -1) Then
						cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = oSR.ItemLanguageID

					ElseIf (m_RequestInfo.ContentLanguage <> -1) Then
						'adds the parameter to the command object
						cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

					End If

					'open connection
					con.Open()

					Using rdr As SqlDataReader = cmd.ExecuteReader()
						While (rdr.Read())
							' When folder filtering is on, rows whose folder is not in the
							' collected set are skipped, and newDmsIndex does not advance for
							' them.
							candidateFolderID = Convert.ToInt64(rdr("folder_id"))
							If (needFilterByFolders) Then
								b = hFolders.Contains(candidateFolderID)
							Else
								b = True
							End If
							If b Then
								' The result array grows by one slot for each kept row.
								ReDim Preserve m_arrayContentItem(newDmsIndex)
								candidateContentType = CType(rdr("content_type"), Integer)

								Dim contentText As String = CType(rdr("content_text"), String)
								m_arrayContentItem(newDmsIndex) = New SearchContentItem()
								candidateContentID = CType(rdr("content_id"), Long)
								candidateContentLanguage = Convert.ToInt32(rdr("content_language"))

								m_arrayContentItem(newDmsIndex).ID = candidateContentID
								m_arrayContentItem(newDmsIndex).ContentText = contentText
								m_arrayContentItem(newDmsIndex).DisplayDateModified = EkFunctions.ConvertDateTimeUtcToClient(Convert.ToDateTime(rdr("last_edit_date")), m_RequestInfo.UserTimeZone).ToString("g")
								m_arrayContentItem(newDmsIndex).FolderID = candidateFolderID
								m_arrayContentItem(newDmsIndex).LanguageID = candidateContentLanguage
								m_arrayContentItem(newDmsIndex).LastEditorFname = Convert.ToString(rdr("last_edit_fname"))
								m_arrayContentItem(newDmsIndex).LastEditorLname = Convert.ToString(rdr("last_edit_lname"))
								m_arrayContentItem(newDmsIndex).ContentType = candidateContentType
								' Asset content types are reported as the generic Assets type. An
								' image gets a quick link that opens showcontent.aspx in a popup
								' window, and any other asset gets a DownloadAsset.aspx link.
								If (EkConstants.IsAssetContentType(candidateContentType, True)) Then
									m_arrayContentItem(newDmsIndex).ContentType = EkEnumeration.CMSContentType.Assets
									m_arrayContentItem(newDmsIndex).AssetInfo = New AssetData()
									m_arrayContentItem(newDmsIndex).AssetInfo.Id = Convert.ToString(rdr("asset_id"))
									If (EkFunctions.IsImage(System.IO.Path.GetExtension(m_arrayContentItem(newDmsIndex).AssetInfo.FileName))) Then
										m_arrayContentItem(newDmsIndex).QuickLink = "javascript:void window.open('" & _
																								m_RequestInfo.ApplicationPath & "showcontent.aspx?id=" & _
																								candidateContentID & "&LangType=" & _
																								candidateContentLanguage & _
																								"','showcontent','toolbar=0,location=0,directories=0,status=0,menubar=0,scrollbars=1,resizable=1,width=700,height=600')"
									Else
										m_arrayContentItem(newDmsIndex).QuickLink = m_RequestInfo.ApplicationPath & "DownloadAsset.aspx?id=" & candidateContentID
									End If
								End If
								m_arrayContentItem(newDmsIndex).Teaser = Convert.ToString(rdr("content_teaser"))
								m_arrayContentItem(newDmsIndex).Title = Convert.ToString(rdr("content_title"))
								m_arrayContentItem(newDmsIndex).ItemStatus = Convert.ToString(rdr("content_status"))
								m_arrayContentItem(newDmsIndex).GoLiveDate = EkFunctions.FormatDBDate(Convert.ToString(rdr("go_live")))
								m_arrayContentItem(newDmsIndex).EndDate = EkFunctions.FormatDBDate(Convert.ToString(rdr("end_date")))
								m_arrayContentItem(newDmsIndex).PrivateContent = Convert.ToBoolean(rdr("private_content"))
								If (IsDBNull(rdr("asset_version"))) Then
									m_arrayContentItem(newDmsIndex).AssetVersion = ""
								Else
									m_arrayContentItem(newDmsIndex).AssetVersion = CType(rdr("asset_version"), String)
								End If

								' Failures while adding the service details are caught and
								' ignored, so the row is still kept with the fields already set.
								Dim i As Integer = 0
								Try
									If (EkConstants.IsAssetContentType(candidateContentType, True)) Then
										If (oSR.SearchResults IsNot Nothing AndAlso oSR.SearchResults.Length > 0) Then
											Dim assetId As String = CType(rdr("asset_id"), String)
											For i = 0 To oSR.SearchResults.Length - 1
												' Asset IDs are compared without regard to case.
												' Each matching hit overwrites the rank, size and
												' file details set by an earlier match.
												If (oSR.SearchResults(i).ID IsNot Nothing AndAlso oSR.SearchResults(i).ID.ToLowerInvariant = assetId.ToLowerInvariant) Then
													Dim data As SearchCacheData = oSR.SearchResults(i)
													' A rank of 875 becomes 0.875, which "p01" formats
													' as a percentage with one decimal, about 87.5 %
													' depending on culture. "n00" writes the size as a
													' whole number with group separators.
													relevance = data.Rank / 1000.0
													m_arrayContentItem(newDmsIndex).Rank = relevance.ToString("p01")
													m_arrayContentItem(newDmsIndex).Size = data.Size.ToString("n00")
													m_arrayContentItem(newDmsIndex).AssetVersion = CStr(rdr("asset_version"))
													' File information is looked up by the asset version
													' just read, using a new service instance for each
													' match.
													Dim info As ASM.AssetConfig.AssetFileInformation = (New AssetManagement.AssetManagementService()).GetFileInformation(m_arrayContentItem(newDmsIndex).AssetVersion)
													m_arrayContentItem(newDmsIndex).AssetInfo.ImageUrl = info.ImageUrl
													m_arrayContentItem(newDmsIndex).AssetInfo.Icon = info.ImageUrl
													m_arrayContentItem(newDmsIndex).AssetInfo.MimeType = info.MimeType
													If (i > lastDmsIndex) Then
														lastDmsIndex = i
													End If

													data = Nothing
												End If
											Next
										End If

									End If
								Catch ex As Exception
								End Try
								' The index advances only for kept rows, so it always equals the
								' number of items stored.
								newDmsIndex = (newDmsIndex + 1)
							End If
						End While
					End Using
				End Using
			End Using
		Catch ex As Exception
			' A "service is not running" message is rethrown with a notice that index services are
			' not started. The ignored-words and "one or more errors occurred" messages are
			' swallowed, so the function returns whatever items were built before the error. Any
			' other message is rethrown.
			If (ex.Message.ToLowerInvariant.ToString.IndexOf("service is not running") > -1) Then
				Throw New Exception(ex.Message & "<br/> --- <b>INDEX SERVICES IS NOT STARTED.</b><br/><br/>")
			ElseIf (ex.Message.ToLowerInvariant.IndexOf("the query contained only ignored words") = -1 _
				And ex.Message.ToLowerInvariant.IndexOf("one or more errors occurred") = -1) Then
				Throw ex
			End If
		End Try
		' The result is Nothing when no row was kept.
		Return (m_arrayContentItem)
	End Function

End Class
