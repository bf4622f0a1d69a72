/*
 * Exposes a calendar web event to message templates. Assigning Event writes the start time, end
 * time, id, display title and quicklink into the base template map under "WebEvent.". GetTokenList
 * returns five placeholders.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class WebEventMessageData : MessageTemplateData
    {
        private WebEventData _event;

        public WebEventMessageData()
        {
        }

        public WebEventMessageData(WebEventData webEvent) 
        {
            Event = webEvent;
        }

        public WebEventData Event
        {
            get
            {
                return _event;
            }

            set
            {
                this._event = value;
                this.InitializeMap("WebEvent", this._event);
            }
        }

        /// <summary>
        /// A trailing dot is added when missing. A null event writes and removes nothing.
        /// </summary>
        public void InitializeMap(string prefix, WebEventData webEvent)
        {
            if (!prefix.EndsWith("."))
            {
                prefix += ".";
            }
            if (webEvent == null)
            {
                return;
            }

            // Start and end are turned into text with their default ToString, so the stored format
            // is whatever that call produces. The title comes from DisplayTitle.
            this[prefix + "StartTime"] = webEvent.EventStart.ToString();
            this[prefix + "EndTime"] = webEvent.EventEnd.ToString();
            this[prefix + "Id"] = webEvent.Id.ToString();
            this[prefix + "Title"] = webEvent.DisplayTitle;
            this[prefix + "Quicklink"] = webEvent.Quicklink;
        }

        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[]
            {   
                "@webEvent.Id@",
                "@webEvent.Title@",
                "@webEvent.Quicklink@",
                "@webEvent.StartTime@",
                "@webEvent.EndTime@"
            });

            return tokenList;
        }
    }
}
