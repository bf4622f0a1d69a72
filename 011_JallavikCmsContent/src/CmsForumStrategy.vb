' Publishes activity records when forum topics and replies are added, scoping each one to a
' community group when its topic belongs to one. Each after-add hook builds the activity,
' publishes it through a lazily created service, then calls the base hook.
Imports Jallavik.Cms.Activity
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Extensibility.Content
Imports Jallavik.Cms.ObjectFactory


' <summary>
' Implements events to hook into business logic to provide support for
' extensibility.
' </summary>
Public Class CmsForumStrategy
	Inherits Extensibility.ForumStrategy

	Private _activityService As IActivity
	''' <summary>
	''' The service is created with the request information of the first call and reused for later
	''' calls on this instance.
	''' </summary>
	Protected ReadOnly Property ActivityService(ByVal requestInfo As Common.EkRequestInformation) As IActivity
		Get
			If _activityService Is Nothing Then
				_activityService = ObjectFactory.GetActivity(requestInfo)
			End If
			Return _activityService
		End Get
	End Property

	Public Overrides Sub OnAfterAddTopic(topic As DiscussionTopic, eventArgs As Extensibility.CmsEventArgs)
		Dim topicActivity As ActivityData = GetForumPostActivity(topic, eventArgs.RequestInformation)
		ActivityService(eventArgs.RequestInformation).Publish(topicActivity)
		MyBase.OnAfterAddTopic(topic, eventArgs)
	End Sub

	Public Overrides Sub OnAfterAddTopicReply(topicReply As TaskData, eventArgs As Extensibility.CmsEventArgs)
		Dim replyActivity As ActivityData = GetForumReplyActivity(topicReply, eventArgs.RequestInformation)
		If replyActivity IsNot Nothing Then
			ActivityService(eventArgs.RequestInformation).Publish(replyActivity)
		End If
		MyBase.OnAfterAddTopicReply(topicReply, eventArgs)
	End Sub

	Private Function GetForumPostActivity(topic As DiscussionTopic, requestInfo As Common.EkRequestInformation) As Activity.ActivityData
		' Type 9 by default; a nonzero group ID switches it to type 3 scoped to that group.
		Dim topicActivityData As New ActivityData(9, topic.Id, topic.UserId)

		Dim contentApi As New EkContent(requestInfo)

		Dim communityGroupId As Long = contentApi.GetCommunityGroupIdForTopic(topic.Id)

		If communityGroupId <> 0 Then ' this is a group discussion topic
			topicActivityData.ActivityTypeId = 3
			topicActivityData.ScopeObjectId = communityGroupId
		End If

		Return topicActivityData
	End Function

	Private Function GetForumReplyActivity(topicReply As TaskData, requestInfo As Common.EkRequestInformation) As Activity.ActivityData

		' Attributed to the reply's creator; the group lookup passes ContentID as the topic ID,
		' and a nonzero group switches it to type 4.
		Dim replyActivityData As New ActivityData(10, topicReply.TaskID, topicReply.CreatedByUserID)

		Dim contentApi As New EkContent(requestInfo)

		Dim communityGroupId As Long = contentApi.GetCommunityGroupIdForTopic(topicReply.ContentID)

		If communityGroupId <> 0 Then ' this is a reply in a group discussion topic
			replyActivityData.ActivityTypeId = 4
			replyActivityData.ScopeObjectId = communityGroupId
		End If

		' don't log anonymous replies in general forums
		If topicReply.CommentDisplayName.ToLower() = "anonymous" AndAlso communityGroupId = 0 Then
			' Anonymous replies inside group topics are still logged; the name comparison ignores
			' case, so "Anonymous" matches too.
			Return Nothing
		End If

		Return replyActivityData
	End Function

End Class
