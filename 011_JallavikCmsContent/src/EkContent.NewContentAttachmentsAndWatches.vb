Imports System.Configuration
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site

''' <summary>
''' EkContent members its own files call and none of them defines.
''' </summary>
Partial Public Class EkContent

    ''' <summary>An appSettings value read as a Boolean; defaultValue when missing or not a Boolean.</summary>
    Private Shared Function GetBooleanAppSetting(ByVal key As String, ByVal defaultValue As Boolean) As Boolean
        Dim result As Boolean
        Return If(Boolean.TryParse(ConfigurationManager.AppSettings(key), result), result, defaultValue)
    End Function

    ''' <summary>
    ''' Adds a content item (ContObj as the data layer's AddContentv2_0 reads it) when the caller may
    ''' add to its folder, and gives the new id.
    ''' </summary>
    Public Function AddNewContentv2_0(ByVal ContObj As Collection) As Long
        Dim folderId As Long = If(EkFunctions.DoesKeyExist(ContObj, "FolderID"), CLng(ContObj("FolderID")), 0)
        If Not IsAllowed(folderId, 0, "folder", "Add", 0) Then
            Throw New Exception(GetMessage("com: user does not have permission"))
        End If
        Return New EkContentRW(m_RequestInfo).AddContentv2_0(ContObj)
    End Function

    ''' <summary>Hands the content (in the request's language) to the subscription notification queue; False when web alerts are off.</summary>
    Public Function NotifySubscriptionSubsystem(ByVal contentId As Long) As Boolean
        If m_RequestInfo.DisableWebAlerts Then Return False
        Call New EkContentRW(m_RequestInfo).QueueSubscriptionNotification(contentId, m_RequestInfo.ContentLanguage)
        Return True
    End Function

    ''' <summary>Stores the reply's file attachments (their names and paths) against the reply.</summary>
    Public Sub UpdateFileAttachments(ByVal reply As EkTask)
        Call New EkContentRW(m_RequestInfo).UpdateFileAttachments(reply.TaskID, reply.FileAttachments)
    End Sub

    Public Function GetFileAttachments(ByVal replyId As Long) As FileAttachment()
        Return New EkContentRW(m_RequestInfo).GetFileAttachments(replyId)
    End Function

    ''' <summary>The user's (or, with groupId above 0, the group's) watch of the object.</summary>
    Public Function GetWatch(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal userId As Long, ByVal groupId As Long) As ObjectWatch
        Return New EkContentRW(m_RequestInfo).GetWatch(targetId, targetType, userId, groupId)
    End Function

    ''' <summary>Sets the watch of the object to watchType; an unsubscribing type removes it.</summary>
    Public Sub AddWatch(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal userId As Long, ByVal groupId As Long, ByVal watchType As EkEnumeration.NotificationType)
        Call New EkContentRW(m_RequestInfo).AddWatch(targetId, targetType, userId, groupId, watchType)
    End Sub

    ''' <summary>Mails the users who watch the reply's topic (not its author) that a post was added.</summary>
    Public Sub NotifyWatchUsersforPost(ByVal reply As EkTask)
        MailWatchers(reply.ContentID, EkEnumeration.CMSObjectTypes.Content, reply.CreatedByUserID, reply.ContentTitle, reply.Description)
    End Sub

    ''' <summary>Mails the users who watch the commented content (not the commenter).</summary>
    Public Sub NotifyWatchUsersforComment(ByVal comment As EkTask)
        MailWatchers(comment.ContentID, EkEnumeration.CMSObjectTypes.Content, comment.CreatedByUserID, comment.ContentTitle, comment.Description)
    End Sub

    ''' <summary>Mails the users who watch the blog (its folder) that a post was published.</summary>
    Private Sub NotifyWatchUsersforBlog(ByVal blogId As Long, ByVal post As BlogPostData)
        MailWatchers(blogId, EkEnumeration.CMSObjectTypes.Folder, m_RequestInfo.UserId, post.Title, post.QuickLink)
    End Sub

    Private Sub MailWatchers(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal authorId As Long, ByVal subject As String, ByVal text As String)
        Dim siteVariables As Hashtable = New EkSite(m_RequestInfo).GetSiteVariables()
        If Not CBool(siteVariables("EnableMessaging")) OrElse String.IsNullOrEmpty(Convert.ToString(siteVariables("SystemEmail"))) Then Return
        For Each email As String In New EkContentRW(m_RequestInfo).GetWatcherEmails(targetId, targetType, authorId)
            If EkFunctions.IsEmailFormatValid(email) Then
                Dim mail As New EkMailService(m_RequestInfo)
                mail.MailFrom = Convert.ToString(siteVariables("SystemEmail"))
                mail.MailTo = email
                mail.MailSubject = subject
                mail.MailBodyText = text
                mail.SendMail()
            End If
        Next
    End Sub

    ''' <summary>The user name as shown: bare, or name@domain for directory users.</summary>
    Private Function DisplayUserName(ByVal Name As String, ByVal Domain As String, ByVal uType As Long) As String
        Dim siteVariables As Hashtable = New EkSite(m_RequestInfo).GetSiteVariables()
        Dim adType As Long = CLng(siteVariables("ADAuthentication"))
        If (adType <> 1 AndAlso adType <> 2) OrElse String.IsNullOrEmpty(Domain) Then Return Name
        If adType = 1 AndAlso Not CBool(siteVariables("ADIntegration")) AndAlso uType = 1 Then Return Name
        If Name.Contains("_@_") Then Return Name
        Return Name & "@" & Domain
    End Function

    ''' <summary>The site's email templates of a type, one per language.</summary>
    Public Function GetNotifyMessagesByType(ByVal type As EkEnumeration.EmailMessageTypes) As EmailMessagesData
        Dim criteria As New Criteria(Of EmailMessageProperty)()
        criteria.AddFilter(EmailMessageProperty.Type, CriteriaFilterOperator.EqualTo, CLng(type))
        Return New EmailMessagesData(New EmailMessages(m_RequestInfo).GetEmailMessageList(criteria))
    End Function

    ''' <summary>
    ''' Fills a board notification template: @appTopicTitle@, @appTopicId@, @appRecipient*@,
    ''' @appHostUrl@, @appPostMessage@, @appPoster*@ (anonymous when the post is) and @appPostUrl@.
    ''' </summary>
    Private Function ReplaceBoardNotificationValues(ByVal board As DiscussionBoard, ByVal text As String, ByVal recipient As UserData, ByVal reply As EkTask, ByVal html As Boolean) As String
        Dim anonymous As Boolean = reply.CreatedByUserID <= 0 OrElse String.Equals(reply.CommentDisplayName, "anonymous", StringComparison.OrdinalIgnoreCase)
        Dim postUrl As String = reply.URLpath & If(reply.URLpath.Contains("?"), "&", "?") & "boardid=" & board.Id & "&g=posts&t=" & reply.ContentID
        Return text.Replace("@appTopicTitle@", reply.ContentTitle) _
            .Replace("@appTopicId@", reply.ContentID.ToString()) _
            .Replace("@appRecipientDisplayName@", recipient.DisplayName) _
            .Replace("@appRecipientId@", recipient.Id.ToString()) _
            .Replace("@appRecipientFirstName@", recipient.FirstName) _
            .Replace("@appRecipientLastName@", recipient.LastName) _
            .Replace("@appRecipientEmail@", recipient.Email) _
            .Replace("@appHostUrl@", reply.HostURL) _
            .Replace("@appPostMessage@", reply.Description) _
            .Replace("@appPosterId@", If(anonymous, "0", reply.CreatedByUserID.ToString())) _
            .Replace("@appPosterDisplayName@", If(anonymous, "Anonymous", reply.CommentDisplayName)) _
            .Replace("@appPostUrl@", postUrl)
    End Function

    ''' <summary>Orders blog teasers newest first by their go-live date.</summary>
    Private Class contentComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Return Date.Compare(CType(y, ContentBase).GoLiveDate, CType(x, ContentBase).GoLiveDate)
        End Function
    End Class
End Class

