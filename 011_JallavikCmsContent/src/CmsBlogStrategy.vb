' Sends moderation emails to CMS editors when a blog comment is pending, and publishes activity
' records for registered users' approved comments and for first-time post publishes. The comment
' hook stores the request information, blog and post link on the instance. The token helpers read
' them while building each recipient's subject and body, and the HTML helper encodes poster and
' comment values before delegating to the plain one. The publish hooks share a request-cache flag:
' the before-hook records whether the post was already published, and the after-hook then skips
' it.
Imports System.Collections.Generic
Imports System.Linq

Imports Jallavik.Cms.Activity
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.Cache
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Extensibility.Content
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Messaging
Imports Jallavik.Cms.Preferences

' <summary>
' Implements events to hook into business logic to provide support for extensibility.
' </summary>
Public Class CmsBlogStrategy
	Inherits BlogStrategy

	''' <summary>
	''' Shared by the before and after publish hooks, which both pass "CmsBlogStrategy" as the
	''' second key part.
	''' </summary>
	Private Const InitialPublishCacheKey As String = "CMSBlogStartegy_InitialPublish"

	Private _cmsMessageService As ICmsMessage = Nothing
	Protected ReadOnly Property CmsMessageService() As ICmsMessage
		Get
			If _cmsMessageService Is Nothing Then
				_cmsMessageService = Jallavik.Cms.ObjectFactory.GetCmsMessage()
			End If
			Return _cmsMessageService
		End Get
	End Property

	Private _requestInfo As EkRequestInformation = Nothing
	''' <summary>
	''' Assigned at the start of OnAfterAddBlogComment; Content, MessageHelper and the
	''' request-information tokens all read it.
	''' </summary>
	Protected Property RequestInformation As EkRequestInformation
		Get
			Return _requestInfo
		End Get
		Set(value As EkRequestInformation)
			_requestInfo = value
		End Set
	End Property

	Private _content As EkContent = Nothing
	''' <summary>
	''' Built once from RequestInformation as it is at first access; later changes to
	''' RequestInformation do not rebuild it.
	''' </summary>
	Protected ReadOnly Property Content As EkContent
		Get
			If _content Is Nothing Then
				_content = New EkContent(RequestInformation)
			End If
			Return _content
		End Get

	End Property

	Private _quickLink As String = ""

	Public Property QuickLink() As String
		Get
			Return _quickLink
		End Get
		Set(ByVal value As String)
			_quickLink = value
		End Set
	End Property

	''' <summary>
	''' Read by ReplaceNotificationValues for the blog tokens; a Nothing blog makes those tokens
	''' take BlogData defaults.
	''' </summary>
	Private _blog As BlogData = Nothing
	Public Property Blog() As BlogData
		Get
			Return _blog
		End Get
		Set(ByVal value As BlogData)
			_blog = value
		End Set
	End Property

	Private _ekmessagehelper As EkMessageHelper = Nothing
	Public ReadOnly Property MessageHelper() As EkMessageHelper
		Get
			If (_ekmessagehelper Is Nothing) Then
				_ekmessagehelper = New EkMessageHelper(RequestInformation)
			End If
			Return _ekmessagehelper
		End Get
	End Property

	Private _activityService As Activity.IActivity
	Protected ReadOnly Property ActivityService As Activity.IActivity
		Get
			If _activityService Is Nothing Then
				_activityService = ObjectFactory.GetActivity()
			End If
			Return _activityService
		End Get
	End Property

	''' <summary>
	''' Pending comments trigger moderation emails; other comments publish an activity only for
	''' registered users (UserID above zero).
	''' </summary>
	Public Overrides Sub OnAfterAddBlogComment(comment As Jallavik.Cms.BlogComment, args As Extensibility.CmsEventArgs)
		RequestInformation = args.RequestInformation

		If comment.IsPending Then
			Dim siteApi As EkSite = New EkSite(args.RequestInformation)
			Dim sitevars As Hashtable = New Hashtable()
			sitevars = siteApi.GetSiteVariables()

			' Mail goes out only when messaging is enabled and a system sender address is set.
			If sitevars("EnableMessaging") = 1 AndAlso sitevars("SystemEmail") <> "" Then
				Dim user As New EkUserRW(args.RequestInformation)


				Dim cmsUserList As List(Of UserData) = New List(Of UserData)
				'Send an email to all the CMS users which have edit permissions on this content
				Dim userlist As List(Of Jallavik.Cms.UserData) = user.GetUserListWithPermission(comment.PostID, "content", "edit", True)
				' Drops membership accounts; if no CMS editors remain, no mail service or message
				' data is loaded.
				cmsUserList = userlist.Where(Function(s) s.IsMemberShip = False).ToList()

				If cmsUserList.Count > 0 Then
					Dim oMail As Common.EkMailService = New Common.EkMailService(args.RequestInformation)
					Dim messageDefaultData As CmsMessageDataCollection = Nothing

					Dim fromUser As New Jallavik.Cms.CommunityUserData

					' Type 19 defaults are fetched once, and the loop picks each recipient's
					' language entry from them.
					messageDefaultData = CmsMessageService.GetDefaultItemByType(19)

					' Blog and QuickLink must be set before the loop because the replacement
					' helpers read them from the instance.
					Blog = Content.GetBlogDataForPost(comment.PostID)

					QuickLink = Content.GetContentQlink(comment.PostID, Blog.BlogID)

					' An anonymous commenter gets a profile built from the comment's name and
					' email, so poster tokens still resolve.
					If comment.UserID > 0 Then
						fromUser = user.GetCommunityUserByID(comment.UserID)
					Else
						fromUser.Username = comment.DisplayName
						fromUser.DisplayName = comment.DisplayName
						fromUser.Email = comment.Email
					End If

					' One mail service is reused and its fields are overwritten on each pass;
					' recipients without an email address are skipped.
					For i As Integer = 0 To cmsUserList.Count - 1
						Dim messageDefault As CmsMessageData = messageDefaultData.FindItemForLanguage(cmsUserList(i).LanguageId)

						If cmsUserList(i).Email <> "" Then
							oMail.MailFrom = sitevars("SystemEmail")
							oMail.MailTo = cmsUserList(i).Email
							' When no template matches the recipient's language, localized
							' resource strings are used with the same replacement.
							If messageDefault IsNot Nothing Then
								oMail.MailBodyText = ReplaceHtmlNotificationValues(messageDefault.HtmlBody, fromUser, cmsUserList(i), comment)
								oMail.MailSubject = ReplaceNotificationValues(messageDefault.Subject, fromUser, cmsUserList(i), comment)
							Else
								oMail.MailBodyText = ReplaceHtmlNotificationValues(MessageHelper.GetMessage("lbl blog moderated comment body"), fromUser, cmsUserList(i), comment)
								oMail.MailSubject = ReplaceNotificationValues(MessageHelper.GetMessage("lbl blog moderated comment subject"), fromUser, cmsUserList(i), comment)
							End If
							oMail.SendMail()
						End If
					Next
				End If
			End If
		ElseIf comment.UserID > 0 Then
			Dim cmbkActivityData As ActivityData = GetBlogCommentActivity(comment, args.RequestInformation)
			ActivityService.Publish(cmbkActivityData)
		End If
	End Sub

	''' <summary>
	''' Poster fields and comment text are HTML-encoded and replaced first, so the plain pass later
	''' finds those tokens gone; the remaining poster tokens are filled unencoded.
	''' </summary>
	Private Function ReplaceHtmlNotificationValues(ByVal messagetext As String, ByVal poster As CommunityUserData, ByVal user As UserData, ByVal comment As BlogComment) As String
		If poster IsNot Nothing Then
			messagetext = messagetext.Replace("@appPosterUserName@", System.Net.WebUtility.HtmlEncode(poster.Username))
			messagetext = messagetext.Replace("@appPosterDisplayName@", System.Net.WebUtility.HtmlEncode(poster.DisplayName))
			messagetext = messagetext.Replace("@appPosterEmail@", System.Net.WebUtility.HtmlEncode(poster.Email))
			messagetext = messagetext.Replace("@appPosterFirstName@", System.Net.WebUtility.HtmlEncode(poster.FirstName))
			messagetext = messagetext.Replace("@appPosterLastName@", System.Net.WebUtility.HtmlEncode(poster.LastName))
		End If
		If comment IsNot Nothing Then
			messagetext = messagetext.Replace("@appCommentMessage@", System.Net.WebUtility.HtmlEncode(comment.Message))
			messagetext = messagetext.Replace("@BlogComment.Message@", System.Net.WebUtility.HtmlEncode(comment.Message))
		End If
		Return ReplaceNotificationValues(messagetext, poster, user, comment)
	End Function

	''' <summary>
	''' Order: blog, poster, recipient, request information, then comment text and post link.
	''' comment.Message is read without a check, so comment must not be Nothing.
	''' </summary>
	Private Function ReplaceNotificationValues(ByVal messagetext As String, ByVal poster As CommunityUserData, ByVal user As UserData, ByVal comment As BlogComment) As String

		messagetext = GetBlogNotificationValues(Blog, messagetext, comment)

		messagetext = GetCommunityUserNotificationValues(poster, "Poster", messagetext)

		messagetext = GetUserNotificationValues(user, "Recipient", messagetext)

		messagetext = GetRequestInformationNotificationValues(RequestInformation, messagetext)

		messagetext = messagetext.Replace("@appCommentMessage@", comment.Message)
		messagetext = messagetext.Replace("@appPostLink@", QuickLink)

		Return messagetext
	End Function

	Private Function GetRequestInformationNotificationValues(reqInfo As Common.EkRequestInformation, ByVal messageText As String) As String
		messageText = messageText.Replace("@appAppImgPath@", reqInfo.AppImgPath)
		messageText = messageText.Replace("@appApplicationPath@", reqInfo.ApplicationPath)
		messageText = messageText.Replace("@appBuildNumber@", reqInfo.BuildNumber)
		messageText = messageText.Replace("@appHostPort@", reqInfo.HostPort)
		messageText = messageText.Replace("@appHostSSLPort@", reqInfo.HostSSLPort)
		messageText = messageText.Replace("@appHostUrl@", reqInfo.HostUrl)
		messageText = messageText.Replace("@appHttpsProtocol@", reqInfo.HttpsProtocol)
		messageText = messageText.Replace("@appRemoteHostUrl@", reqInfo.RemoteHostUrl)
		messageText = messageText.Replace("@appRemoteIP@", reqInfo.RemoteIP)
		messageText = messageText.Replace("@appSitePath@", reqInfo.SitePath)
		Return messageText
	End Function

	''' <summary>
	''' A Nothing blog becomes a new BlogData, so its tokens take that object's default values.
	''' </summary>
	Private Function GetBlogNotificationValues(blogItem As BlogData, ByVal messageText As String, Optional comment As BlogComment = Nothing) As String
		If blogItem Is Nothing Then
			blogItem = New BlogData()
		End If
		messageText = messageText.Replace("@appBlogId@", blogItem.BlogID)
		messageText = messageText.Replace("@appBlogName@", blogItem.Title)
		messageText = messageText.Replace("@appBlogTagline@", blogItem.Tagline)
		messageText = messageText.Replace("@appBlogDescription@", blogItem.Description)
		If comment IsNot Nothing Then
			messageText = messageText.Replace("@BlogComment.Id@", comment.ID)
			messageText = messageText.Replace("@BlogComment.Message@", comment.Message)
		End If
		Return messageText
	End Function

	Private Function GetCommunityUserNotificationValues(user As CommunityUserData, tokenModifier As String, ByVal messageText As String) As String
		Return GetUserNotificationValues(user, tokenModifier, messageText)
	End Function

	Private Function GetUserNotificationValues(user As UserData, tokenModifier As String, ByVal messageText As String) As String
		If user Is Nothing Then
			user = New UserData()
		End If
		messageText = messageText.Replace("@app" & tokenModifier & "Id@", user.Id)
		messageText = messageText.Replace("@app" & tokenModifier & "UserName@", user.Username)
		messageText = messageText.Replace("@app" & tokenModifier & "Avatar@", user.Avatar)
		messageText = messageText.Replace("@app" & tokenModifier & "AvatarRelative@", user.Avatar)
		messageText = messageText.Replace("@app" & tokenModifier & "DisplayName@", user.DisplayName)
		messageText = messageText.Replace("@app" & tokenModifier & "Email@", user.Email)
		messageText = messageText.Replace("@app" & tokenModifier & "FirstName@", user.FirstName)
		messageText = messageText.Replace("@app" & tokenModifier & "LastName@", user.LastName)
		messageText = messageText.Replace("@app" & tokenModifier & "Signature@", user.Signature)
		Return messageText
	End Function

	''' <summary>
	''' Records whether the post was already published so the after-hook can skip republishes;
	''' nothing is stored without request caching.
	''' </summary>
	Public Overrides Sub OnBeforePublishBlogPost(data As ContentData, args As Extensibility.CmsEventArgs)
		If args.RequestInformation.EnableRequestCache Then
			RequestCache(Of Boolean).Insert(InitialPublishCacheKey, "CmsBlogStrategy", data.IsPublished)
		End If
	End Sub

	''' <summary>
	''' Uses a service bound to this event's request information rather than the cached
	''' ActivityService property.
	''' </summary>
	Public Overrides Sub OnAfterPublishBlogPost(data As ContentData, args As Extensibility.CmsEventArgs)
		Dim postActivity As ActivityData = GetBlogPostActivity(data, args.RequestInformation)
		If postActivity IsNot Nothing Then
			ObjectFactory.GetActivity(args.RequestInformation).Publish(postActivity)
		End If
	End Sub

	Private Function GetBlogPostActivity(data As ContentData, requestInfo As Common.EkRequestInformation) As Activity.ActivityData
		Dim postActivityData As New ActivityData(7, data.Id, requestInfo.UserId)
		Dim PostCreated As Boolean = False
		If requestInfo.EnableRequestCache Then
			PostCreated = RequestCache(Of Boolean).Get(InitialPublishCacheKey, "CmsBlogStrategy")
		End If
		' Already-published posts yield no activity; with request caching off the flag stays False
		' and every publish is logged.
		If (PostCreated) Then
			Return Nothing
		End If

		If data.Path IsNot Nothing Then
			If data.Path.Contains("_g/Blog/") Then
				Dim indexBlog As Integer = data.Path.IndexOf("_g/Blog/")
				Dim scopeId As Long = 0
				' Text before "_g/Blog/" is the scope. E.g. "45_g/Blog/News/" gives scope 45 and
				' type 1; a prefix like "Root/45" fails to parse, so type 7 stays.
				Long.TryParse(data.Path.Substring(0, indexBlog), scopeId)
				If scopeId > 0 Then
					postActivityData.ScopeObjectId = scopeId

					postActivityData.ActivityTypeId = 1
				End If
			End If
		End If

		Return postActivityData
	End Function

	Private Function GetBlogCommentActivity(comment As BlogComment, requestInfo As Common.EkRequestInformation) As Activity.ActivityData
		Dim cmntActivityData As New ActivityData(8, comment.ID, comment.UserID)
		Dim cUserId As Long = requestInfo.UserId
		Dim origUserId As Long = Content.RequestInformation.UserId
		Dim origCallerId As Long = Content.RequestInformation.CallerId
		' Folder lookups run as the internal admin, unbounded by caller permissions; Finally
		' restores the original IDs even if a lookup throws.
		Content.RequestInformation.UserId = EkConstants.InternalAdmin
		Content.RequestInformation.CallerId = EkConstants.InternalAdmin
		Dim blogFolderId As Long
		Dim blogFolder As FolderData
		Try
			blogFolderId = Content.GetFolderIdForContentId(comment.PostID)
			blogFolder = Content.GetFolderById(blogFolderId)
		Finally
			Content.RequestInformation.UserId = origUserId
			Content.RequestInformation.CallerId = origCallerId
		End Try
		If blogFolder.NameWithPath.Contains("_g/Blog/") Then
			Dim indexBlog As Integer = blogFolder.NameWithPath.IndexOf("_g/Blog/")
			Dim scopeId As Long = 0
			' Unlike posts, type 2 is set whenever the path matches, so an unparsable prefix gives
			' scope 0 with type 2.
			Long.TryParse(blogFolder.NameWithPath.Substring(0, indexBlog), scopeId)
			cmntActivityData.ScopeObjectId = scopeId
			cmntActivityData.ActivityTypeId = 2
		End If

		Return cmntActivityData
	End Function

End Class
