/*
 * Exposes a content item to message templates. Assigning Content writes its id, title, quicklink
 * and asset icon into the base template map under "Content.", and GetTokenList returns those four
 * placeholders.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class ContentMessageData : MessageTemplateData
    {
        private ContentData _content;

        public ContentMessageData()
        {
        }

        public ContentMessageData(ContentData content)
        {
            Content = content;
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
                this.InitializeMap("Content", this._content);
            }
        }

        /// <summary>
        /// The prefix gets a trailing dot when missing. Null content writes and removes nothing.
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

            // Only the id is converted to text; the other values are stored exactly as the content
            // holds them.
            this[prefix + "Id"] = content.Id.ToString();
            this[prefix + "Title"] = content.Title;
            this[prefix + "Quicklink"] = content.Quicklink;
            // Icon is taken from the content's AssetData rather than from the content itself.
            this[prefix + "Icon"] = content.AssetData.Icon;
        }

        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[]
            {   
                "@Content.Id@",
                "@Content.Title@",
                "@Content.Quicklink@",
                "@Content.Icon@"
            });

            return tokenList;
        }
    }
}
