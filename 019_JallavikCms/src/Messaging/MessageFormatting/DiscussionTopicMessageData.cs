/*
 * Exposes a discussion topic, held as content data, to message templates under the "Topic."
 * prefix. It writes the id, title, quicklink and post body, and GetTokenList names the four
 * placeholders.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class DiscussionTopicMessageData : MessageTemplateData
    {
        private ContentData _content;

        public DiscussionTopicMessageData()
        {
        }

        public DiscussionTopicMessageData(ContentData content)
        {
            // Assigning through the property fills the map during construction.
            this.Content = content;
        }

        public ContentData Content
        {
            get
            {
                return _content;
            }

            set
            {
                this._content = value;
                this.InitializeMap("Topic", this._content);
            }
        }

        /// <summary>
        /// A trailing dot is added to the prefix if it is missing. Null content writes and removes
        /// nothing.
        /// </summary>
        public void InitializeMap(string prefix, ContentData content)
        {
            if (!prefix.EndsWith("."))
            {
                prefix += ".";
            }
            if (content == null)
            {
                return;
            }

            this[prefix + "Id"] = content.Id.ToString();
            // Only the title goes through EkFunctions.HtmlDecode; the post is stored as the
            // content's raw Html.
            this[prefix + "Title"] = EkFunctions.HtmlDecode(content.Title);
            this[prefix + "Quicklink"] = content.Quicklink;
            this[prefix + "Post"] = content.Html;
        }

        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[]
            {   
                "@Topic.Id@",
                "@Topic.Title@",
                "@Topic.Quicklink@",
                "@Topic.Post@"
            });

            return tokenList;
        }
    }
}
