/*
 * Fills a message template with community group details for group-related activities. Format
 * resolves the activity's group id, and for blog, discussion topic, poll comment, survey, article
 * and calendar activities wraps the group in CommunityGroupMessageData and runs ProcessTemplate on
 * it. All other types return the template unchanged. Groups are fetched with internal-admin
 * credentials and cached by id for the life of the formatter.
 */
namespace Jallavik.Cms.Messaging.MessageFormatting
{
    using System.Collections.Generic;

    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;

    /// <summary>
    /// Handles the formatting of messages based on the message-type and format style.
    /// </summary>
    public class CommunityGroupMessageFormatter : MessageFormatter
    {
        /// <summary>
        /// Entries are never removed, so a formatter reused across many activities keeps every
        /// group it has loaded; a null result from GetGroup is cached as well.
        /// </summary>
        private Dictionary<long, Jallavik.Cms.CommunityGroupData> _groupDictionary = new Dictionary<long, Jallavik.Cms.CommunityGroupData>();

        /// <summary>
        /// Formats the message given the source of the message (activityData), the language, and the 
        /// formatting template.
        /// </summary>
        /// <param name="activityData">Information about the activity being processed.</param>
        /// <param name="languageId">Language in which to format the message.</param>
        /// <param name="messageTemplate">The formatting template.</param>
        /// <returns>The formatted message given the string-format.</returns>
        public override string Format(ActivityData activityData, int languageId, string messageTemplate)
        {
            // The group id lookup runs with both CallerId and UserId set to InternalAdmin. It
            // happens for every activity, including types that end up returning the template
            // unchanged.
            ICommunityGroup communityGroup = ObjectFactory.GetCommunityGroup();
            communityGroup.RequestInformation.CallerId = EkConstants.InternalAdmin;
            communityGroup.RequestInformation.UserId = EkConstants.InternalAdmin;
            long id = communityGroup.GetGroupIdForActivity(activityData);

            CommunityGroupMessageData data = null;
            switch ((EkEnumeration.ActivityType)activityData.ActivityTypeId)
            {
                case EkEnumeration.ActivityType.BlogPost:
                case EkEnumeration.ActivityType.BlogComment:
                case EkEnumeration.ActivityType.DiscussionBoardTopic:
                case EkEnumeration.ActivityType.DiscussionBoardReply:
                case EkEnumeration.ActivityType.PollComment:
                case EkEnumeration.ActivityType.PollCommentReply:
                case EkEnumeration.ActivityType.Survey:
                case EkEnumeration.ActivityType.SurveyComment:
                case EkEnumeration.ActivityType.Article:
                case EkEnumeration.ActivityType.ArticleComment:
                case EkEnumeration.ActivityType.Calendar:
                case EkEnumeration.ActivityType.CalendarComment:
                case EkEnumeration.ActivityType.CalendarCommentReply:

                    // For example, two BlogPost activities in the same group load the group once;
                    // the second call reads it from _groupDictionary.
                    data = new CommunityGroupMessageData(GetCommunityGroup(id));
                    messageTemplate = this.ProcessTemplate(data, messageTemplate);
                    break;
                // These types, like any unlisted type, leave messageTemplate exactly as it was
                // passed in.
                case EkEnumeration.ActivityType.MicroMessage:
                    break;
                case EkEnumeration.ActivityType.DiscussionBoardMessage:
                    break;
                case EkEnumeration.ActivityType.DiscussionBoardMessageReply:
                    break;
                case EkEnumeration.ActivityType.Note:
                    break;
                case EkEnumeration.ActivityType.NoteComment:
                    break;
                case EkEnumeration.ActivityType.NoteCommentReply:
                    break;

                default:
                    break;

            }

            return messageTemplate;
        }

        /// <summary>
        /// Returns the cached group when one exists for this id. Otherwise it loads the group
        /// through a new community group object running as InternalAdmin and stores it before
        /// returning.
        /// </summary>
        private Jallavik.Cms.CommunityGroupData GetCommunityGroup(long id)
        {
            if (this._groupDictionary.ContainsKey(id))
            {
                return this._groupDictionary[id];
            }

            ICommunityGroup communityGroup = ObjectFactory.GetCommunityGroup();
            communityGroup.RequestInformation.CallerId = EkConstants.InternalAdmin;
            communityGroup.RequestInformation.UserId = EkConstants.InternalAdmin;
            var item = communityGroup.GetGroup(id);
            this._groupDictionary.Add(id, item);
            return item;
        }
    }
}
