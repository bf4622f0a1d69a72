Option Strict On
Option Explicit On

Imports Jallavik.Cms.Common
Namespace API
	Namespace Content
		''' <summary>
		''' Thin wrapper over the content API. Every member first points the inherited contentAPI
		''' field at ContentApiInstance, then calls restoreActualUserID in Finally, so the reset
		''' runs whether the call returns or throws. New members should keep that Try/Finally shape.
		''' </summary>
		Public Class Content
			Inherits Jallavik.Cms.API.Common

			Public Sub New()

			End Sub

			''' <summary>
			''' Add Template configuration to a folder
			''' </summary>
			''' <param name="pagedata">pagedata is collection of folder_id, default_template_id, xml_id, template_id,folder_populate, inherited_configuration and enable_template</param>
			Public Function AddXmlConfiguration(ByVal pagedata As Microsoft.VisualBasic.Collection) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.AddXmlConfiguration(pagedata)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>
			''' AddContent(ContentTitle As String, ContentComment As String, ContentHtml As String, SearchText As String, SummaryHtml As String, ContentLanguage As String, FolderId As Long, GoLive as object, EndDate as object, MetaInfoXml As Object)
			''' </summary>
			''' <param name="ContentTitle">Content Title</param>
			''' <param name="ContentComment">Content Comment</param>
			''' <param name="ContentHtml">Content Text</param>
			''' <param name="SearchText">Seach Text</param>
			''' <param name="SummaryHtml">Summary Text</param>
			''' <param name="ContentLanguage">Language Id</param>
			''' <param name="FolderId">The id of the folder containing the content.</param>
			''' <param name="GoLive">The date the content should be published</param>
			''' <param name="EndDate">The date the content should be expired.</param>
			''' <param name="MetaInfoXml">A concatenated string of XML representing the metadata fields for the content. Metadata IDs and Meta_Text are combined into one long string, since the metadata field is a dynamic parameter, and can contain any number of metadata values.</param>
			''' <returns>Id of new content</returns>
			''' <remarks>AddContent(ContentTitle As String, ContentComment As String, ContentHtml As String, SearchText As String, SummaryHtml As String, ContentLanguage As String, FolderId As Long, GoLive as object, EndDate as object, MetaInfoXml As Object)</remarks>
			Public Function AddContent(ByVal ContentTitle As String, _
																ByVal ContentComment As String, _
																ByVal ContentHtml As String, _
																ByVal SearchText As String, _
																ByVal SummaryHtml As String, _
																ByVal ContentLanguage As String, _
																ByVal FolderId As Long, _
																ByVal GoLive As Object, _
																ByVal EndDate As Object, _
																ByVal MetaInfoXml As Object _
																) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.AddContent(ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <param name="UserName">User name.</param>
			''' <param name="Password">User password.</param>
			''' <param name="Domain">Domain of the user.</param>
			''' <param name="ContentLanguage">Language Id</param>
			''' <param name="FolderId">The id of the folder containing the content.</param>
			''' <param name="GoLive">The date the content should be published</param>
			''' <param name="EndDate">The date the content should be expired.</param>
			Public Function AddContent(ByVal UserName As String, _
																ByVal Password As String, _
																ByVal Domain As String, _
																ByVal ContentTitle As String, _
																ByVal ContentComment As String, _
																ByVal ContentHtml As String, _
																ByVal SearchText As String, _
																ByVal SummaryHtml As String, _
																ByVal ContentLanguage As String, _
																ByVal FolderId As Long, _
																ByVal GoLive As Object, _
																ByVal EndDate As Object, _
																ByVal MetaInfoXml As Object _
																) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.AddContent(UserName, Password, Domain, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>
			''' Adds content, then saves on it a copy of the subscription settings of its folder, or
			''' of the folder it inherits them from, with inheritance broken. It then stores the
			''' subscription ids to alert and notifies subscribers if the content is already live.
			''' Returns the new content id.
			''' </summary>
			Public Function AddContentWithWebAlert( _
				ByVal ContentTitle As String, _
				ByVal ContentComment As String, _
				ByVal ContentHtml As String, _
				ByVal SearchText As String, _
				ByVal SummaryHtml As String, _
				ByVal ContentLanguage As String, _
				ByVal FolderId As Long, _
				ByVal GoLive As Object, _
				ByVal EndDate As Object, _
				ByVal MetaInfoXml As Object, _
				ByVal XmlID As Long, _
				ByVal TemplateID As Long, _
				ByVal NotifyAllFolderSubscriptions As Boolean _
			) As Long
				Dim retval As Long = 0
				Dim contID As Long = 0
				Dim inheritedFolderId As Long = 0
				Dim goliveDt As DateTime = DateTime.MinValue

				Try
					contentAPI = ContentApiInstance
					' The content is created before any subscription step. If a later step throws,
					' nothing here undoes the add, and the exception reaches the caller without
					' the new id.
					contID = contentAPI.AddContent(ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, XmlID, TemplateID)

					' CStr of a missing GoLive gives no text, which ObtainGoLive turns into now.
					' Text that cannot be read as a date throws here, after the content was
					' already added.
					goliveDt = ObtainGoLive(CStr(GoLive))

					Dim newCprops As New SubscriptionPropertiesData
					' Starts empty, so nothing reaches bellyUp unless the flag causes the folder's
					' subscriptions to be read.
					Dim subs() As SubscriptionData = CType(Array.CreateInstance(GetType(SubscriptionData), 0), SubscriptionData())
					Dim bellyUp As New List(Of Long)

					newCprops = contentAPI.GetSubscriptionPropertiesForFolder(FolderId)

					' When the folder has no subscription properties of its own, or has them with
					' BreakInheritance False, the properties are read again from the folder that
					' GetFolderInheritedFrom returns. inheritedFolderId is also the folder whose
					' subscriptions are read below. The copy saved on the content is always marked
					' BreakInheritance True, whichever folder it came from.
					If newCprops Is Nothing OrElse (newCprops IsNot Nothing AndAlso newCprops.BreakInheritance = False) Then
						inheritedFolderId = contentAPI.EkContentRef.GetFolderInheritedFrom(FolderId)
						newCprops = contentAPI.GetSubscriptionPropertiesForFolder(inheritedFolderId)
					Else
						inheritedFolderId = FolderId
					End If

					'Break inheritance, fullstop.
					newCprops.BreakInheritance = True


					' The folder's subscriptions are read, and the properties are saved on the new
					' content, only when NotifyAllFolderSubscriptions is True. When it is False
					' neither happens, and the content still gets an empty subscription list.
					If (NotifyAllFolderSubscriptions) Then
						subs = contentAPI.GetSubscriptionsForFolder(inheritedFolderId)

						'Save and failsafe the break inheritance.
						'Save the subscription seed for this content
						contentAPI.EkContentRef.UpdateSubscriptionPropertiesForContent(contID, newCprops)

						' A Nothing result is tolerated and leaves the list empty. Ids are copied
						' in array order, and duplicates are kept.
						If subs IsNot Nothing Then
							For s As Integer = 0 To subs.Length - 1
								bellyUp.Add(subs(s).Id)
							Next
						End If
					End If

					'Save the subscription list/pool for this content
					contentAPI.EkContentRef.UpdateSubscriptionsForContent(contID, bellyUp)

					' Subscribers are notified only when NotifyAllFolderSubscriptions is True and
					' the go-live time is not later than now. A missing or empty GoLive becomes
					' the current UTC time in ObtainGoLive, so it always counts as due here.
					If (DateTime.Compare(goliveDt, DateTime.UtcNow) <= 0) Then
						If (NotifyAllFolderSubscriptions) Then
							contentAPI.EkContentRef.NotifySubscriptionSubsystem(contID)
						End If
					End If
					retval = contID

				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
				Return retval
			End Function

			''' <summary>
			''' Same flow as the Boolean overload, but the caller supplies the subscription ids. The
			''' properties are always saved on the content, SubscriptionList is stored as given, and
			''' the alert goes out whenever the go-live time is due, whatever the list holds.
			''' </summary>
			Public Function AddContentWithWebAlert( _
				ByVal ContentTitle As String, _
				ByVal ContentComment As String, _
				ByVal ContentHtml As String, _
				ByVal SearchText As String, _
				ByVal SummaryHtml As String, _
				ByVal ContentLanguage As String, _
				ByVal FolderId As Long, _
				ByVal GoLive As Object, _
				ByVal EndDate As Object, _
				ByVal MetaInfoXml As Object, _
				ByVal XmlID As Long, _
				ByVal TemplateID As Long, _
				ByVal SubscriptionList As List(Of Long) _
			) As Long
				Dim retval As Long = 0
				Dim contID As Long = 0
				Dim inheritedFolderId As Long = 0
				Dim goliveDt As DateTime = DateTime.MinValue

				Try
					contentAPI = ContentApiInstance
					contID = contentAPI.AddContent(ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, XmlID, TemplateID)

					goliveDt = ObtainGoLive(CStr(GoLive))

					Dim newCprops As New SubscriptionPropertiesData

					newCprops = contentAPI.GetSubscriptionPropertiesForFolder(FolderId)

					If newCprops Is Nothing OrElse (newCprops IsNot Nothing AndAlso newCprops.BreakInheritance = False) Then
						inheritedFolderId = contentAPI.EkContentRef.GetFolderInheritedFrom(FolderId)
						newCprops = contentAPI.GetSubscriptionPropertiesForFolder(inheritedFolderId)
					Else
						inheritedFolderId = FolderId
					End If

					'Break inheritance, fullstop.
					newCprops.BreakInheritance = True

					'Save and failsafe the break inheritance.
					'Save the subscription seed for this content
					contentAPI.EkContentRef.UpdateSubscriptionPropertiesForContent(contID, newCprops)

					'Save the subscription list/pool for this content
					contentAPI.EkContentRef.UpdateSubscriptionsForContent(contID, SubscriptionList)

					' There is no flag in this overload: content that is due always triggers
					' NotifySubscriptionSubsystem.
					If (DateTime.Compare(goliveDt, DateTime.UtcNow) <= 0) Then
						contentAPI.EkContentRef.NotifySubscriptionSubsystem(contID)
					End If

					retval = contID

				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
				Return retval
			End Function

			''' <summary>
			''' Turns a go-live string into a DateTime. An empty or Nothing string gives
			''' DateTime.UtcNow, so callers treat the item as already live. Any parse failure is
			''' rethrown as a plain Exception with the message "Cannot read go live date", and the
			''' original exception is not attached.
			''' </summary>
			Private Function ObtainGoLive(ByVal golive As String) As DateTime
				Dim TheDate As DateTime = DateTime.MinValue
				If golive <> "" Then
					Try
						' Convert.ToDateTime parses with the current culture, so the same day and
						' month text can be read differently under different server cultures.
						TheDate = Convert.ToDateTime(golive)
					Catch ex As Exception
						Throw New Exception("Cannot read go live date")
					End Try
				Else
					TheDate = DateTime.UtcNow
				End If
				Return TheDate
			End Function

			Public Function AddContent(ByVal ContentTitle As String, _
																ByVal ContentComment As String, _
																ByVal ContentHtml As String, _
																ByVal SearchText As String, _
																ByVal SummaryHtml As String, _
																ByVal ContentLanguage As String, _
																ByVal FolderId As Long, _
																ByVal GoLive As Object, _
																ByVal EndDate As Object, _
																ByVal MetaInfoXml As Object, _
																ByVal ContentID As Long _
																) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.AddContent(ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, ContentID)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			Public Function AddContent(ByVal ContentTitle As String, _
																ByVal ContentComment As String, _
																ByVal ContentHtml As String, _
																ByVal SearchText As String, _
																ByVal SummaryHtml As String, _
																ByVal ContentLanguage As String, _
																ByVal FolderId As Long, _
																ByVal GoLive As Object, _
																ByVal EndDate As Object, _
																ByVal MetaInfoXml As Object, _
																ByVal XmlID As Long, _
																ByVal TemplateID As Long _
																) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.AddContent(ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, XmlID, TemplateID)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			Public Function AddContent(ByVal ContentTitle As String, _
																ByVal ContentComment As String, _
																ByVal ContentHtml As String, _
																ByVal SearchText As String, _
																ByVal SummaryHtml As String, _
																ByVal ContentLanguage As String, _
																ByVal FolderId As Long, _
																ByVal GoLive As Object, _
																ByVal EndDate As Object, _
																ByVal MetaInfoXml As Object, _
																ByVal XmlID As Long, _
																ByVal TemplateID As Long, _
																ByVal CleanHtml As Boolean _
																) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.AddContent(ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, XmlID, TemplateID, CleanHtml)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>Checks out an existing content</summary>
			''' <param name="ContentId">Id of the content to be checked out.</param>
			Public Function CheckOutContent(ByVal ContentId As Long) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.CheckOutContentById(ContentId)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Copy Content To Folder</summary>
			''' <param name="Id">ContentId</param>
			''' <param name="FID">FolderId</param>
			''' <param name="Lang">Language</param>
			''' <param name="Publish">Publish</param>
			''' <returns>ContentData</returns>
			Public Function CopyContentToFolder(ByVal Id As String, ByVal FID As Long, ByVal Lang As String, ByVal Publish As Boolean) As ContentData
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.CopyContentToFolderById(Id, FID, Lang, Publish)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			Public Sub CreateMulticonfigEntry(ByVal content_id As Long, ByVal folder_id As Long, ByVal language_id As Integer, ByVal template_id As Long, ByVal xml_id As Long)
				Try
					contentAPI = ContentApiInstance
					contentAPI.CreateMulticonfigEntry(content_id, folder_id, language_id, template_id, xml_id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub

			''' <summary>Delete a content item by Id.</summary>
			''' <param name="Id">Content Id for an existing content item.</param>
			''' <returns>True - Can not remove a content item with requested Id.</returns>
			Public Function DeleteContentItem(ByVal Id As Long) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.DeleteContentItemById(Id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Delete Template configuration from a folder</summary>
			''' <param name="Id">Id of existing Template Configuration.</param>
			Public Sub DeleteXmlConfiguration(ByVal Id As Long)
				Try
					contentAPI = ContentApiInstance
					contentAPI.DeleteXmlConfiguration(Id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub
			''' <summary>Get the list of language accesible to add/View</summary>
			''' <param name="Id">User id</param>
			''' <returns>Array of LanguageData</returns>
			Public Function GetAddViewLanguage(ByVal Id As Long) As LanguageData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.DisplayAddViewLanguage(Id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get all the comments vote</summary>
			''' <param name="KeyId">Content Id.</param>
			''' <param name="CommentId">Comment Id.</param>
			''' <param name="RefId">Referance of the blog.</param>
			''' <param name="RefType">Referance Type.</param>
			''' <param name="UserId">User Id.</param>
			''' <param name="OrderBy">Order of output.</param>
			''' <returns>Array of Comment Data</returns>
			Public Function GetAllComments( _
					 ByVal KeyId As Long, _
					ByVal CommentId As Long, _
					ByVal RefId As Long, _
					ByVal RefType As String, _
					ByVal UserId As Long, _
					ByVal OrderBy As String _
				) As Jallavik.Cms.CommentData()

				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetAllComments(KeyId, CommentId, RefId, RefType, UserId, OrderBy)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get all templates</summary>
			''' <param name="OrderBy">order of output.</param>
			''' <returns>Array of TemplateData</returns>
			Public Function GetAllTemplates(ByVal OrderBy As String) As TemplateData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetAllTemplates(OrderBy)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			Public Function GetCommunityTemplate(type As Jallavik.Cms.Common.EkEnumeration.TemplateType) As TemplateData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetCommunityTemplate(type)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			Public Function GetAllUnassignedItemApprovals(ByVal Id As Long, ByVal ItemType As String) As ApprovalData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetAllUnassignedItemApprovals(Id, ItemType)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get configurations of a folder.</summary>
			''' <param name="OrderBy">order of output.</param>
			''' <returns>Array of XmlConfigData of the folder</returns>
			Public Function GetAllXmlConfigurations(ByVal OrderBy As String) As XmlConfigData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetAllXmlConfigurations(OrderBy)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get configurations of a folder.</summary>
			''' <param name="OrderBy">order of output.</param>
			''' <returns>Array of XmlConfigData of the folder</returns>
			Public Function GetAllXmlConfigurations(ByVal OrderBy As String, ByVal Type As Nullable(Of Jallavik.Cms.Common.EkEnumeration.XmlConfigType)) As XmlConfigData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetAllXmlConfigurations(OrderBy, Type)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get the list of Content in a Library folder.</summary>
			''' <param name="Id">Library Folder ID</param>
			''' <returns>Array of ContentData in the library folde.</returns>
			Public Function GetChildContent(ByVal Id As Long) As ContentData()
				' Defaults: not recursive, ordered by "name".
				Return GetChildContent(Id, False, "name")
			End Function
			''' <summary>Get the list of Content in a Library folder.</summary>
			''' <param name="Id">Library Folder ID</param>
			''' <param name="Recursive">True - Get list of Content resides in the child folders of a Library Folder.</param>
			''' <returns>Array of ContentData in the library folde.</returns>
			Public Function GetChildContent(ByVal Id As Long, ByVal Recursive As Boolean) As ContentData()
				Return GetChildContent(Id, Recursive, "name")
			End Function

			Public Function GetChildContent(ByVal Id As Long,
																		  ByVal Recursive As Boolean,
																		  ByVal OrderBy As String) As ContentData()
				' The shorter overloads all end here, with a PagingInfo built with 300.
				Dim infoPaging As New PagingInfo(300)
				Return GetChildContent(Id, Recursive, OrderBy, infoPaging)
			End Function


			''' <summary>Get the list of Content in a Library folder.</summary>
			''' <param name="Id">Library Folder ID</param>
			''' <param name="Recursive">True - Get list of Content resides in the child folders of a Library Folder.</param>
			''' <returns>Array of ContentData in the library folde.</returns>
			Public Function GetChildContent(ByVal Id As Long, _
																		  ByVal Recursive As Boolean, _
																		  ByVal OrderBy As String, _
																			ByVal pagingInfo As PagingInfo) As ContentData()
				' pagingInfo is dereferenced without a check, so Nothing throws
				' NullReferenceException. The Finally block still restores the user.
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetChildContentByFolderId(Id, Recursive, OrderBy, _
																										  pagingInfo.CurrentPage, _
																										  pagingInfo.TotalPages, _
																											pagingInfo.RecordsPerPage)

				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get content from content history table by Id.</summary>
			''' <param name="Id">Content History Id</param>
			''' <returns>ContentData.</returns>
			Public Function GetContentByHistory(ByVal Id As Long) As ContentData
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentByHistoryId(Id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <overloads> <summary>Get content from staging and production tale by Id.</summary> </overloads>
			''' <param name="Id">ContentId</param>
			''' <returns>ContentData</returns>
			Public Function GetContent(ByVal Id As Long) As ContentData
				' No status filter here, unlike GetContent with an explicit Published type.
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentById(Id, ContentAPI.ContentResultType.Published)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get content from staging and production tale by Id.</summary>
			''' <param name="Id">id of a content</param>
			''' <param name="Type">Staging, Published</param>
			Public Function GetContent(ByVal Id As Long, ByVal Type As ContentAPI.ContentResultType) As ContentData
				Dim data As ContentData
				Try
					contentAPI = ContentApiInstance
					data = contentAPI.GetContentById(Id, Type)
					' For a Published request, an item whose Status is "P" is returned as Nothing,
					' as if it did not exist. Other result types get the item unchanged.
					If Type = ContentAPI.ContentResultType.Published And Not data Is Nothing Then
						If data.Status = "P" Then
							data = Nothing
						End If
					End If
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
				Return data
			End Function
			''' <summary>Get content display link.</summary>
			''' <param name="ContentType">content type</param>
			''' <param name="ContentId">ContId</param>
			''' <param name="ContentLanguage">content Language</param>
			''' <param name="FolderId">Folder Id</param>
			''' <param name="host">host</param>
			''' <param name="StagingDomain">staging Domain</param>
			''' <param name="ProductionDomain">production Domain</param>
			''' <returns>Link display</returns>
			Public Function GetContentDisplayLink(ByVal ContentType As Integer, ByVal ContentId As String, ByVal ContentLanguage As String, ByVal FolderId As String, ByVal host As String, ByVal StagingDomain As String, ByVal ProductionDomain As String) As String
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentDisplayLink(ContentType, ContentId, ContentLanguage, FolderId, host, StagingDomain, ProductionDomain)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get content for editing  ContentEditData </summary>
			''' <param name="Id">CotentId</param>
			''' <returns>Jallavik.Cms.ContentEditData</returns>
			Public Function GetContentForEditing(ByVal Id As Long) As ContentEditData
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentForEditing(Id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get a list of contents based upon the passed parameters.</summary>
			''' <param name="pagedata">List of Idenfications</param>
			''' <returns>Array of ContentData</returns>
			<Obsolete("use instead: pass a ContentReportData object to the GetContentReport method.")> _
			Public Function GetContentReport(ByVal pagedata As Microsoft.VisualBasic.Collection) As ContentData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentReport(pagedata)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get a list of contents based upon the passed parameters.</summary>
			''' <param name="ContReportData">ContentReportData</param>
			''' <returns>Array of ContentData</returns>
			Public Function GetContentReport(ByVal ContReportData As ContentReportData) As ContentData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentReport(ContReportData)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>Get state information on a content item by content Id.</summary>
			''' <param name="Id">Content Id.</param>
			''' <returns>Collection</returns>
			Public Function GetContentState(ByVal Id As Long) As ContentStateData
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentState(Id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get status of an existing content item.</summary>
			''' <param name="ContentId">Id of content</param>
			''' <returns>status of content</returns>
			Public Function GetContentStatus(ByVal ContentId As Long) As String
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetContentStatusById(ContentId)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get the list of expired Contents</summary>
			''' <param name="pagedata">List of Identifications.</param>
			''' <returns>List of expired Contents.</returns>
			<Obsolete("use instead: pass the given collection info to contentReportRequestData and passing that to GetContentReport")> _
			Public Function GetExpireContent(ByVal pagedata As Microsoft.VisualBasic.Collection) As ContentData()
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetExpireContent(pagedata)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Get the domain of a contentId</summary>
			''' <param name="ContentId">Content ID</param>
			''' <returns>String.Empty as domain</returns>
			Public Function GetDomain(ByVal ContentId As Long) As String
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetDomainByContentId(ContentId)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Retrieve one or more content items by criteria in the request object.</summary>
			''' <param name="req">ContentRequest</param>
			''' <returns>Jallavik.Cms.Common.ContentResult</returns>
			Public Function GetContent(ByVal req As ContentRequest, Optional page As System.Web.UI.Page = Nothing) As Jallavik.Cms.Common.ContentResult
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.LoadContentByIds(req, page)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>Moves content to a folder</summary>
			''' <param name="cId">ContentId</param>
			''' <param name="cLanguages">Language Id</param>
			''' <param name="FID">FolderId</param>
			''' <returns>ContentData</returns>
			Public Function MoveContentToFolder(ByVal cId As String, ByVal cLanguages As String, ByVal FID As Long) As ContentData
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.MoveContentToFolderById(cId, cLanguages, FID)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary> Publishes content from a folder in CMS</summary>
			''' <param name="ContentId">Content Id</param>
			''' <param name="FolderId">Folder Id</param>
			''' <param name="ContentLanguage">CultureInfo.LCID</param>
			''' <param name="dontCreateTask">do not create task</param>
			''' <returns>Boolean</returns>
			Public Function PublishContent(ByVal ContentId As Long, ByVal FolderId As Long, ByVal ContentLanguage As Integer, ByVal dontCreateTask As String, ByVal UserID As Long, ByVal TaskTitle As String) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.PublishContentById(ContentId, FolderId, ContentLanguage, dontCreateTask, UserID, TaskTitle)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Rename a content item by Id.</summary>
			''' <param name="cId">Content Id for an existing content item.</param>
			''' <param name="title">New title for the requested content item.</param>
			Public Function RenameContent(ByVal cId As Long, ByVal title As String) As ContentData
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.RenameContentById(cId, title)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Restore content by id.</summary>
			''' <param name="Id">Content History  Id.</param>
			Public Sub RestoreHistoryContent(ByVal Id As Long)
				Try
					contentAPI = ContentApiInstance
					contentAPI.RestoreHistoryContent(Id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub
			Public Function GetContent(ByVal Id As Long, ByVal ContentType As Jallavik.Cms.Content.EkContent.ContentResultType) As ContentData
				Dim data As ContentData
				Try
					contentAPI = ContentApiInstance
					data = contentAPI.GetContentById(Id, CType(ContentType, ContentAPI.ContentResultType))
					' Same "P" filter as the ContentAPI.ContentResultType overload, applied to the
					' EkContent enumeration.
					If ContentType = Jallavik.Cms.Content.EkContent.ContentResultType.Published And Not data Is Nothing Then
						If data.Status = "P" Then
							data = Nothing
						End If
					End If
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
				Return data
			End Function
			''' <summary>Submit content for deletitng.</summary>
			''' <param name="cId">id of content.</param>
			''' <param name="fId">id of folder.</param>
			Public Function SubmitForDelete(ByVal cId As Long, ByVal fId As Long) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.SubmitForDelete(cId, fId)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Save the template configuration.</summary>                                                                                               
			''' <param name="pagedata">pagedata is collection of folder_id, default_template_id, xml_id, template_id, template_asset_id , folder_populate, inherited_configuration and enable_template</param>                   
			Public Sub UpdateXmlConfiguration(ByVal pagedata As Microsoft.VisualBasic.Collection)
				Try
					contentAPI = ContentApiInstance
					contentAPI.UpdateXmlConfiguration(pagedata)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub
			''' <summary>Save the template configuration.</summary>                                                                                               
			''' <param name="package">Xml config type</param>                   
			Public Sub UpdatexmlCollectionPackage(ByVal package As Microsoft.VisualBasic.Collection)
				Try
					contentAPI = ContentApiInstance
					contentAPI.UpdatexmlCollectionPackage(package)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub

			Public Sub UpdateFolderMultiConfig(ByVal folder_id As Long, ByVal default_xml_id As Long, ByVal template_list As Microsoft.VisualBasic.Collection, ByVal xml_list As Microsoft.VisualBasic.Collection)
				Try
					contentAPI = ContentApiInstance
					contentAPI.UpdateFolderMultiConfig(folder_id, default_xml_id, template_list, xml_list)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub
			''' <summary>Check in previously checked out existing content. Discards changes to the content since last time checking.</summary>
			''' <param name="ContentId">Id of content to be checked in.</param>
			''' <returns>True - Can undo a check out a content.</returns>
			Public Function UndoCheckout(ByVal ContentId As Long) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.UndoCheckoutById(ContentId)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			Public Function UpdateContentMetaData(ByVal ContentID As Long, ByVal MetaID As Long, ByVal MetaText As String) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.UpdateContentMetaData(ContentID, MetaID, MetaText)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>
			''' Replicate Template configuration from another folder.  New back and edit states will be set to APPROVED for all configurations.
			''' </summary>
			''' <param name="Id">The xml id of template configuration to be replicated from another folder.</param>
			''' <param name="Title">Title of the template configuration.</param>
			''' <returns>1 -Can not save the template configuration.</returns>
			<Obsolete("The recommended alternative is ReplicateXmlConfiguration(ByVal Id As Long, ByVal Title As String)")> _
			Public Function RelicateXmlConfiguration(ByVal Id As Long, ByVal Title As String) As Long
				' Obsolete name that only forwards to ReplicateXmlConfiguration, so both names
				' behave the same.
				Return ReplicateXmlConfiguration(Id, Title)
			End Function

			''' <summary>
			''' Replicate Template configuration from another folder.  New back and edit states will be set to APPROVED for all configurations.
			''' </summary>
			''' <param name="Id">The xml id of template configuration to be replicated from another folder.</param>
			''' <param name="Title">Title of the template configuration.</param>
			''' <returns>1 -Can not save the template configuration.</returns>
			Public Function ReplicateXmlConfiguration(ByVal Id As Long, ByVal Title As String) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.ReplicateXmlConfiguration(Id, Title)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>Set the attributes of the content.  # attributes -MENUTITLE, MENUIMAGE, and TASKTYPE</summary>
			''' <param name="contentEditData">Content data object</param>
			''' <returns>True - attribute was set.</returns>
			Public Function SaveContent(ByVal contentEditData As ContentEditData) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.SaveContent(contentEditData)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			Public Function AddAsset(ByVal inputStream As System.IO.Stream, ByVal assetdata As AssetUpdateData) As Long
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.AddAsset(inputStream, assetdata)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>
			''' Asset counterpart of AddContentWithWebAlert with a Boolean flag, but the steps
			''' differ. Here the folder subscriptions are always read and the properties are always
			''' saved on the new asset. NotifyAllFolderSubscriptions only decides whether
			''' subscription ids are stored and whether the alert is sent.
			''' </summary>
			Public Function AddAssetWithWebAlert(ByVal inputStream As System.IO.Stream, ByVal assetdata As AssetUpdateData, ByVal NotifyAllFolderSubscriptions As Boolean) As Long
				Dim retval As Long = 0
				Dim contID As Long = 0
				Dim inheritedFolderId As Long = 0
				Dim goliveDt As DateTime = DateTime.MinValue

				Try
					contentAPI = ContentApiInstance
					contID = contentAPI.AddAsset(inputStream, assetdata)

					' An empty assetdata.GoLive means now. An unreadable value throws after the
					' asset was already added.
					goliveDt = ObtainGoLive(assetdata.GoLive)

					Dim newCprops As New SubscriptionPropertiesData
					Dim subs() As SubscriptionData = CType(Array.CreateInstance(GetType(SubscriptionData), 0), SubscriptionData())
					Dim bellyUp As New List(Of Long)

					newCprops = contentAPI.GetSubscriptionPropertiesForFolder(assetdata.FolderId)

					If newCprops Is Nothing OrElse (newCprops IsNot Nothing AndAlso newCprops.BreakInheritance = False) Then
						inheritedFolderId = contentAPI.EkContentRef.GetFolderInheritedFrom(assetdata.FolderId)
						newCprops = contentAPI.GetSubscriptionPropertiesForFolder(inheritedFolderId)
					Else
						inheritedFolderId = assetdata.FolderId
					End If

					' The saved copy is always marked as breaking inheritance, whichever folder it
					' was read from.
					newCprops.BreakInheritance = True
					subs = contentAPI.GetSubscriptionsForFolder(inheritedFolderId)

					'Save the subscription seed for this content
					contentAPI.EkContentRef.UpdateSubscriptionPropertiesForContent(contID, newCprops)

					' When the flag is False, the stored list is empty even though subs was read.
					If NotifyAllFolderSubscriptions Then
						If Not subs Is Nothing Then
							For s As Integer = 0 To subs.Length - 1
								bellyUp.Add(subs(s).Id)
							Next
						End If
					End If
					'Save the subscription list/pool for this content
					contentAPI.EkContentRef.UpdateSubscriptionsForContent(contID, bellyUp)

					' Same rule as for content: notify only if the flag is set and the go-live
					' time is not in the future.
					If (DateTime.Compare(goliveDt, DateTime.UtcNow) <= 0) Then
						If NotifyAllFolderSubscriptions Then
							contentAPI.EkContentRef.NotifySubscriptionSubsystem(contID)
						End If
					End If
					retval = contID

				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
				Return retval
			End Function

			''' <summary>
			''' Asset counterpart of the SubscriptionList overload. The properties are always saved,
			''' the list is stored as given, and the alert is sent whenever the go-live time is due.
			''' </summary>
			Public Function AddAssetWithWebAlert(ByVal inputStream As System.IO.Stream, ByVal assetdata As AssetUpdateData, ByVal SubscriptionList As List(Of Long)) As Long
				Dim retval As Long = 0
				Dim contID As Long = 0
				Dim inheritedFolderId As Long = 0
				Dim goliveDt As DateTime = DateTime.MinValue

				Try
					contentAPI = ContentApiInstance
					contID = contentAPI.AddAsset(inputStream, assetdata)

					goliveDt = ObtainGoLive(assetdata.GoLive)

					Dim newCprops As New SubscriptionPropertiesData

					newCprops = contentAPI.GetSubscriptionPropertiesForFolder(assetdata.FolderId)

					If newCprops Is Nothing OrElse (newCprops IsNot Nothing AndAlso newCprops.BreakInheritance = False) Then
						inheritedFolderId = contentAPI.EkContentRef.GetFolderInheritedFrom(assetdata.FolderId)
						newCprops = contentAPI.GetSubscriptionPropertiesForFolder(inheritedFolderId)
					Else
						inheritedFolderId = assetdata.FolderId
					End If

					' Same as the Boolean overload: the copy saved on the asset always has
					' BreakInheritance True.
					newCprops.BreakInheritance = True

					'Save the subscription seed for this content
					contentAPI.EkContentRef.UpdateSubscriptionPropertiesForContent(contID, newCprops)

					'Save the subscription list/pool for this content
					contentAPI.EkContentRef.UpdateSubscriptionsForContent(contID, SubscriptionList)

					If (DateTime.Compare(goliveDt, DateTime.UtcNow) <= 0) Then
						contentAPI.EkContentRef.NotifySubscriptionSubsystem(contID)
					End If

					retval = contID

				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
				Return retval
			End Function

			Public Function EditAsset(ByVal inputStream As System.IO.Stream, ByVal assetdata As AssetUpdateData) As Boolean
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.EditAsset(inputStream, assetdata)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			Public Function GetList(ByVal criteria As Criteria(Of ContentProperty)) As List(Of ContentData)
				' Defaults to not folder-recursive.
				Return GetList(criteria, False)
			End Function

			Public Function GetList(ByVal criteria As Criteria(Of ContentProperty), ByVal folderRecursive As Boolean) As List(Of ContentData)
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.GetList(criteria, folderRecursive)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
		End Class

		''' <summary>
		''' Rating calls over the same content API, with the same Try/Finally reset as Content.
		''' </summary>
		Public Class ContentRating

			Inherits Jallavik.Cms.API.Common

			Public Sub New()

			End Sub

			'*****************************
			'*	API functions for Content Rating
			'******************************
			Public Sub GetContentRatingAddRating(ByVal contentid As Long, ByVal userid As Long, ByVal userRating As Integer, ByVal userComments As String)
				Try
					contentAPI = ContentApiInstance
					' UserId is set to the rating user for this call only. The Finally block runs
					' restoreActualUserID afterwards, even when recording the rating throws.
					contentAPI.UserId = userid
					contentAPI.EkContentRef.ContentRatingAddRating(contentid, userid.ToString(), userRating, userComments)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub

			Public Function GetContentRating(ByVal contentID As Long, ByVal currentPage As System.Web.UI.Page, ByVal key As String, ByVal Labels As ContentRatingLabels, ByVal initialGraph As ContentAPI.RatingGraphDisplayType, ByVal ratingCompleteGraph As Jallavik.Cms.ContentAPI.RatingGraphDisplayType, ByVal padding As Integer, ByVal bgColor As System.Drawing.Color, ByVal barColor As System.Drawing.Color, ByVal TextColor As System.Drawing.Color) As String
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.ecmContentRating(contentID, currentPage, key, Labels, initialGraph, ratingCompleteGraph, padding, bgColor, barColor, TextColor)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>
			''' Returns Statistical information for a Content (related to all ratings done by different users)
			''' </summary>
			''' <param name="contentID">ContentID for which rating information needs to be obtained</param>
			''' <param name="startDate">starting date to get statistics for</param>
			''' <param name="endDate">End date to search to get statistics for</param>
			''' <returns>DataSet</returns>
			Public Function GetContentRatingResults(ByVal contentID As Long, ByVal startDate As DateTime, ByVal endDate As DateTime) As DataSet
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.EkContentRef.GetContentRatingResults(contentID, startDate, endDate)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>
			''' Get an early statistics of rating for Page
			''' </summary>
			''' <param name="contentID">content id to find out ratings</param>
			''' <param name="startDate">starting date to get statistics for</param>
			''' <param name="endDate">End date to search to get statistics for</param>
			''' <returns>collection </returns>
			Public Function GetContentRatingStatistics(ByVal contentID As Long, ByVal startDate As DateTime, ByVal endDate As DateTime) As Microsoft.VisualBasic.Collection
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.EkContentRef.GetContentRatingStatistics(contentID, startDate, endDate)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function
			''' <summary>
			''' Get rating for a given content, given by a user on the same date
			''' </summary>
			''' <param name="contentid">content id</param>
			''' <param name="user_id">user id -login user id who is watching this page</param>
			''' <param name="visitor_id">visitor id</param>
			Public Function GetContentRatingStatistics(ByVal contentid As Long, ByVal user_id As Long, ByVal visitor_id As String) As Microsoft.VisualBasic.Collection
				Try
					contentAPI = ContentApiInstance
					Return contentAPI.EkContentRef.GetContentStatistics(contentid, user_id.ToString(), visitor_id)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Function

			''' <summary>
			''' Purges all Content Rating within the given start and end date range
			''' </summary>
			''' <param name="contentid">ContentID for which ratigs has to be deleted</param>
			''' <param name="startDate">start date</param>
			''' <param name="endDate">end date</param>
			Public Sub PurgeContentRatings(ByVal contentid As Long, ByVal startDate As DateTime, ByVal endDate As DateTime)
				Try
					contentAPI = ContentApiInstance
					contentAPI.EkContentRef.PurgeContentRating(contentid, startDate, endDate)
				Finally
					restoreActualUserID(CmsApi.InstanceType.Content)
				End Try
			End Sub

		End Class
	End Namespace
End Namespace
