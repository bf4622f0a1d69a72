using System.Collections.Generic;

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    using System.Collections.Generic;

    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;

    /// <summary>
    /// Handles the formatting of messages based on the message-type and format style.
    /// </summary>
    public class MessageBoardMessageFormatter : MessageFormatter
    {
        private Dictionary<long, Jallavik.Cms.MessageBoardData> _messageBoardDictionary = new Dictionary<long, Jallavik.Cms.MessageBoardData>();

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
            // handles the various message-type cases
            switch (activityData.ActivityTypeId)
            {
                case (long)EkEnumeration.ActivityType.DiscussionBoardMessage:
                case (long)EkEnumeration.ActivityType.DiscussionBoardMessageReply:
                case (long)EkEnumeration.ActivityType.Note:
                case (long)EkEnumeration.ActivityType.NoteComment:
                case (long)EkEnumeration.ActivityType.NoteCommentReply:
                case (long)EkEnumeration.ActivityType.Poll:
                    {


                        var item = GetMessage(activityData.ObjectId);

                        item.MessageText = EkFunctions.ConvertUrls(item.MessageText);
                        var data = new MessageBoardMessageData(item);
                        messageTemplate = this.ProcessTemplate(data, messageTemplate);
                    }
                    break;

                default:
                    break;

            }

            return messageTemplate;
        }

        private Jallavik.Cms.MessageBoardData GetMessage(long id)
        {
            if (this._messageBoardDictionary.ContainsKey(id))
            {
                return this._messageBoardDictionary[id];
            }

            var item = new MessageBoard(ObjectFactory.GetRequestInfoProvider().GetRequestInformation())
                               {
                                   RequestInformation = {CallerId = EkConstants.InternalAdmin, UserId = EkConstants.InternalAdmin}
                               }.GetMessageBoardEntry(id, 0, EkEnumeration.MessageBoardObjectType.MessageBoard, false, EkConstants.InternalAdmin);

            _messageBoardDictionary.Add(id, item);

            return item;
        }

    }
}
