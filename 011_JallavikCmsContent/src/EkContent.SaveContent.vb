' Saves edits to an existing content item, but only while the caller holds it checked out. It
' builds a keyed Collection of fields and passes it to EkContentRW.SaveEditContent. It then pushes
' the new title, editor and quicklink into the matching library item and creates or updates the
' item's multi-template entry. Discussion-topic fields are updated after the main save. Every
' exception is rethrown through EkException.ThrowException. Two helpers work on URLs and file
' names: one appends a LangType query parameter and one decides whether a library file name
' already carries an asset's extension.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.DataIO

#End Region

Partial Public Class EkContent
	Implements Jallavik.Cms.DataIO.IPermission

#Region "Private"
	''' <summary>
	''' Returns the result of SaveEditContent. The library, discussion and template updates all run
	''' after that save, so a failure in those later steps leaves the content already saved.
	''' </summary>
	Private Function pSaveContent(ByVal ContObj As Collection) As Boolean
		Dim update As New Collection, retVal As Boolean = False, data As Collection, contentData As EkContentRW, OrigContentObj As Collection
		Dim DataCollection As New Collection
		Dim ContentText As String = ""
		Dim CallerId As Long = 0
		Dim uRW As New EkUserRW(m_RequestInfo)
		Dim contentTeaser As String = ""
		Dim id As Long
		Dim contentTitle As String
		Dim x As Integer
		Dim htmlContent As String = ""
		Dim xmlConfig As Jallavik.Cms.XmlConfigData
		Dim CollectionHelper As EkCollectionHelper
		Dim templateName As String = String.Empty
		Dim slash As String
		Dim strFileExt As String     ' ** Default asset file extension

		Try
			id = ContObj("ContentID")
			contentData = New EkContentRW(m_RequestInfo)
			OrigContentObj = contentData.GetContentStatus(id)

			If (CStr(OrigContentObj("CurrentUserID")) <> "") Then
				CallerId = CLng(OrigContentObj("CurrentUserID"))
			End If
			' Both checks must pass: the status is "O" and the stored current user is the caller.
			' A blank CurrentUserID leaves CallerId at 0, so such content passes only when
			' m_iCallerId is also 0.
			If (CStr(OrigContentObj("ContentStatus")) = "O") And (CallerId = m_iCallerId) Then
				'Make sure this content is not being edited by another user.
				contentTitle = pMakeContentTitleUnique(ContObj("FolderID"), id, Trim(ContObj("ContentTitle")), ContObj("ContentType"))
				' An empty title after the uniqueness pass aborts the save, and the outer Catch
				' rethrows it.
				If Len(contentTitle) = 0 Then
					Throw New Exception("com: title required for update")
				End If

				data = uRW.GetUserByID(m_iCallerId, False, False)

				' When the caller has no user record, True is returned even though nothing was
				' saved.
				If (data.Count = 0) Then
					Return True
				End If

				update.Add(CStr(ContObj("ContentHtml")), "ContentHtml")
				If ContObj("ContentType") = 104 AndAlso DoesKeyExist(ContObj, "MediaText") Then
					update.Add(CStr(ContObj("MediaText")), "MediaText")
				End If
				' The teaser is chosen in this order: a supplied ContentTeaser wins. Otherwise,
				' when fileChanged is present, the original teaser is kept. Otherwise an empty
				' string is sent.
				If DoesKeyExist(ContObj, "ContentTeaser") Then
					contentTeaser = ContObj("ContentTeaser")
				ElseIf DoesKeyExist(ContObj, "fileChanged") AndAlso DoesKeyExist(OrigContentObj, "ContentTeaser") Then
					contentTeaser = OrigContentObj("ContentTeaser")
				End If
				update.Add(contentTeaser, "ContentTeaser")

				' When updating content , to enable auto-summary uploading a new file needs to make sure Summary [ContentTeaser] field is not updated by modifying db trigger.
				If id > 0 AndAlso DoesKeyExist(ContObj, "fileChanged") AndAlso GetBooleanAppSetting("ek_enableDmsAutoSummary", True) AndAlso DoesKeyExist(ContObj, "ContentTeaser") AndAlso Not IsNothing(ContObj("ContentTeaser")) Then
					' A Collection key cannot be reassigned, so the key is removed and added
					' again. For example, if the file is replaced and the teaser " Q3 summary"
					' comes back equal to the stored "Q3 summary" after trimming, "" is saved
					' instead.
					If ContObj("fileChanged") AndAlso ContObj("ContentTeaser").ToString().Trim() = OrigContentObj("ContentTeaser").ToString().Trim() Then
						' clear the ContentTeaser field if the file changed and the summary is unchanged (auto-summary case).
						update.Remove("ContentTeaser")
						update.Add("", "ContentTeaser")
					End If

				End If

				' In case of DMS update contextual search text if contentText is changed.

				If DoesKeyExist(ContObj, "SearchText") AndAlso Not String.IsNullOrWhiteSpace(ContObj("SearchText")) Then
					' The search text is SearchText, a space, then the teaser. When SearchText is
					' absent or blank, ContentText stays "" and is still written.
					htmlContent = CStr(ContObj("SearchText")) & " " & contentTeaser
					ContentText = CreateSearchText(htmlContent)
				End If


				update.Add(ContentText, "ContentText")

				CollectionHelper = New EkCollectionHelper(ContObj)

				If DoesKeyExist(ContObj, "ContentMetadata") AndAlso (Not ContObj("ContentMetadata") Is Nothing) Then
					' The metadata fix receives the content ID as a string when it is positive,
					' and an empty string otherwise.
					If CollectionHelper.GetLong("ContentID", 0) > 0 Then ' update case
						DataCollection = pUpdateMetadataFix(ContObj("ContentMetadata"), ContObj("ContentID").ToString(), False)
					Else
						DataCollection = pUpdateMetadataFix(ContObj("ContentMetadata"), "", False)
					End If
					update.Add(DataCollection, "ContentMetadata")
				End If
				'Add xml config info

				If DoesKeyExist(ContObj, "MultiXmlID") AndAlso CLng(ContObj("MultiXmlID")) > 0 Then
					xmlConfig = New Jallavik.Cms.XmlConfigData()
					xmlConfig.Id = ContObj("MultiXmlID")
					update.Add(xmlConfig, "XmlConfiguration")
				End If

				update.Add(contentTitle, "ContentTitle")
				update.Add(CLng(ContObj("ContentID")), "ContentID")
				update.Add(Trim(ContObj("Comment")), "Comment")
				update.Add(Trim(data("FirstName")), "EditorFname")
				update.Add(Trim(data("LastName")), "EditorLname")
				update.Add(System.DateTime.UtcNow, "LastEditDate")
				update.Add(CLng(ContObj("FolderID")), "FolderID")
				update.Add(m_iCallerId, "UserID")
				' A non-empty GoLive equal to DateTime.MinValue is stored as Nothing, and an empty
				' one as "". EndDate follows the same rule, with one difference: EndDateAction is
				' added only for a real date (the mapped action) or for an empty value
				' (UnpublishOnly). For MinValue no EndDateAction is added.
				If Len(ContObj("GoLive")) Then
					If ContObj("GoLive") = DateTime.MinValue Then
						update.Add(Nothing, "GoLive")
					Else
						update.Add(ReadDbDate(ContObj("GoLive")), "GoLive")
					End If
				Else
					update.Add("", "GoLive")
				End If
				If Len(ContObj("EndDate")) Then
					If ContObj("EndDate") = DateTime.MinValue Then
						update.Add(Nothing, "EndDate")
					Else
						update.Add(ReadDbDate(ContObj("EndDate")), "EndDate")
						update.Add(pGetEndDateActionEnum(ContObj("EndDateAction")), "EndDateAction")
					End If
				Else
					update.Add("", "EndDate")
					update.Add(CMSEndDateAction.UnpublishOnly, "EndDateAction")
				End If
				update.Add(CLng(ContObj("ContentLanguage")), "ContentLanguage")
				' Writing "O" keeps the item checked out after this save.
				update.Add("O", "SaveContentStatus")
				If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "FileChanged") Then
					update.Add(ContObj("FileChanged"), "FileChanged")
				End If
				If DoesKeyExist(ContObj, "Image") AndAlso (Not (IsNothing(ContObj("Image")))) Then
					' A leading site path is stripped once. For example, with SitePath "/site/",
					' the image "/site/img/a.png" becomes "img/a.png". A path that merely contains
					' SitePath further along is stored unchanged.
					If (ContObj("Image").ToString.IndexOf(m_RequestInfo.SitePath) = 0) Then
						update.Add(Replace(ContObj("Image").ToString, m_RequestInfo.SitePath, "", 1, 1), "Image")
					Else
						update.Add(ContObj("Image").ToString, "Image")
					End If
				Else
					update.Add("", "Image")
				End If


				'AssetV2
				For x = 0 To m_AssetInfoKeys.Length - 1

					' Each asset key present in ContObj is copied over as is; absent keys are
					' skipped.
					If DoesKeyExist(ContObj, m_AssetInfoKeys(x)) Then
						update.Add(ContObj(m_AssetInfoKeys(x)), m_AssetInfoKeys(x))
					End If
				Next

				strFileExt = ""
				' The value of the third asset key is kept as a file name. Its extension is later
				' compared with the library file name for type 106.
				If Not IsNothing(m_AssetInfoKeys) AndAlso m_AssetInfoKeys.Length > 2 Then
					' ** the ActiveFileName is used to dtermine if the file-extension changes and update the metadata as well 
					If DoesKeyExist(ContObj, m_AssetInfoKeys(2)) AndAlso (Not (IsNothing(ContObj(m_AssetInfoKeys(2))))) Then
						strFileExt = CStr(ContObj(m_AssetInfoKeys(2)))
					End If
				End If

				retVal = contentData.SaveEditContent(update)

				Dim FolderTypeInt As Integer
				templateName = ""


				' Folder type 1 selects the blog form of the quicklink below.
				FolderTypeInt = GetFolderType(ContObj("FolderID"))

				If DoesKeyExist(ContObj, "MultiTemplateID") Then
					templateName = GetTemplateNameByID(ContObj("MultiTemplateID"))

					If Not String.IsNullOrEmpty(templateName) Then
						' The separator depends on whether the template already has a query. For
						' example, "page.aspx" becomes "page.aspx?id=5", while "page.aspx?x=1"
						' becomes "page.aspx?x=1&id=5".
						If (InStr(1, templateName, "?") > 0) Then
							slash = "&"
						Else
							slash = "?"
						End If
						' Forms (type "2") get ekfrm=, PageBuilder subtypes get pageid=, blog
						' folders get id= plus blogid=, and everything else gets id=.
						If ContObj("ContentType") = "2" Then ' this is a form
							templateName = templateName & slash & "ekfrm=" & ContObj("ContentID")
						ElseIf ContObj.Contains("ContentSubtype") AndAlso (ContObj("ContentSubtype") = CMSContentSubtype.PageBuilderData Or ContObj("ContentSubtype") = CMSContentSubtype.PageBuilderMasterData) Then
							' For PageBuilder content whose template has a master layout, the
							' master layout's file name replaces the template name. The separator
							' is then recomputed for that new name.
							Dim filedata As Collection = contentData.GetTemplateByNamev2_0(templateName, 8)
							If filedata.Contains("TemplateID") Then
								Dim tempModel As ITemplateModel = ObjectFactory.GetTemplateModel()
								Dim tempData As TemplateData = tempModel.FindByID(CType(filedata("TemplateID"), Long))
								If Not (tempData Is Nothing) AndAlso (tempData.MasterLayoutID > 0) Then
									tempData = tempModel.FindByContentID(tempData.MasterLayoutID)
									templateName = tempData.FileName
									If (InStr(1, templateName, "?") > 0) Then
										slash = "&"
									Else
										slash = "?"
									End If
								End If
							End If
							templateName = templateName & slash & "pageid=" & ContObj("ContentID")
						ElseIf FolderTypeInt = 1 Then 'blog
							templateName = templateName & slash & "id=" & ContObj("ContentID") & "&blogid=" & ContObj("FolderID")
						Else
							templateName = templateName & slash & "id=" & ContObj("ContentID")
						End If
					End If
				End If

				' Each discussion-topic field is updated only when its own key is present. The
				' last-posted time is always set to the current UTC time.
				If DoesKeyExist(ContObj, "IsDiscussionTopic") Then
					contentData.UpdateDiscussionTopicLastPosted(ContObj("ContentID"), System.DateTime.UtcNow)
					If DoesKeyExist(ContObj, "Priority") Then
						contentData.UpdateDiscussionTopicPriority(ContObj("ContentID"), ContObj("Priority"))
					End If
					If DoesKeyExist(ContObj, "LockTopic") Then
						contentData.UpdateDiscussionTopicLock(ContObj("ContentID"), ContObj("LockTopic"))
					End If
				End If

				' Update the library as well //
				Dim [lib] As New Jallavik.Cms.Library.EkLibrary(m_RequestInfo)
				' When no library item exists for the content, the whole library block is skipped.
				Dim col As Collection = [lib].GetLibraryItemByContentID(id, -9999, True)
				If (col.Count > 0) Then
					If (DoesKeyExist(col, "LibraryTitle")) Then
						' Each field already on the library item is removed and added back with
						' the new value, because Collection values cannot be overwritten in place.
						col.Remove("LibraryTitle")
						col.Add(contentTitle, "LibraryTitle")
					End If
					If (DoesKeyExist(col, "EditFname")) Then
						col.Remove("EditFname")
						col.Add(Trim(data("FirstName")), "EditFName")
					End If
					If (DoesKeyExist(col, "EditLname")) Then
						col.Remove("EditLname")
						col.Add(Trim(data("LastName")), "EditLName")
					End If
					If (DoesKeyExist(col, "UserName")) Then
						col.Remove("UserName")
						col.Add(Trim(data("UserName")), "UserName")
					End If
					If (DoesKeyExist(col, "UserID")) Then
						col.Remove("UserID")
						col.Add(m_RequestInfo.UserId, "UserID")
					End If

					' The library item's ContentType is replaced by the content's own type, or by
					' LibraryItem when ContObj has none.
					If (DoesKeyExist(col, "ContentType")) Then
						col.Remove("ContentType")
					End If
					If (DoesKeyExist(ContObj, "ContentType")) Then
						col.Add(ContObj("ContentType"), "ContentType")
					Else
						col.Add(CMSContentType.LibraryItem, "ContentType")
					End If

					If (DoesKeyExist(ContObj, "LockedContentLink")) Then
						If (DoesKeyExist(col, "LockedContentLink")) Then
							col.Remove("LockedContentLink")
						End If
						col.Add(ContObj("LockedContentLink"), "LockedContentLink")
					End If

					' The quicklink is rewritten only when the link is not locked. Types 1, 2 and
					' 3333 take the built template URL. Type 106 swaps the extension; for example,
					' "docs/report.doc" with a new file "report.pdf" becomes "docs/report.pdf".
					If Not (DoesKeyExist(ContObj, "LockedContentLink")) OrElse Not (ContObj("LockedContentLink")) Then
						If ((col("ContentType") = "1") Or (col("ContentType") = "2") Or (ContObj("ContentType") = 3333)) Then
							If DoesKeyExist(col, "LibraryFilename") AndAlso DoesKeyExist(ContObj, "MultiTemplateID") AndAlso Not String.IsNullOrEmpty(templateName) Then
								' UpdateLibData is flagged only when the library file name is
								' actually replaced with the template URL.
								col.Add("true", "UpdateLibData")
								col.Remove("LibraryFilename")
								col.Add(templateName, "LibraryFilename")
							End If
						ElseIf col("ContentType") = "106" Then
							If (Not (strFileExt = "") AndAlso Not IsSameExt(strFileExt, col("LibraryFilename"))) Then
								Dim destToLib As String = col("LibraryFilename")
								destToLib = destToLib.Substring(0, destToLib.Length - System.IO.Path.GetExtension(destToLib).Length) & System.IO.Path.GetExtension(strFileExt)
								col.Remove("LibraryFilename")
								col.Add(destToLib, "LibraryFilename")
							End If
						End If
					End If
					' Any library update error is swallowed, so the content save result is still
					' returned.
					Try
						col.Add("True", "PublishProcess")
						[lib].UpdateLibraryItemByIDv2_0(col, EkConstants.InternalAdmin, col("ContentType"))
					Catch ex As Exception
						' Item in Library has not been updated.
					End Try
				End If

				' For these types, when MultiTemplateID is given, the template entry for the
				' request's language is created if missing and updated otherwise. The XML
				' configuration ID defaults to 0.
				If (ContObj("ContentType") = "1") Or (ContObj("ContentType") = "2") Or (ContObj("ContentType") = 3333) Or (ContObj("ContentType") = "104") Then
					If DoesKeyExist(ContObj, "MultiTemplateID") Then ' new content or htmlassets add new data entry
						If Not MultiConfigExists(id, m_RequestInfo.ContentLanguage) Then
							CreateMulticonfigEntry(id, CLng(ContObj("FolderID")), m_RequestInfo.ContentLanguage, CLng(ContObj("MultiTemplateID")), If(DoesKeyExist(ContObj, "MultiXmlID"), CLng(ContObj("MultiXmlID")), 0))
						Else
							UpdateTemplate(id, m_RequestInfo.ContentLanguage, CLng(ContObj("MultiTemplateID")))
						End If
					End If
				End If

				update = Nothing
				Return (retVal) 'content has been saved
			Else
				'throw new exception here since we need to handle update in
				' this case. We cannot return a bool value because you can get this
				' error when creating a new japanese content. For now we will handle the exception
				contentTitle = "com: content not checked to user"
				' Content that is not checked out to the caller fails with the localized message
				' for this key.
				Throw New Exception(GetMessage(contentTitle))
			End If
		Catch ex As Exception
			' Every failure, including the two thrown above, leaves through
			' EkException.ThrowException. The Finally block runs either way.
			EkException.ThrowException(ex)
		Finally
			contentData = Nothing
			data = Nothing
			update = Nothing
			OrigContentObj = Nothing
		End Try
	End Function
	''' <summary>
	''' Appends the language parameter to a URL. For example, "p.aspx?id=5" with 1033 becomes
	''' "p.aspx?id=5&amp;LangType=1033". The URL is returned unchanged when it is empty or already
	''' contains "langtype=" in any case.
	''' </summary>
	Private Function AppendLanguageToQlink(targetUrl As String, langType As Int32) As String
		Dim result As String = String.Empty
		Dim slash As String = "?"
		result = targetUrl
		If Not String.IsNullOrEmpty(result) Then
			If (result.IndexOf("?") <> -1) Then
				slash = "&"
			End If
			If Not targetUrl.ToLower().Contains("langtype=") Then
				result += slash & "LangType=" & langType.ToString()
			End If
		End If

		Return result
	End Function
	Private Function IsSameExt(ByVal srcFileName As String, ByVal destFileName As String) As Boolean
		' Extensions are compared case-insensitively, so "a.PDF" against "b.pdf" is True. The
		' result is also True for javascript: and downloadasset.aspx links, so the type 106 branch
		' never rewrites those file names.
		Return Path.GetExtension(srcFileName).ToLower() = Path.GetExtension(destFileName).ToLower() Or destFileName.IndexOf("javascript:") >= 0 Or destFileName.ToLower().IndexOf("downloadasset.aspx") >= 0
	End Function
#End Region
End Class
