/*
 * Fills message templates for forum topic and reply activities. A topic activity's object id is
 * the topic's content id. A reply activity's object id is a task id: that task supplies the reply
 * placeholders, and its ContentID leads to the topic. Any other activity type returns the template
 * unchanged.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.Common.EkEnumeration;
using ActivityType = Jallavik.Cms.Common.EkEnumeration.ActivityType;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using Jallavik.Cms.Messaging.MessageFormatting;
using Jallavik.Cms.Messaging;
using Jallavik.Cms;
using Jallavik.Cms.Activity;

namespace Jallavik.Cms.Core.Content
{
    public class DiscussionTopicMessageFormatter : ContentMessageFormatter
    {
        public override string Format(ActivityData activityData, int languageId, string messageTemplate)
        {
            ContentData contentData = null;
            DiscussionTopicMessageData topicData = null;
            DiscussionTopicReplyMessageData replyData = null;
            switch ((ActivityType)activityData.ActivityTypeId)
            {
                case ActivityType.GroupForumPost:
                case ActivityType.ForumPost:
                    contentData = GetContent(activityData.ObjectId, languageId);
                    if (contentData != null)
                    {
                        topicData = new DiscussionTopicMessageData(contentData);
                        messageTemplate = ProcessTemplate(topicData, messageTemplate);
                    }
                    break;
                case ActivityType.GroupForumReply:
                case ActivityType.ForumReply:
                    // Reply placeholders are substituted before topic placeholders, and each pass
                    // works on the output of the previous one.
                    EkTask task = GetTask(activityData.ObjectId);
                    if (task != null)
                    {
                        replyData = new DiscussionTopicReplyMessageData(task);
                        messageTemplate = ProcessTemplate(replyData, messageTemplate);
                        contentData = GetContent(task.ContentID, languageId);
                        if (contentData != null)
                        {
                            // The topic's Html is replaced with the reply text before the topic
                            // data is built, so topic placeholders show the reply body. The object
                            // comes from the base class cache, so this change stays on the cached
                            // topic for later lookups of the same content and language.
                            contentData.Html = task.Description;
                            topicData = new DiscussionTopicMessageData(contentData);
                            messageTemplate = ProcessTemplate(topicData, messageTemplate);
                        }
                    }
                    break;
            }

            return messageTemplate;
        }
    }
}
