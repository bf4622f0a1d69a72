Imports Jallavik.Cms.Activity
Imports Jallavik.Cms.Common.Cache
Imports Jallavik.Cms.Extensibility.Content
Imports Jallavik.Cms.ObjectFactory

' <summary>
' Implements events to hook into business logic to provide support for
' extensibility.
' </summary>
Public Class CmsContentStrategy
	Inherits Extensibility.ContentStrategy
	Private Const InitialPublishCacheKey As String = "CMSContentStartegy_InitialPublish"

	Public Overrides Sub OnBeforePublishContent(contentData As ContentData, eventArgs As Extensibility.CmsEventArgs)
		If eventArgs.RequestInformation.EnableRequestCache Then
			' Stores the published state before publishing. GetContentActivity uses it to tell
			' a first publish from an update.
			RequestCache(Of Boolean).Insert(InitialPublishCacheKey, "CmsContentStrategy", contentData.IsPublished)
		End If
	End Sub

	Public Overrides Sub OnAfterPublishContent(data As ContentData, eventArgs As Extensibility.CmsEventArgs)
		If data IsNot Nothing Then
			Dim activitySvc As Activity.IActivity = GetActivity(eventArgs.RequestInformation)
			Dim contentActivity As ActivityData = GetContentActivity(data, eventArgs.RequestInformation)
			If contentActivity IsNot Nothing Then
				activitySvc.Publish(contentActivity)
			End If

			' because we have multiple items cached per content. This is a quick fix until
			' we get the fine-grained control in the cache manager.
			Dim cacheKey As String = String.Format("Segment:Jallavik:Content:Lang:{0}:ObjectId:" & data.Id, data.LanguageId)

			' For example, language 1033 and id 42 give
			' "Segment:Jallavik:Content:Lang:1033:ObjectId:42". This runs even when no
			' activity was published.
			Context.Cache.Invalidate(cacheKey)
			Context.Cache.Invalidate(cacheKey & ":meta:True")
		End If
	End Sub

	Public Overrides Sub OnAfterAddContent(data As ContentData, eventArgs As Extensibility.CmsEventArgs)
	End Sub

	Private Function GetContentActivity(data As ContentData, requestInfo As Common.EkRequestInformation) As Activity.ActivityData
		Dim contentActivity As Activity.ActivityData = Nothing
		Dim ctUpdated As Boolean = False
		'Exclude Site Map Settings, Menu and Navigation from Activity
		If data.Path.Contains("_meta_/") Then
			Return Nothing
		End If

		If requestInfo.EnableRequestCache Then
			' True means the content was already published, so the update type ids (21, 12, 6)
			' replace 20, 11 and 5.
			ctUpdated = RequestCache(Of Boolean).Get(InitialPublishCacheKey, "CmsContentStrategy")
		End If

		' Content types outside this list produce no activity, and Nothing is returned.
		If data.ContType = 8 Or data.ContType = 1 _
			Or data.ContType = 104 Or data.ContType = 2 _
			Or (data.ContType >= 100 And data.ContType <= 1099) Then
			contentActivity = New ActivityData(20, data.Id, requestInfo.UserId)
			If ctUpdated Then
				contentActivity.ActivityTypeId = 21
			End If
			' determine scope for activity based on path
			If data.Path.Contains("/Workspace/") Or data.Path.Contains("/Photos/") Then
				Dim tempRef As EkContent = New EkContent(requestInfo)
				' "_u" is tested before "_g", so a path containing both is scoped as a
				' workspace. A non-numeric prefix leaves the activity unscoped.
				If data.Path.Contains("_u") Then
					' Scope activity to the WS folder in case we decide to add other folders under the Workspace folder
					Dim indexWS As Integer = data.Path.IndexOf("_u")
					Dim startWS As Integer = data.Path.LastIndexOf("/"c, indexWS) + 1
					Dim scopeId As Long = 0
					Long.TryParse(data.Path.Substring(startWS, indexWS - startWS), scopeId)
					If scopeId > 0 Then
						contentActivity.ScopeObjectId = scopeId
						If ctUpdated Then
							contentActivity.ActivityTypeId = 12
						Else
							contentActivity.ActivityTypeId = 11
						End If
					End If
				ElseIf data.Path.Contains("_g") Then
					' Scope activity to the Photos folder in case we decide to add other folders under the Photos folder
					Dim indexPhotosSubFolder As Integer = data.Path.IndexOf("_g")
					Dim startPhotosSubFolder As Integer = data.Path.LastIndexOf("/"c, indexPhotosSubFolder) + 1
					Dim scopeId As Long = 0
					Long.TryParse(data.Path.Substring(startPhotosSubFolder, indexPhotosSubFolder - startPhotosSubFolder), scopeId)
					If scopeId > 0 Then
						contentActivity.ScopeObjectId = scopeId
						If ctUpdated Then
							contentActivity.ActivityTypeId = 6
						Else
							contentActivity.ActivityTypeId = 5
						End If
					End If
				End If
			End If
		End If
		Return contentActivity
	End Function

End Class
