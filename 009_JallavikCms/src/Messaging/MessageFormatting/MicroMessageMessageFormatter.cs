namespace Jallavik.Cms.Messaging.MessageFormatting
{
    using System.Collections.Generic;

    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;

    /// <summary>
    /// Handles the formatting of messages based on the message-type and format style.
    /// </summary>
    public class MicroMessageMessageFormatter : MessageFormatter
    {
        private Dictionary<long, Jallavik.Cms.MicroMessageData> _microMessageDictionary = new Dictionary<long, Jallavik.Cms.MicroMessageData>();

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
                case (long)EkEnumeration.ActivityType.MicroMessage:
                    {

                        var item = GetMicroMessage(activityData.ObjectId);

                        if (null != item)
                        {
                            item.MessageText = EkFunctions.ConvertUrls(item.MessageText);
                            MicroMessageMessageData data = new MicroMessageMessageData(item);
                            messageTemplate = this.ProcessTemplate(data, messageTemplate);
                        }

                    }
                    break;

                default:
                    break;

            }

            return messageTemplate;
        }

        private Jallavik.Cms.MicroMessageData GetMicroMessage(long id)
        {
            if (this._microMessageDictionary.ContainsKey(id))
            {
                return this._microMessageDictionary[id];
            }

            var item = new MicroMessageBL(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()){RequestInformation = {CallerId = EkConstants.InternalAdmin, UserId = EkConstants.InternalAdmin}}.GetItem(id);
            this._microMessageDictionary.Add(id, item);

            return item;

        }

    }
}
