#Region "Imports"
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Organization
#End Region

Partial Public Class EkContent
	Implements DataIO.IPermission

#Region "Module Level"

#End Region

#Region "EkContent: RSS"

	''' <summary>
	''' Builds an RSS 2.0 document as one string from a ready array of content items. The feed link
	''' is the server name plus Url, with UrlParam added after "?" when it is non-empty; for
	''' example, Url "/feed.aspx" and UrlParam "a=1" give ".../feed.aspx?a=1". Title and description
	''' stay empty. A null or empty array produces a channel with no items.
	''' </summary>
	Public Function GenerateRssForContents(ByVal data As ContentBase(), ByVal Url As String, ByVal ServerName As String, ByVal UrlParam As String) As String

		Dim sb As New System.Text.StringBuilder
		' The scheme is fixed to http here, whereas GetRssSummary asks
		' EkFunctions.TellaraGetHttpType for it.
		ServerName = "http://" & ServerName
		Dim FullUrl As String = ServerName & Url
		If (UrlParam.Length > 0) Then
			FullUrl &= ("?" & UrlParam)
		End If
		Try
			sb.Append("<?xml version=""1.0"" ?> ")
			sb.Append("<rss xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" version=""2.0"">")
			sb.Append("<channel>")
			sb.Append("<title></title>")
			sb.Append("<link>" & pEscapeChar(FullUrl) & "</link>")
			sb.Append("<description></description>")

			' Build News Items
			If Not (data Is Nothing) Then
				If (data.Length > 0) Then
					' Items are written in array order, one <item> per element.
					For i = 0 To data.Length - 1
						sb.Append("<item>")
						' Title
						sb.Append("<title>" & pEscapeChar(System.Web.HttpUtility.HtmlDecode(data(i).Title)) & "</title>")
						' Link
						If Jallavik.Cms.Common.EkConstants.IsAssetContentType(data(i).ContentType) And data(i).ContentType <> 104 Then
							' Asset items other than type 104 link through GetViewUrl using the
							' asset id, not through their quick link.
							sb.Append("<link>" & pEscapeChar(GetViewUrl(data(i).ContentType, data(i).AssetInfo.Id)) & "</link>")
						Else
							sb.Append("<link>" & ServerName & pEscapeChar(data(i).QuickLink) & "</link>")
						End If
						' Description
						sb.Append("<description>" & Environment.NewLine & pEscapeChar(pResolveFullPaths(ServerName, data(i).Teaser)) & Environment.NewLine & "</description>")
						' Author
						sb.Append("<author>" & pEscapeChar(data(i).LastEditorFname) & " " & pEscapeChar(data(i).LastEditorLname) & "</author>")
						' PubDate
						sb.Append("<pubDate>" & EkFunctions.BuildDateRFC822(data(i).DateModified) & "</pubDate>")
						sb.Append("</item>")
					Next i
				End If
			End If

			' close Channel
			sb.Append("</channel>")
			' close RSS
			sb.Append("</rss>")
		Catch ex As Exception
			' Clearing the builder drops any partial feed, so the caller receives only the error
			' feed and not a truncated document followed by it.
			sb.Length = 0
			sb.Append("<?xml version=""1.0"" ?> ")
			sb.Append("<rss xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" version=""2.0"">")
			sb.Append("<channel>")
			sb.Append("<title>" & "Error Occured" & "</title>")
			sb.Append("<link>" & pEscapeChar(FullUrl) & "</link>")
			' The exception message becomes the channel description of the error feed.
			sb.Append("<description>" & pEscapeChar(ex.Message) & "</description>")
			sb.Append("</channel>")
			sb.Append("</rss>")
		End Try
		Return sb.ToString
	End Function

	''' <summary>
	''' Loads the requested content list and hands it unchanged to GenerateRssForContents, so both
	''' the link rules and the error feed come from that method.
	''' </summary>
	Public Function GetRssForContentList(ByVal req As ContentRequest, ByVal Url As String, ByVal ServerName As String, ByVal UrlParam As String) As String
		Dim data As ContentBase()
		data = LoadContentListByIds(req, "")

		Return (GenerateRssForContents(data, Url, ServerName, UrlParam))

	End Function


	''' <summary>
	''' Builds an RSS feed for one folder. The folder can be given as a numeric id or a name, which
	''' is resolved through GetFolderID. The folder's name and description fill the channel, and
	''' LoadTeasers supplies the items.
	''' </summary>
	Public Function GetRssSummary(ByVal RssRequestData As RssRequest) As String
		Dim FolderName As String = ""
		Dim ServerName As String = ""
		Dim Restrict As Long = 0
		Dim ResultXML As String = ""
		Dim ErrString As String = ""
		Dim FullUrl As String = ""
		Dim cCollection As Collection = Nothing
		Dim data As ContentBase() = Nothing
		Dim NextObj As ContentBase
		Try
			ErrString = ""
			' The scheme comes from EkFunctions.TellaraGetHttpType for the current request rather
			' than being fixed to http.
			ServerName = EkFunctions.TellaraGetHttpType(m_RequestInfo) & RssRequestData.ServerName
			FullUrl = ServerName & RssRequestData.Url
			If Len(RssRequestData.UrlParameters) Then
				FullUrl &= "?" & RssRequestData.UrlParameters
			End If
			ResultXML = "<?xml version=""1.0"" ?> "
			ResultXML &= "<rss xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" version=""2.0"">"
			ResultXML &= "<channel>"
			FolderName = RssRequestData.Folder
			' A numeric folder value is used directly as the id; anything else is looked up by
			' name.
			If (EkFunctions.IsNumeric(FolderName)) Then
				Restrict = FolderName
			Else
				Restrict = GetFolderID(FolderName)
			End If
			If (ErrString.Length > 0) Then
				Throw (New Exception(ErrString))
			End If
			' A folder id of -1 skips the folder lookup, and the result is an empty channel with
			' no title.
			If Restrict <> -1 Then
				cCollection = (New EkContentRW(m_RequestInfo)).GetFolderInfov2_0(Restrict, True, False, False)
				If cCollection.Count <> 0 Then
					' Underscores in the folder name become spaces in the title, e.g.
					' "Press_Releases" gives "Press Releases".
					ResultXML &= "<title>" & pEscapeChar(Replace(cCollection("FolderName"), "_", " ")) & "</title>"
					ResultXML &= "<link>" & pEscapeChar(FullUrl) & "</link>"
					ResultXML &= "<description>" & pEscapeChar(cCollection("FolderDescription")) & "</description>"
					data = LoadTeasers(RssRequestData, "")
					' Any nonzero length counts as true, so an empty teaser array writes no items.
					If data.Length Then
						For Each NextObj In data
							ResultXML &= "<item>"
							' Title
							ResultXML &= "<title>" & pEscapeChar(System.Web.HttpUtility.HtmlDecode(NextObj.Title)) & "</title>"
							' Link
							If EkConstants.IsAssetContentType(NextObj.ContentType) And NextObj.ContentType <> 104 And (pEscapeChar(NextObj.QuickLink).ToLower.IndexOf("downloadasset.aspx?") = -1) Then
								ResultXML &= "<link>" & pEscapeChar(GetViewUrl(NextObj.ContentType, NextObj.AssetInfo.Id)) & "</link>"
							Else
								ResultXML &= "<link>" & ServerName & pEscapeChar(NextObj.QuickLink) & "</link>"
							End If
							' Description
							ResultXML &= "<description>" & Environment.NewLine & pEscapeChar(pResolveFullPaths(RssRequestData.ServerName, NextObj.Teaser)) & Environment.NewLine & "</description>"
							' Author
							ResultXML &= "<author>" & pEscapeChar(NextObj.LastEditorFname) & " " & pEscapeChar(NextObj.LastEditorLname) & "</author>"
							' PubDate
							ResultXML &= "<pubDate>" & EkFunctions.BuildDateRFC822(NextObj.DateModified) & "</pubDate>"
							ResultXML &= "</item>"
						Next NextObj
					End If
				End If
			End If
			ResultXML &= "</channel>"
			ResultXML &= "</rss>"

			' The string is evaluated before Finally runs, so clearing the locals there does not
			' affect what is returned.
			Return (ResultXML)
		Catch ex As Exception
			' On any failure the partial ResultXML is discarded and a separate error feed is
			' returned, with the feed URL as far as it was built.
			Dim ErrorXML As String
			ErrorXML = "<?xml version=""1.0"" ?> "
			ErrorXML &= "<rss xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" version=""2.0"">"
			ErrorXML &= "<channel>"
			ErrorXML &= "<title>" & "Error Occured" & "</title>"
			ErrorXML &= "<link>" & pEscapeChar(FullUrl) & "</link>"
			If Len(ErrString) Then
				ErrorXML &= "<description>" & pEscapeChar(ex.Message) & "</description>"
			Else
				ErrorXML &= "<description>" & "Error: Folder path may be incorrect" & "</description>"
			End If
			ErrorXML &= "</channel>"
			ErrorXML &= "</rss>"
			Return (ErrorXML)
		Finally
			' Finally runs on both the normal return and the error return.
			cCollection = Nothing
			data = Nothing
			NextObj = Nothing
		End Try
	End Function

	''' <summary>
	''' Builds an RSS feed for a published collection. cCol must supply the keys ServerName, Url,
	''' UrlParam and ColId; a missing key throws and produces the error feed.
	''' </summary>
	Public Function GetRssCollectionByID(ByVal cCol As Collection) As String
		Dim ServerName As String = ""
		Dim ResultXML As String = ""
		Dim FullUrl As String = ""
		Dim cCollection As Collection = Nothing
		Dim cContentCol As Collection = Nothing

		Try
			ServerName = ("http://" & cCol("ServerName"))
			FullUrl = ServerName & cCol("Url")
			If Len(cCol("UrlParam")) Then
				FullUrl &= "?" & cCol("UrlParam")
			End If
			ResultXML = "<?xml version=""1.0"" ?> "
			ResultXML &= "<rss xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" version=""2.0"">"
			ResultXML &= "<channel>"

			' Arguments map to the 13-parameter pGetEcmCollection: no HTML, no preview, no
			' out-of-date items, contents included, published items only, and no paging or
			' ordering.
			cCollection = pGetEcmCollection(CType(cCol("ColId"), Long), False, False, False, True, ContentResultType.Published, False, "", False, Nothing, Nothing, "", "")

			If cCollection.Count <> 0 Then
				ResultXML &= "<title>" & pEscapeChar(cCollection("CollectionTitle")) & "</title>"
				ResultXML &= "<link>" & pEscapeChar(FullUrl) & "</link>"
				ResultXML &= "<description>" & pEscapeChar(cCollection("CollectionTitle")) & "</description>"
				' Contents holds one Collection per item, keyed ContentTitle, ContentType,
				' ContentLinks, AssetID, ContentTeaser, editor names and DisplayDateModified.
				cContentCol = cCollection("Contents")

				If cContentCol.Count = 0 Then
				Else
					Dim navObj As Collection
					For Each navObj In cContentCol

						ResultXML &= "<item>"
						ResultXML &= "<title>" & pEscapeChar(System.Web.HttpUtility.HtmlDecode(navObj("ContentTitle"))) & "</title>"
						' The same asset rule as GetRssSummary applies: non-104 assets use
						' GetViewUrl unless their link already targets downloadasset.aspx.
						If EkConstants.IsAssetContentType(CType(navObj("ContentType"), Long), True) And navObj("ContentType") <> 104 AndAlso (pEscapeChar(navObj("ContentLinks")).ToLower.IndexOf("downloadasset.aspx?") = -1) Then
							ResultXML &= "<link>" & pEscapeChar(GetViewUrl(CType(navObj("ContentType"), Integer), navObj("AssetID"))) & "</link>"
						Else
							ResultXML &= "<link>" & ServerName & pEscapeChar(navObj("ContentLinks")) & "</link>"
						End If
						' The teaser is resolved against the raw ServerName from cCol, not the
						' scheme-prefixed one.
						ResultXML &= "<description>" & pEscapeChar(pResolveFullPaths(cCol("ServerName"), navObj("ContentTeaser"))) & "</description>"
						ResultXML &= "<author>" & pEscapeChar(navObj("editorFname") & " " & navObj("editorLname")) & "</author>"
						' The stored date is first converted by ReadDbDate and then formatted as
						' RFC 822.
						ResultXML &= "<pubDate>" & EkFunctions.BuildDateRFC822(EkFunctions.ReadDbDate(navObj("DisplayDateModified"))) & "</pubDate>"
						ResultXML = ResultXML & "</item>"
					Next navObj
				End If
			End If

			ResultXML &= "</channel>"
			ResultXML &= "</rss>"

			Return ResultXML
		Catch ex As Exception
			' This error feed carries only a title and the server name as its link, with no
			' description; if the failure happens before ServerName is set, the link is empty.
			Dim ErrorXML As String
			ErrorXML = "<?xml version=""1.0"" ?> "
			ErrorXML &= "<rss xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" version=""2.0"">"
			ErrorXML &= "<channel>"
			ErrorXML &= "<title>" & "Error Occured" & "</title>"
			ErrorXML &= "<link>" & ServerName & "</link>"
			ErrorXML &= "</channel>"
			ErrorXML &= "</rss>"
			Return ErrorXML
		Finally
			cCollection = Nothing
		End Try

	End Function

#End Region

#Region "EkContent: Collections"

	''' <summary>
	''' Returns the staged version of a collection; it differs from GetEcmCollectionByID only in
	''' passing ContentResultType.Staged.
	''' </summary>
	Public Function GetEcmStageCollectionByID(ByVal nID As Long, ByVal GetHTML As Boolean, ByVal PreviewMode As Boolean, ByRef ErrString As String, Optional ByVal GetContents As Object = "", Optional ByVal ReturnOutOfDateItems As Boolean = False, Optional ByVal AdministrateMode As Boolean = False, Optional ByVal OrderDirection As String = "", Optional ByVal OrderBy As String = "") As Collection
           Return (pGetEcmCollectionByID(nID, GetHTML, PreviewMode, ErrString, EkContent.ContentResultType.Staged, GetContents, ReturnOutOfDateItems, AdministrateMode, OrderDirection, OrderBy))
	End Function

       ''' <summary>
       ''' Returns the published version of a collection through the same pGetEcmCollectionByID
       ''' path.
       ''' </summary>
       Public Function GetEcmCollectionByID(ByVal nID As Long, ByVal GetHTML As Boolean, ByVal PreviewMode As Boolean, ByRef ErrString As String, Optional ByVal GetContents As Object = "", Optional ByVal ReturnOutOfDateItems As Boolean = False, Optional ByVal AdministrateMode As Boolean = False, Optional ByVal OrderDirection As String = "", Optional ByVal OrderBy As String = "") As Collection
           Return (pGetEcmCollectionByID(nID, GetHTML, PreviewMode, ErrString, EkContent.ContentResultType.Published, GetContents, ReturnOutOfDateItems, AdministrateMode, OrderDirection, OrderBy))
	End Function

       ''' <summary>
       ''' Loads a collection and shapes it by caller. A caller id above zero receives the full
       ''' record plus a ChildFoldersExist flag, and the caller's options are honoured. Without a
       ''' caller id, out-of-date items and administrate mode are forced off, contents are always
       ''' included, and folder, template, date and editor keys are removed.
       ''' </summary>
       Public Function pGetEcmCollectionByID(ByVal nID As Long, ByVal GetHTML As Boolean, ByVal PreviewMode As Boolean, ByRef ErrString As String, ByVal type As EkContent.ContentResultType, Optional ByVal GetContents As Object = "", Optional ByVal ReturnOutOfDateItems As Boolean = False, Optional ByVal AdministrateMode As Boolean = False, Optional ByVal OrderDirection As String = "", Optional ByVal OrderBy As String = "") As Collection
           Dim cCollection As New Collection

		Try
			Dim IncludeContent As Boolean
			' GetContents is an Object so that the default "" can mean "include contents"; any
			' other value is converted, e.g. "False" or False gives False.
			If (CStr(GetContents) = "") Then
				IncludeContent = True
			Else
				IncludeContent = CType(GetContents, Boolean)
			End If
			If (m_iCallerId > 0) Then
                   cCollection = pGetEcmCollection(nID, GetHTML, PreviewMode, ReturnOutOfDateItems, IncludeContent, type, AdministrateMode, "", False, Nothing, Nothing, OrderDirection, OrderBy)
                   If (False = (IsAllowed(cCollection("FolderID"), 0, "Folder", "Collections", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False))) AndAlso _
					(IsARoleMember(EkEnumeration.CmsRoleIds.Collections, m_RequestInfo.CallerId, False)) Then
				End If
				' The flag is added as 1 or 0 depending on whether the collection's folder has
				' child folders.
				If (New DataIO.EkContentRW(m_RequestInfo).HasChildFolders(cCollection("FolderID"))) Then
					cCollection.Add(1, "ChildFoldersExist")
				Else
					cCollection.Add(0, "ChildFoldersExist")
				End If
			Else
                   cCollection = pGetEcmCollection(nID, GetHTML, PreviewMode, False, True, type, False, "", False, Nothing, Nothing, OrderDirection, OrderBy)
                   ' Collection.Remove throws on a missing key, so every listed key must be
                   ' present when this branch runs; it is skipped for an empty result.
                   If (ErrString = "" And cCollection.Count > 0) Then
					cCollection.Remove("CollectionTemplate")
					cCollection.Remove("FolderID")
					cCollection.Remove("Recursive")
					cCollection.Remove("DateCreated")
					cCollection.Remove("DisplayDateCreated")
					cCollection.Remove("LastEditDate")
					cCollection.Remove("DisplayLastEditDate")
					cCollection.Remove("UserID")
					cCollection.Remove("EditorLName")
					cCollection.Remove("EditorFName")
				End If
			End If
			' The reference is returned before Finally clears the local variable, so the caller
			' still receives the collection.
			Return (cCollection)
		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			cCollection = Nothing
		End Try
	End Function

	''' <summary>
	''' Updates a collection from a keyed Collection. It returns False when the id does not exist,
	''' and throws unless the caller has Collections permission on the folder, is an administrator,
	''' or holds the Collections role. It also throws if another collection in the folder already
	''' has the title. It syncs the staged copy with the approval setting and then writes the merged
	''' values.
	''' </summary>
	Public Function UpdateEcmCollectionInfo(ByVal navObj As Collection) As Boolean
		Dim cContentCollection As New Collection
           Dim cUserData As Collection
           Dim dataObject As New DataIO.EkUserRW(m_RequestInfo)
		Dim Title As String
		Dim EcmDA As DataIO.EkContentRW = Nothing
		Dim cCollection As Collection = Nothing
		Dim NewFolderId As Long
		Dim cTempCollection As Collection
		Try


			EcmDA = New DataIO.EkContentRW(m_RequestInfo)

               cCollection = EcmDA.GetEcmCollectionByID(navObj("CollectionID"), 0, False, False, False, Nothing, False)

               If cCollection.Count = 0 Then
				Return False
			End If

               ' Assigning Nothing to a Long gives 0, and the value is replaced at once by the
               ' stored folder id.
               Dim collectionFolderId As Long = Nothing
               collectionFolderId = cCollection("FolderID")
               If Not (IsAllowed(collectionFolderId, 0, "Folder", "Collections", 0)) Then
				If Not (IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
					If Not (IsARoleMember(EkEnumeration.CmsRoleIds.Collections, m_RequestInfo.CallerId, False)) Then
						Title = "com: user does not have permission"
						Throw (New Exception(GetMessage(Title)))
					End If
				End If
			End If
			If (cCollection("ApprovalRequired")) Then
                   ' The title lookup's fifth argument follows the existing collection's
                   ' ApprovalRequired setting.
                   cTempCollection = EcmDA.GetEcmChildCollectionByTitle(navObj("CollectionTitle"), 0, False, collectionFolderId, True, False, Nothing)
               Else
                   cTempCollection = EcmDA.GetEcmChildCollectionByTitle(navObj("CollectionTitle"), 0, False, collectionFolderId, False, False, Nothing)
               End If
               ' A matching title is accepted only when it belongs to this same collection, so
               ' renaming to the current title succeeds.
               If (cTempCollection.Count <> 0) Then
				If (CLng(navObj("CollectionID")) <> CLng(cTempCollection("CollectionID"))) Then
					Title = "com: collection title exists msg"
					Throw (New Exception(GetMessage(Title)))
				End If
			End If
			cTempCollection = Nothing
			' Turning approval off deletes the staged copy, and turning it on checks the
			' collection out; an unchanged setting does neither.
			If (cCollection("ApprovalRequired") And Not (navObj("ApprovalRequired"))) Then
				EcmDA.DeleteEcmStageCollection(cCollection("CollectionID"))
			ElseIf (Not (cCollection("ApprovalRequired")) And navObj("ApprovalRequired")) Then
				EcmDA.CheckoutEcmCollection(cCollection("CollectionID"))
			End If
               ' The editor names and UserID come from the current caller, so any values in navObj
               ' for those keys are not read.
               cUserData = dataObject.GetUserByID(m_iCallerId, False, False)
               cContentCollection.Add(CLng(cCollection("CollectionID")), "CollectionID")
               cContentCollection.Add(CStr(navObj("CollectionTitle")), "CollectionTitle")
               cContentCollection.Add(CStr(navObj("CollectionTemplate")), "CollectionTemplate")
               cContentCollection.Add(CStr(navObj("CollectionDescription")), "CollectionDescription")
               If navObj.Contains("FolderID") AndAlso Not IsNothing(navObj("FolderID")) AndAlso Not String.IsNullOrEmpty(navObj("FolderID")) Then
                   ' A move is honoured only for a parseable, non-negative id on which the caller
                   ' has folder permission or is an administrator; otherwise the current folder is
                   ' kept without an error. The Collections role alone does not allow a move.
                   If (Long.TryParse(navObj("FolderID"), NewFolderId) AndAlso NewFolderId >= 0) Then
                       If (IsAllowed(NewFolderId, 0, "Folder", "Collections", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
                           cContentCollection.Add(navObj("FolderID"), "FolderID")
                       Else
                           cContentCollection.Add(cCollection("FolderID"), "FolderID")
                       End If
                   Else
                       cContentCollection.Add(cCollection("FolderID"), "FolderID")
                   End If
               Else
                   cContentCollection.Add(cCollection("FolderID"), "FolderID")
               End If
               ' CLng turns a Boolean True into -1, which is why the Sub overload passes 0 or 1.
               cContentCollection.Add(CLng(navObj("Recursive")), "Recursive")
               cContentCollection.Add(CStr(cUserData("FirstName")), "EditorFName")
               cContentCollection.Add(CStr(cUserData("LastName")), "EditorLName")
               cContentCollection.Add(m_iCallerId, "UserID")
               ' The edit time is recorded in UTC.
               cContentCollection.Add(DateTime.UtcNow, "LastEditDate")
               cContentCollection.Add(navObj("ApprovalRequired"), "ApprovalRequired")
               cContentCollection.Add(navObj("EnableReplication"), "EnableReplication")
			EcmDA.UpdateEcmCollectionItem(cContentCollection)
			Return True
		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			cUserData = Nothing
			cCollection = Nothing
			cContentCollection = Nothing
			EcmDA = Nothing
			cTempCollection = Nothing
		End Try
	End Function

       ''' <summary>
       ''' Maps ContentCollectionData onto the keyed Collection the Function overload expects,
       ''' converting Recursive to 1 or 0. The Boolean result is discarded, so a collection id that
       ''' does not exist returns without any signal.
       ''' </summary>
       Public Sub UpdateEcmCollectionInfo(ByVal contentCollectionData As ContentCollectionData)
           Dim v1ContentCollection As Collection = New Collection()

           v1ContentCollection.Add(contentCollectionData.FolderId, "FolderID")
           v1ContentCollection.Add(contentCollectionData.Title, "CollectionTitle")
           v1ContentCollection.Add(contentCollectionData.IsApprovalRequired, "ApprovalRequired")
           v1ContentCollection.Add(contentCollectionData.Template, "CollectionTemplate")
           v1ContentCollection.Add(contentCollectionData.Description, "CollectionDescription")

           Dim ecs10RecursiveFlag As Integer = 0
           If contentCollectionData.Recursive Then
               ecs10RecursiveFlag = 1
           End If
           v1ContentCollection.Add(ecs10RecursiveFlag, "Recursive")

           v1ContentCollection.Add(contentCollectionData.EnableReplication, "EnableReplication")
           v1ContentCollection.Add(contentCollectionData.Id, "CollectionID")
           v1ContentCollection.Add(contentCollectionData.UserId, "UserID")
           v1ContentCollection.Add(contentCollectionData.EditorLName, "EditorLName")
           v1ContentCollection.Add(contentCollectionData.EditorFName, "EditorFName")

           Me.UpdateEcmCollectionInfo(v1ContentCollection)
       End Sub

	''' <summary>
	''' Deletes a collection after the same folder, administrator or Collections-role check as the
	''' update. It returns False when the id does not exist; otherwise it returns the data layer's
	''' result.
	''' </summary>
	Public Function DeleteCollectionItem(ByVal nID As Long) As Boolean
		Dim cCollection As Collection
		Dim EcmDA As DataIO.EkContentRW = Nothing
		Dim retVal As Boolean
		Try
			EcmDA = New DataIO.EkContentRW(m_RequestInfo)

               cCollection = EcmDA.GetEcmCollectionByID(nID, 0, False, False, False, Nothing, False)

               If cCollection.Count = 0 Then
				Return False
			End If
               Dim collectionFolderId As Long = Nothing
               collectionFolderId = cCollection("FolderID")
               If Not (IsAllowed(collectionFolderId, 0, "Folder", "Collections", 0)) Then
				If Not (IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False)) Then
					If Not (IsARoleMember(EkEnumeration.CmsRoleIds.Collections, m_RequestInfo.CallerId, False)) Then
						Dim Title As String = "com: user does not have permission"
						Throw (New Exception(GetMessage(Title)))
					End If
				End If
			End If
			' The delete runs only after the permission check has passed without throwing.
			retVal = EcmDA.DeleteCollectionItem(nID)
			cCollection = Nothing
			Return (retVal)
		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			EcmDA = Nothing
			cCollection = Nothing
		End Try
	End Function

#End Region


End Class
