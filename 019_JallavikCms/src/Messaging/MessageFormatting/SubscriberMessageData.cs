/*
 * Exposes a marketing subscriber to message templates. Setting Subscriber writes the id, email,
 * first name and last name into the base template map under "Subscriber.", and GetTokenList lists
 * the four matching placeholders. No constructor takes a subscriber, so the map stays empty until
 * the property is set.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Marketing;

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class SubscriberMessageData : MessageTemplateData
    {
        private SubscriberData _subscriber;

        public SubscriberMessageData()
        {
        }

        public SubscriberData Subscriber
        {
            get
            {
                return _subscriber;
            }

            set
            {
                this._subscriber = value;
                this.InitializeMap("Subscriber", this._subscriber);
            }
        }

        /// <summary>
        /// The parameter Subscriber shadows the property of the same name, so the body reads the
        /// argument. A null argument writes and removes nothing.
        /// </summary>
        public void InitializeMap(string prefix, SubscriberData Subscriber)
        {
            if (!prefix.EndsWith("."))
            {
                prefix += ".";
            }
            if (Subscriber == null)
            {
                return;
            }

            this[prefix + "Id"] = Subscriber.Id.ToString();
            this[prefix + "Email"] = Subscriber.Email;
            this[prefix + "FirstName"] = Subscriber.FirstName;
            this[prefix + "LastName"] = Subscriber.LastName;
        }

        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[]
            {   
                "@Subscriber.Id@",
                "@Subscriber.Email@",
                "@Subscriber.FirstName@",
                "@Subscriber.LastName@",
            });

            return tokenList;
        }
    }
}
