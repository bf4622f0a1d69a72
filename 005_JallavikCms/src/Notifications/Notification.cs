/*
 * Turns site activities into per-user notifications and turns email replies back into site
 * content. Send prepares templated messages for an activity and drops the activity if a template
 * still holds @token@ markers. It then posts the activity to streams, pages through the subscribed
 * users and hands each message to the notification agent each user is set to. ProcessActivityReply
 * and ProcessGroupEmail look up the sender by email and switch the shared RequestInformation to
 * that user or the internal admin, then add a message board post, blog comment, forum reply,
 * activity comment or group document. Site settings and services are created lazily from
 * RequestInformation, so it must be set before use.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Core;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Framework;
using Jallavik.Cms.User;
using Jallavik.Cms.Messaging;
using Jallavik.Cms.Notifications.Provider;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Messaging.MessageFormatting;
using Jallavik.Cms.Community;
using Jallavik.Cms.Content;
using System.Text.RegularExpressions;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Per-instance state is the Messages collection from the last Send and the settings and
    /// services cached on first use, each tied to the RequestInformation current at that moment.
    /// </summary>
    public class Notification : CmsBusinessObject, INotification
    {
        #region Constructor

        /// <summary>
        /// Leaves RequestInformation unset, so it must be assigned before any call that uses
        /// settings or services.
        /// </summary>
        public Notification()
        {
        }

        /// <summary>
        /// The request context supplies the user identity, languages and host and site paths used
        /// throughout; several methods overwrite its UserId and CallerId.
        /// </summary>
        public Notification(EkRequestInformation requestInformation)
        {
            RequestInformation = requestInformation;
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// A collection of message data containers containing each settings message body and language.
        /// </summary>
        public CmsMessageDataCollection Messages
        {
            get
            {
                // Replaced on every Send(ActivityData) call; the per-recipient loop picks each
                // user's language version from this property.
                return _messages;
            }
            set
            {
                _messages = value;
            }
        }

        private ISiteSetting SiteSettings
        {
            get
            {
                // Built once from the RequestInformation present at first use; reassigning
                // RequestInformation later, as ProcessGroupEmail does, does not rebuild it.
                if (_siteSetting == null)
                {
                    // Throws InvalidObjectException when no request context has been supplied.
                    if(RequestInformation == null)
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");

                    _siteSetting = ObjectFactory.GetSiteSetting(RequestInformation);
                }

                return _siteSetting;
            }
        }

        /// <summary>
        /// IActivityStream service
        /// </summary>
        protected IActivityStream ActivityStreamService
        {
            get
            {
                // Same lazy pattern as SiteSettings; the missing-context case goes through
                // EkException.ThrowException rather than a direct throw.
                if (_activityStreamService == null)
                {
                    if (RequestInformation == null)
                        EkException.ThrowException(new InvalidOperationException("RequestInformation must be set before using this class."));

                    _activityStreamService = ObjectFactory.GetActivityStream(RequestInformation);
                }
                return _activityStreamService;
            }
        }

        /// <summary>
        /// IActivity service
        /// </summary>
        protected IActivity ActivityService
        {
            get
            {
                // Cached on first access and reused by both Send paths, for template preparation
                // and the fallback message lookup.
                if (_activityService == null)
                {
                    if (RequestInformation == null)
                        EkException.ThrowException(new InvalidOperationException("RequestInformation must be set before using this class."));

                    _activityService = ObjectFactory.GetActivity(RequestInformation);
                }
                return _activityService;
            }
        }

        /// <summary>
        /// INotificationPreference service
        /// </summary>
        protected INotificationPreference PreferenceService
        {
            get
            {
                // Cached per instance; supplies the pages of subscribers for an activity during
                // Send.
                if (_preferenceService == null)
                {
                    if (RequestInformation == null)
                        EkException.ThrowException(new InvalidOperationException("RequestInformation must be set before using this class."));

                    _preferenceService = ObjectFactory.GetNotificationPreference(RequestInformation);
                }
                return _preferenceService;
            }
        }

        /// <summary>
        /// Indicates whether the notification reply message is prepended to the new message.
        /// </summary>
        public bool IsNotificationReplyMessagePrepended
        {
            get
            {
                // A setting row that does not exist reads as false rather than failing.
                SiteSettingData settings = SiteSettings.GetItem(NotificationReplyMessagePrependedSettingId);
                if (settings == null)
                {
                    return false;
                }

                return settings.GetBoolValue();
            }
            set
            {
                SiteSettingData settings = SiteSettings.GetItem(NotificationReplyMessagePrependedSettingId);
                if (settings == null)
                {
                    // When no row exists yet, a new one is built so that Update creates the
                    // setting.
                    settings = new SiteSettingData(NotificationReplyMessagePrependedSettingId, value.ToString());
                }
                // Stored as bool.ToString(), so the saved text is "True" or "False", which
                // GetBoolValue reads back.
                settings.Value = value.ToString();

                SiteSettings.Update(settings);
            }
        }

        /// <summary>
        /// Indicates whether the  notification of service pack updates are disabled.
        /// </summary> 
        public bool IsDisableNotificationOfServicePackUpdate
        {
            get
            {
                // Same read rule as the reply-prepend flag: a missing row means false.
                SiteSettingData settings = SiteSettings.GetItem(DisableNotificationOfServicePackUpdateSettingId);

                if (settings == null)
                {
                    return false;
                }

                return settings.GetBoolValue();
            }
            set
            {
                SiteSettingData settings = SiteSettings.GetItem(DisableNotificationOfServicePackUpdateSettingId);
                if (settings == null)
                {
                    // Creates the row when absent so the first write succeeds.
                    settings = new SiteSettingData(DisableNotificationOfServicePackUpdateSettingId, value.ToString());
                }
                settings.Value = value.ToString();

                SiteSettings.Update(settings);
            }
        }
        #endregion
        #region Public Methods

        /// <summary>
        /// Processes activity email replies based on ActivityTypeId
        /// </summary>
        /// <param name="activityGuid"></param>
        /// <param name="reply"></param>
        /// <param name="fromEmail"></param>
        public void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail)
        {
            // Passes no attachment, so for activity types 5 and 6 the reply always goes to the
            // message board instead of becoming a group document.
            ProcessActivityReply(activityGuid, reply, fromEmail, null, string.Empty);
        }

        /// <summary>
        /// Creates a new version of a document from a notification reply
        /// </summary>
        /// <param name="activityGuid"></param>
        /// <param name="reply"></param>
        /// <param name="fromEmail"></param>
        /// <param name="document"></param>
        /// <param name="documentTitle"></param>
        public void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail, byte[] document, string documentTitle)
        {
            // An unknown guid only logs a warning; nothing is thrown and nothing is posted.
            ActivityData activity = GetActivity(activityGuid);
            if (activity != null)
            {

                // The sender is matched by email address, and the first user returned with that
                // address is taken.
                UserData user = GetUser(fromEmail);
                if (user != null)
                {
                    // Later calls act as the replying user, but GetTask, AddBlogComment and
                    // AddForumTopicReply reset these ids to the internal admin and pass the
                    // author's id explicitly instead.
                    RequestInformation.UserId = user.Id;
                    RequestInformation.CallerId = user.Id;

                    // Groups of numeric activity type ids pick the reply target. For example, type
                    // 3 passes activity.ObjectId as both topic and post id to AddForumTopicReply,
                    // and any id not listed becomes an activity comment.
                    switch ((int)activity.ActivityTypeId)
                    {
                        case 11:
                        case 12:
                        case 20:
                        case 21:
                            DoMessageBoardPost(activity.ObjectId, EkEnumeration.MessageBoardObjectType.NotSpecified, reply, user.Id);
                            break;
                        case 5:
                        case 6:
                            // With an attachment, the reply becomes a document in the activity's
                            // group, with the reply text as teaser. When no group is found (id 0
                            // or less), nothing is stored and nothing is logged.
                            if (document != null)
                            {
                                long groupId = ObjectFactory.GetCommunityGroup().GetGroupIdForActivity(activity);
                                if (groupId > 0)
                                {
                                    ProcessGroupEmail(groupId, reply, fromEmail, document, documentTitle);
                                }
                            }
                            else
                            {
                                // Without an attachment these types fall back to a message board
                                // post on the activity object.
                                DoMessageBoardPost(activity.ObjectId, EkEnumeration.MessageBoardObjectType.NotSpecified, reply, user.Id);
                            }
                            break;
                        case 13:
                        case 14:
                        case 15:
                        case 16:
                        case 17:
                        case 18:
                            // Content type makes DoMessageBoardPost treat ObjectId as a board
                            // entry and re-target the post to that entry's content.
                            DoMessageBoardPost(activity.ObjectId, EkEnumeration.MessageBoardObjectType.Content, reply, user.Id);
                            break;
                        case 1:
                        case 7:
                            AddBlogComment(activity.ObjectId, reply, user.Id);
                            break;
                        case 2:
                        case 8:
                            // For these types ObjectId is a task id; the comment goes to the blog
                            // post named by the task's ContentID, and a missing task drops the
                            // reply without a log entry.
                            EkTask blogTask = GetTask(activity.ObjectId);
                            if (blogTask != null)
                            {
                                AddBlogComment(blogTask.ContentID, reply, user.Id);
                            }
                            break;
                        case 3:
                        case 9:
                            // The activity object is used as both the topic and the post being
                            // replied to.
                            AddForumTopicReply(activity.ObjectId, activity.ObjectId, reply, user.Id);
                            break;
                        case 4:
                        case 10:
                            // ObjectId is a task here: the topic comes from the task's ContentID,
                            // while the post id stays the activity object id.
                            EkTask forumTask = GetTask(activity.ObjectId);
                            if (forumTask != null)
                            {
                                AddForumTopicReply(forumTask.ContentID, activity.ObjectId, reply, user.Id);
                            }
                            break;

                        default:
                            // Fallback: the reply is stored against the activity's own Id, not its
                            // ObjectId, with the sender as author.
                            IActivityComment activityCommentService = ObjectFactory.GetActivityComment();
                            ActivityCommentData activityComment = new ActivityCommentData();
                            activityComment.ActivityId = activity.Id;
                            activityComment.Comment = reply;
                            activityComment.UserId = user.Id;
                            activityCommentService.Add(activityComment);
                            break;
                    }
                }
                else
                {
                    Log.WriteWarning("User not found: " + fromEmail);
                }
            }
            else
            {
                Log.WriteWarning("Activity not found: " + activityGuid.ToString());
            }
        }

        /// <summary>
        /// Posts a message to the message board for a group
        /// </summary>
        /// <param name="communityGroupId"></param>
        /// <param name="message"></param>
        public void ProcessGroupEmail(long communityGroupId, string message, string fromEmail)
        {

            // Start and end logging wrap the body in try/finally, so the end entry is written even
            // when an exception escapes to the caller.
            Log.WriteStartMethod();
            try
            {
                UserData user = GetUser(fromEmail);
                if (user != null)
                {
                    // Only Member or Owner status may post; any other status, including
                    // non-membership, only logs a warning.
                    EkEnumeration.GroupMemberStatus status = ObjectFactory.GetCommunityGroup().GetGroupMemberStatus(communityGroupId, user.Id);
                    if (status == EkEnumeration.GroupMemberStatus.Member || status == EkEnumeration.GroupMemberStatus.Owner)
                    {
                        // The group id serves as the board object id with the Group object type.
                        DoMessageBoardPost(communityGroupId, EkEnumeration.MessageBoardObjectType.Group, message, user.Id);
                    }
                    else
                    {
                        Log.WriteWarning("Notification.ProcessGroupEmail: User does not have permission to write to group: " + user.Username);
                    }
                }
                else
                {
                    Log.WriteWarning("Notification.ProcessGroupEmail: User not found: " + fromEmail);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Handles document uploads from Groups Email notifications
        /// </summary>
        /// <param name="communityGroupId"></param>
        /// <param name="message"></param>
        /// <param name="fromEmail"></param>
        /// <param name="document"></param>
        /// <param name="documentName"></param>
        public void ProcessGroupEmail(long communityGroupId, string message, string fromEmail, byte[] document, string documentName)
        {

            Log.WriteStartMethod();
            try
            {
                UserData user = GetUser(fromEmail);
                if (user != null)
                {
                    // Same membership gate as the plain-text overload, checked before any
                    // authentication change.
                    EkEnumeration.GroupMemberStatus status = ObjectFactory.GetCommunityGroup().GetGroupMemberStatus(communityGroupId, user.Id);
                    if (status == EkEnumeration.GroupMemberStatus.Member || status == EkEnumeration.GroupMemberStatus.Owner)
                    {
                        //Set userid and authentication info on the requestInformation object.
                        new EkUser(this.RequestInformation).SetAuthenticationCookie(user);
                        // Setting the auth cookie first and then re-reading the request context
                        // makes the content API below run as the sender. Lazily cached services
                        // keep the context they were built with.
                        RequestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                        EkContent objContent = new EkContent(RequestInformation);
                        long folderId = 0;
                        // Finds the group's workspace taxonomy by a path built from the group id;
                        // for group 42 the path is "\42\workspace".
                        long taxonomyId = objContent.GetTaxonomyIdByPath(@"\" + communityGroupId + "\\workspace", 2);

                        // Loads only the taxonomy node itself (no items, no counts, depth 1) to
                        // read the folder it is bound to.
                        TaxonomyRequest folderRequest = new TaxonomyRequest();
                        folderRequest.TaxonomyLanguage = objContent.RequestInformation.DefaultContentLanguage;
                        folderRequest.TaxonomyId = taxonomyId;
                        folderRequest.TaxonomyType = EkEnumeration.TaxonomyType.Content;
                        folderRequest.IncludeItems = false;
                        folderRequest.ReadCount = false;
                        folderRequest.Depth = 1;
                        folderId = objContent.LoadTaxonomy(ref folderRequest).FolderId;

                        //Look for existing document
                        ContentData existingContent = objContent.GetContentByTitle(documentName, folderId);

                        //Setup for Add/Edit API
                        AssetUpdateData asset = null;

                        // A same-titled item in that folder gets a new version that keeps its
                        // teaser and metadata; otherwise a new asset is created with the email
                        // text as teaser.
                        if (existingContent != null)
                        {
                            asset = CreateEditAssetData(documentName, folderId, taxonomyId, existingContent);
                        }
                        else
                        {
                            asset = CreateAddAssetData(documentName, folderId, taxonomyId, message);
                        }

                        //Open a stream on the document bytes to send to the API
                        using (var fileStream = new System.IO.MemoryStream(document))
                        {

                            // Both API calls read the attachment from the in-memory stream, which
                            // is disposed once the call returns.
                            if (existingContent != null)
                            {
                                objContent.EditAsset(fileStream, asset);
                                Log.WriteInfo("Group Document updated from email: " + existingContent.Id);
                            }
                            else
                            {
                                long newAssetId = objContent.AddAsset(fileStream, asset, true);
                                Log.WriteInfo("Group Document added from email: " + newAssetId);
                            }
                        }
                    }
                    else
                    {
                        Log.WriteWarning("Notification.ProcessGroupEmail: User does not have permission to write to group: " + user.Username);
                    }
                }
                else
                {
                    Log.WriteWarning("Notification.ProcessGroupEmail: User not found: " + fromEmail);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Sends all notifications that matches the activity
        /// </summary>
        /// <param name="activity"></param>
        public void Send(ActivityData activity)
        {
            // Templates are prepared per language for this activity and replace any earlier
            // collection.
            Messages = ActivityService.PrepareActivityTemplateMessages(activity);

            // With neither templates nor an activity message there is nothing to send; the method
            // returns before posting to any stream.
            if (Messages.Count == 0 && string.IsNullOrEmpty(activity.Message))
            {
                Log.WriteWarning(string.Format("No notification messages were available for the activity: {0}\r\n", activity.ActivityTypeId));
                return;
            }

            //If messages still contain tokens, item was probably deleted
            if (Messages.Count > 0)
            {
                // Only the first template is checked. The pattern matches text between two @ signs
                // made of letters, digits, dots, '^' or '@', such as "@Content.Title@". Any match
                // drops the whole activity, stream posting included.
                string messageBody = Messages[0].HtmlBody;
                Regex reg = new Regex("@([\\.0-9a-zA-Z^@]+)@");
                if (reg.Matches(messageBody).Count > 0)
                {
                    Log.WriteInfo(string.Format("Activity ignored because tokens were not replaced successfully.  Item was possibly deleted. {0}", messageBody));
                    return;
                }
            }

            // Stream posting happens before recipients are processed, so it stands even if the
            // per-user sending later fails and is only logged.
            ActivityStreamService.SendActivityToStreams(activity);
            //If no message was defined or is NULL, default to the message for the activity.
            if (Messages.Count == 0)
            {
                // Fallback builds one message per stored language row of this activity (language
                // id not 0), with an empty subject and the activity text as both the HTML and the
                // text body.
                ActivityCriteria criteria = new ActivityCriteria();
                criteria.AddFilter(ActivityProperty.ActivityId, CriteriaFilterOperator.EqualTo, activity.Id);
                criteria.AddFilter(ActivityProperty.LanguageID, CriteriaFilterOperator.NotEqualTo, 0);
                List<ActivityData> activityMessages = ActivityService.GetList(criteria);
                Messages = new CmsMessageDataCollection(RequestInformation.DefaultContentLanguage);
                foreach (ActivityData item in activityMessages)
                {
                    Messages.Add(new CmsMessageData("", "", item.Message, item.Message, item.LanguageId, -1, true));
                }
            }
            // Hands off to the private overload, which pages through subscribers.
            Send(activity, Messages);
        }

        private void Send(ActivityData activity, CmsMessageDataCollection messages)
        {
            // Any exception here stops the remaining recipients and pages and is only logged, so
            // callers never see it.
            try
            {
                string documentTitle = "";
                // The attachment is fetched once and shared by every recipient's message; null
                // means no attachment.
                byte[] document = GetDocumentForNotification(activity, out documentTitle);

                // Subscribers are fetched 500 at a time; the first page is loaded before the loop
                // starts.
                PagingInfo paging = new PagingInfo(_pageSize);
                List<UserNotificationData> userNotifications = PreferenceService.GetUserNotificationListForActivity(activity, paging);
                List<DateTime> eventDateList = new List<DateTime>();
                WebEventData webEvent = new WebEventData();
                // For type ids 25 to 28 the activity object is loaded as a web event, and its
                // start and end are kept for per-user time zone rewriting.
                switch ((int)activity.ActivityTypeId)
                {
                    case 25:
                    case 26:
                    case 27:
                    case 28:
                        var manager = ObjectFactory.GetWebEventManager();
                        webEvent = manager.GetItem(activity.ObjectId);
                        eventDateList.Add(webEvent.EventStart);
                        eventDateList.Add(webEvent.EventEnd);

                        break;
                    default:
                        break;
                }
                // Continues while CurrentPage is at most TotalPages, as read from the paging
                // object after each service call. For example, if TotalPages is 3, pages 1, 2 and
                // 3 are sent.
                while (paging.CurrentPage <= paging.TotalPages)
                {
                    foreach (UserNotificationData notificationData in userNotifications)
                    {
                        // The recipient's language selects the template version, and local copies
                        // of its subject and bodies are edited so the shared template stays
                        // unchanged.
                        CmsMessageData messageData = this.Messages.FindItemForLanguage(notificationData.User.LanguageId);
                        string htmlBody = messageData.HtmlBody;
                        string textBody = messageData.TextBody;
                        string subject = messageData.Subject;

                        switch ((int)activity.ActivityTypeId)
                        {
                            case 25:
                            case 26:
                            case 27:
                            case 28:
                                // Looks for a custom user property whose name lowercases to "time
                                // zone"; users without one get the event times as stored.
                                foreach (CustomAttribute customProperty in new EkUser(RequestInformation).GetUserCustomProperties(notificationData.User.Id))
                                {
                                    if (customProperty.Name.ToLower() == "time zone")
                                    {
                                        DateTime convertedTime = new DateTime();
                                        foreach (DateTime eventDate in eventDateList)
                                        {
                                            // For each stored event time, its ToString text is
                                            // replaced in the bodies and subject with the matching
                                            // UTC time converted to the user's zone, ignoring
                                            // case.
                                            if (eventDate == webEvent.EventStart)
                                            {
                                                convertedTime = Jallavik.Cms.Common.TimeZoneInfo.ConvertUtcToTimeZone(webEvent.EventStartUtc, Jallavik.Cms.Common.TimeZoneInfo.GetTimeZoneInfo(customProperty.Value.ToString()));
                                            }
                                            if (eventDate == webEvent.EventEnd)
                                            {
                                                convertedTime = Jallavik.Cms.Common.TimeZoneInfo.ConvertUtcToTimeZone(webEvent.EventEndUtc, Jallavik.Cms.Common.TimeZoneInfo.GetTimeZoneInfo(customProperty.Value.ToString()));
                                            }
                                            htmlBody = Regex.Replace(htmlBody, eventDate.ToString(), convertedTime.ToString(), RegexOptions.IgnoreCase);
                                            textBody = Regex.Replace(textBody, eventDate.ToString(), convertedTime.ToString(), RegexOptions.IgnoreCase);
                                            subject = Regex.Replace(subject, eventDate.ToString(), convertedTime.ToString(), RegexOptions.IgnoreCase);

                                        }
                                        // Stops after the first "time zone" property so the text
                                        // is converted only once.
                                        break;
                                    }
                                }
                                break;
                            default:
                                break;
                        }
                        NotificationMessageData notificationMessage = new NotificationMessageData(htmlBody, textBody, subject, notificationData, activity);
                        // The shared attachment and its title are copied onto every recipient's
                        // message when a document was found.
                        if (document != null)
                        {
                            notificationMessage.Document = document;
                            notificationMessage.DocumentTitle = documentTitle;
                        }
                        Send(notificationMessage);
                    }

                    // Advances the page and fetches the next batch; the loop condition then checks
                    // the new page against TotalPages.
                    paging.CurrentPage++;
                    userNotifications = PreferenceService.GetUserNotificationListForActivity(activity, paging);
                }
            }
            catch (Exception ex)
            {
                Log.WriteError("Error occured sending notifications\r\n" + ex.ToString());
            }
        }


        /// <summary>
        /// Sends a single notification based off of the agent
        /// </summary>
        /// <param name="notificationMessage"></param>
        public void Send(NotificationMessageData notificationMessage)
        {
            // The agent is chosen by the recipient's configured agent name. An unknown name logs a
            // warning and skips only this message, and send errors are logged without rethrowing
            // so the caller's loop continues.
            NotificationAgent agent = NotificationAgentManager.Providers[notificationMessage.UserNotification.AgentName];
            if (agent == null)
            {
                Log.WriteWarning(string.Format("Notification Agent {0} could not be retrieved.", notificationMessage.UserNotification.AgentName));
                return;
            }
            try
            {
                agent.Send(notificationMessage);
            }
            catch (Exception ex)
            {
                Log.WriteError("Error occured sending ntofications\r\n" + ex.ToString());
            }

        }

        #endregion

        #region Private Methods

        private CmsMessageDataCollection GetMessages(ActivityData activity)
        {
            return ActivityService.GetActivityMessageTemplateCollection(activity);
        }

        private void FormatMessageForUser(CmsMessageData message, UserData user)
        {
            IRecipientMessageFormatter formatter = ObjectFactory.GetRecipientMesageFormatter();
            message.Subject = formatter.Format(user, message.Subject);
            message.HtmlBody = formatter.Format(user, message.HtmlBody);
            message.TextBody = formatter.Format(user, message.TextBody);
        }


        private UserData GetUser(string fromEmail)
        {
            // The lookup runs as the internal admin with UniqueId 0, so it is not limited by the
            // current user's rights. It returns the first match, or null when none is found.
            IUser userService = ObjectFactory.GetUser();
            userService.RequestInformation.UserId = SystemUserId;
            userService.RequestInformation.CallerId = SystemUserId;
            userService.RequestInformation.UniqueId = 0;
            UserCriteria userCriteria = new UserCriteria();
            userCriteria.AddFilter(UserProperty.Email, CriteriaFilterOperator.EqualTo, fromEmail);
            List<UserData> userList = userService.GetList(userCriteria);
            if (userList.Count > 0)
            {
                return userList[0];
            }
            return null;
        }

        private ActivityData GetActivity(Guid activityGuid)
        {
            // Uses a service built without this instance's request context, unlike
            // ActivityService, and returns the first activity with the guid or null.
            IActivity activityService = ObjectFactory.GetActivity();
            ActivityCriteria activityCriteria = new ActivityCriteria();
            activityCriteria.AddFilter(ActivityProperty.Guid, CriteriaFilterOperator.EqualTo, activityGuid);
            List<ActivityData> activityList = activityService.GetList(activityCriteria);
            if (activityList.Count > 0)
            {
                return activityList[0];
            }
            return null;
        }

        private EkTask GetTask(long taskId)
        {
            // Switches the shared request context to the internal admin before the lookup, and the
            // switch persists for later calls on this instance.
            this.RequestInformation.UserId = SystemUserId;
            this.RequestInformation.CallerId = SystemUserId;
            EkTask taskApi = new EkTask(this.RequestInformation);
            EkTask task = taskApi.GetTaskByID(taskId);
            return task;
        }

        /// <summary>
        /// Creates a message board entry
        /// </summary>
        /// <param name="objectId"></param>
        /// <param name="objectType"></param>
        /// <param name="message"></param>
        /// <param name="userId"></param>
        private void DoMessageBoardPost(long objectId, EkEnumeration.MessageBoardObjectType objectType, string message, long userId)
        {
            // The board service runs as the internal admin while the post's UserId keeps the real
            // author.
            IMessageBoardManager messageboardService = ObjectFactory.GetMessageBoardManager();
            messageboardService.RequestInformation.CallerId = SystemUserId;
            messageboardService.RequestInformation.UserId = SystemUserId;

            // The duplicate check runs before the target is resolved, so it compares against posts
            // on the original objectId and type.
            if (CheckDuplicateMessageboardPost(objectId, objectType, message, userId))
            {
                Log.WriteInfo("Duplicate Messageboard post from reply:" + message);
                return;
            }

            //Get the root post in case objectId is pointing to a reply.
            MessageBoardData messageBoardItem = messageboardService.GetItem(objectId);
            // For Content targets, a looked-up entry with no positive ObjectId means the post or
            // reply no longer exists.
            if (messageBoardItem.ObjectId <= 0 && objectType == EkEnumeration.MessageBoardObjectType.Content)
            {
                Log.WriteWarning("Message Board Post/Reply was not found");
                return;
            }
            // If the entry belongs to a content board, the new post moves to that content. For
            // example, an activity object 900 that is an entry on content 55 produces a post on
            // object 55.
            if (messageBoardItem.ObjectType == EkEnumeration.MessageBoardObjectType.Content)
            {
                objectId = messageBoardItem.ObjectId;
            }

            MessageBoardData newMessageBoardItem = new MessageBoardData();
            newMessageBoardItem.ObjectId = objectId;
            newMessageBoardItem.ObjectType = objectType;
            newMessageBoardItem.MessageText = message;

            // Posts from email replies skip moderation.
            newMessageBoardItem.IsModerated = false;
            newMessageBoardItem.UserId = userId;

            messageboardService.Add(newMessageBoardItem);
        }

        /// <summary>
        /// Reads the author's first 10 posts on that object, oldest first, and reports a duplicate
        /// when one matches after trimming. For example, "Thanks " matches an existing "Thanks",
        /// but a matching post older than those 10 is not seen.
        /// </summary>
        private bool CheckDuplicateMessageboardPost(long objectId, EkEnumeration.MessageBoardObjectType objectType, string message, long userId)
        {
            IMessageBoardManager messageboardService = ObjectFactory.GetMessageBoardManager();
            messageboardService.RequestInformation.CallerId = SystemUserId;
            messageboardService.RequestInformation.UserId = SystemUserId;

            MessageBoardCriteria criteria = new MessageBoardCriteria(MessageboardProperty.CreatedDate, Common.EkEnumeration.OrderByDirection.Ascending);
            criteria.AddFilter(MessageboardProperty.ObjectId, CriteriaFilterOperator.EqualTo, objectId);
            criteria.AddFilter(MessageboardProperty.ObjectType, CriteriaFilterOperator.EqualTo, objectType);
            criteria.AddFilter(MessageboardProperty.UserId, CriteriaFilterOperator.EqualTo, userId);
            //Dont need many records returned
            criteria.PagingInfo.RecordsPerPage = 10;

            return (messageboardService.GetList(criteria).Find(m => m.MessageText.Trim() == message.Trim()) != null) ? true : false;
        }

        private void DoMessageBoardReplyPost(long objectId, string message, long userId)
        {
            if (CheckDuplicateMessageboardPost(objectId, EkEnumeration.MessageBoardObjectType.Content, message, userId))
            {
                Log.WriteInfo("Duplicate Messageboard post from reply:" + message);
                return;
            }

            IMessageBoard messageboardService = ObjectFactory.GetMessageBoard();
            MessageBoardData item = messageboardService.GetMessageBoardEntry(objectId, false, userId);
            messageboardService.CreateMessageBoardRecord(item.ObjectId, EkEnumeration.MessageBoardObjectType.Content, message, false, userId);

        }

        private void AddBlogComment(long postId, string comment, long userId)
        {

            // A content language of zero or less falls back to the site default so the comment
            // gets a valid language.
            if (RequestInformation.ContentLanguage <= 0)
            {
                RequestInformation.ContentLanguage = RequestInformation.DefaultContentLanguage;
            }

            BlogComment blogComment = new Jallavik.Cms.BlogComment();
            blogComment.Message = comment;
            blogComment.UserID = userId;
            blogComment.PostID = postId;
            // The request context is switched to the internal admin before the content API is
            // built; the comment itself carries the author's UserID.
            this.RequestInformation.UserId = SystemUserId;
            this.RequestInformation.CallerId = SystemUserId;

            EkContent contentApi = new EkContent(this.RequestInformation);

            // A negative folder id for the post means it was not found, so the comment is skipped
            // with a warning.
            if (contentApi.GetFolderIDForContent(postId) >= 0)
            {
                contentApi.AddCommentForPost(blogComment);
            }
            else
            {
                Log.WriteWarning("Blog Post was not found");
            }
        }

        private void AddForumTopicReply(long topicId, long postId, string reply, long userId)
        {
            // Both the shared request context and the task manager run as the internal admin for
            // the duplicate lookup and the reply.
            this.RequestInformation.UserId = SystemUserId;
            this.RequestInformation.CallerId = SystemUserId;
            TaskCriteria taskCriteria = new TaskCriteria(TaskProperty.DateId, EkEnumeration.OrderByDirection.Ascending);

            // Fetches the topic's replies whose decoded description contains the reply text,
            // oldest first. The reply counts as a duplicate only when the first of them equals the
            // text exactly.
            taskCriteria.AddFilter(TaskProperty.TaskIdParent, CriteriaFilterOperator.EqualTo, topicId);
            taskCriteria.AddFilter(TaskProperty.DescriptionDecoded, CriteriaFilterOperator.Contains, (object)reply);

            ITaskManager taskManager = ObjectFactory.GetTaskManager();
            taskManager.RequestInformation.UserId = SystemUserId;
            taskManager.RequestInformation.CallerId = SystemUserId;

            List<TaskData> taskReplies = taskManager.GetList(taskCriteria);
            if (taskReplies.Count > 0 && taskReplies[0].Description == reply)
            {
                Log.WriteInfo("Duplicate forum topic reply:" + reply);
                return;
            }
            EkContent contentApi = new EkContent(this.RequestInformation);

            // The reply is stamped with the current UTC time and sent with no attachments.
            contentApi.AddDiscussionReply(topicId, reply, userId, postId, DateTime.UtcNow, true, false, "", new FileAttachment[0]);
        }

        /// <summary>
        /// Creates an Asset Add data block
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="folderId"></param>
        /// <param name="taxonomyId"></param>
        /// <param name="summary"></param>
        /// <returns></returns>
        private AssetUpdateData CreateAddAssetData(string fileName, long folderId, long taxonomyId, string summary)
        {

            // A new asset uses the attachment name as both file name and title, in the default
            // content language, filed in the workspace folder and taxonomy with the email text as
            // teaser.
            AssetUpdateData asset = new AssetUpdateData();
            asset.FileName = fileName;
            asset.Title = fileName;
            asset.LanguageId = RequestInformation.DefaultContentLanguage;
            asset.FolderId = folderId;
            asset.Teaser = summary;
            asset.TaxonomyTreeIds = taxonomyId.ToString();


            return asset;
        }

        /// <summary>
        /// Creates an Asset Edit (Version) data block
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="folderId"></param>
        /// <param name="taxonomyId"></param>
        /// <param name="content"></param>
        /// <returns></returns>
        private AssetUpdateData CreateEditAssetData(string fileName, long folderId, long taxonomyId, ContentData content)
        {

            // Setting ContentId makes this an edit of the existing item, so the upload becomes a
            // new version that keeps the current teaser.
            AssetUpdateData asset = new AssetUpdateData();
            asset.ContentId = content.Id;
            asset.FileName = fileName;
            asset.Title = fileName;
            asset.LanguageId = RequestInformation.DefaultContentLanguage;
            asset.FolderId = folderId;
            asset.Teaser = content.Teaser;
            asset.TaxonomyTreeIds = taxonomyId.ToString();

            List<AssetUpdateMetaData> metaList = new List<AssetUpdateMetaData>();
            // Existing metadata values are copied into the update so they are sent with the new
            // version; with no metadata an empty array is sent.
            if (content.MetaData != null)
            {
                foreach (ContentMetaData metaData in (content.MetaData))
                {
                    AssetUpdateMetaData metaItem = new AssetUpdateMetaData();
                    metaItem.TypeId = metaData.Id;
                    metaItem.ContentId = content.Id;
                    metaItem.Text = metaData.Text;
                    metaList.Add(metaItem);
                }

            }
            asset.MetaData = metaList.ToArray();

            return asset;
        }

        /// <summary>
        /// Grabs a document for use in notifications
        /// </summary>
        /// <param name="activity"></param>
        /// <returns></returns>
        private byte[] GetDocumentForNotification(ActivityData activity, out string title)
        {
            // Returns null unless the activity belongs to a group (id above 0), its type's object
            // is Content, the group enables documents in notifications and the content is an asset
            // with asset data.
            title = "";
            byte[] document = null;
            CommunityGroupData group = null;
            ICommunityGroup groupService = ObjectFactory.GetCommunityGroup();

            long groupId = groupService.GetGroupIdForActivity(activity);
            try
            {
                if (groupId > 0 && ObjectFactory.GetActivityType().GetItem(activity.ActivityTypeId).ObjectType == EkEnumeration.ActivityObjectType.Content)
                {
                    group = groupService.GetGroup(groupId);
                    if ((group != null) && (group.EnableDocumentsInNotifications))
                    {
                        IContentManager contentService = ObjectFactory.GetContent();
                        // Content is read as the internal admin so the recipients' rights do not
                        // affect the lookup.
                        contentService.RequestInformation.CallerId = SystemUserId;
                        contentService.RequestInformation.UserId = SystemUserId;

                        EkContent contentApi = new EkContent(contentService.RequestInformation);
                        ContentData content = contentService.GetItem(activity.ObjectId, false);
                        if (content.AssetData != null && Jallavik.Cms.Common.EkConstants.IsAssetContentType(content.ContType, true))
                        {
                            // The host prefix is built as scheme plus HostUrl, with ":port" added
                            // unless the port is empty or "80", then the site path. The scheme is
                            // https only when HttpsProtocol is "on".
                            string hostUrl = "http://";
                            if (contentService.RequestInformation.HttpsProtocol == "on")
                            {
                                hostUrl = "https://";
                            }
                            hostUrl += contentService.RequestInformation.HostUrl;
                            if((!string.IsNullOrEmpty(contentService.RequestInformation.HostPort)) && (contentService.RequestInformation.HostPort != "80"))
                            {
                                hostUrl += (":" + contentService.RequestInformation.HostPort);
                            }
                            hostUrl += RequestInformation.SitePath;

                            string viewUrl = contentApi.GetViewUrl(content.Type, content.AssetData.Id);
                            // The view URL is lowercased, stripped of that prefix and of ":443"
                            // and ":80", then prefixed with the physical site path, so the bytes
                            // are read from the site's own files.
                            viewUrl = viewUrl.ToLower().Replace(hostUrl.ToLower(), "").Replace(":443","").Replace(":80","");
                            viewUrl = contentApi.RequestInformation.PhysicalSitePath + viewUrl;
                            System.Net.WebClient client = new System.Net.WebClient();
                            document = client.DownloadData(viewUrl);
                            title = content.Title;
                            // Adds the extension when the title does not already end with it; for
                            // example, title "Plan" with extension "pdf" becomes "Plan.pdf".
                            if(!title.EndsWith(content.AssetData.FileExtension))
                            {
                                title += "." + content.AssetData.FileExtension;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure yields no attachment and is logged, and notifications are still sent
                // without it.
                document = null;
                Log.WriteError("Error retrieving document for notifications:" + ex.ToString());
            }
            return document;
        }

        #endregion

        #region Private Fields

        /// <summary>
        /// The internal admin id, used as caller for lookups and posts made on a sender's behalf.
        /// </summary>
        private const long SystemUserId = EkConstants.InternalAdmin;
        /// <summary>
        /// Site setting ids behind the two boolean properties.
        /// </summary>
        private const long NotificationReplyMessagePrependedSettingId = 3L;
        private const long DisableNotificationOfServicePackUpdateSettingId = 7L;

        /// <summary>
        /// Subscribers per page when sending notifications.
        /// </summary>
        private int _pageSize = 500;

        /// <summary>
        /// Cached state: the prepared messages and lazily created services, reused for the life of
        /// this instance.
        /// </summary>
        private CmsMessageDataCollection _messages;
        private ISiteSetting _siteSetting;
        private INotificationPreference _preferenceService;
        private IActivityStream _activityStreamService;
        private IActivity _activityService;
        #endregion
    }
}
