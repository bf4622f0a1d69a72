/*
 * Fills subscriber tokens in a message template. The extra Format overload takes the subscriber
 * from the data dictionary, wraps it in SubscriberMessageData and runs the shared template
 * processing from MessageFormatter. The three-argument override throws NotSupportedException.
 */
#region Using Directives

using System;
using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Marketing {

    /// <summary>
    /// Fills subscriber tokens in message templates
    /// </summary>
    [Serializable]
    public class SubscriberMessageFormatter : Jallavik.Cms.Messaging.MessageFormatting.MessageFormatter {

        /// <summary>
        /// data must hold a SubscriberData under the key SubscriberData. A missing key throws
        /// KeyNotFoundException, and a value of another type throws InvalidCastException.
        /// </summary>
        public string Format (Jallavik.Cms.Activity.ActivityData activityData, int languageId, string messageTemplate, Dictionary<string, object> data) {
            SubscriberData subscriberData = (SubscriberData) data["SubscriberData"];
            Jallavik.Cms.Messaging.MessageFormatting.SubscriberMessageData subscriberMessageData = new Jallavik.Cms.Messaging.MessageFormatting.SubscriberMessageData ();

            subscriberMessageData.Subscriber = subscriberData;
            messageTemplate = ProcessTemplate (subscriberMessageData, messageTemplate);

            return messageTemplate;
        }
        public override string Format (Jallavik.Cms.Activity.ActivityData activityData, int languageId, string messageTemplate) {
            throw new NotSupportedException ();
        }
        private Dictionary<long, SubscriberData> _subscriberDictionary = new Dictionary<long, SubscriberData> ();
    }
}
