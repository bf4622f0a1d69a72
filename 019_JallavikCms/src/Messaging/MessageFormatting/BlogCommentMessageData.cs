/*
 * Exposes a blog comment to message templates. Assigning Comment, through either the constructor
 * or the property, writes the comment's id and message into the base template map under the
 * "BlogComment." prefix. GetTokenList names the placeholders a template may use.
 */
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;


namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class BlogCommentMessageData : MessageTemplateData
    {
        private BlogComment _comment;

        public BlogCommentMessageData()
        {
        }

        public BlogCommentMessageData(BlogComment comment)
        {
            Comment = comment;
        }

        public BlogComment Comment
        {
            get
            {
                return _comment;
            }

            set
            {
                this._comment = value;
                this.InitializeMap("BlogComment", this._comment);
            }
        }

        /// <summary>
        /// A trailing dot is added when missing, so "BlogComment" yields the keys "BlogComment.Id"
        /// and "BlogComment.Message". A null comment writes and removes nothing.
        /// </summary>
        public void InitializeMap(string prefix, BlogComment comment)
        {
            if (!prefix.EndsWith("."))
            {
                prefix += ".";
            }
            if (comment == null)
            {
                return;
            }


            this[prefix + "Id"] = comment.ID.ToString();
            this[prefix + "Message"] = comment.Message;
        }

        /// <summary>
        /// Builds a fresh list on each call, so a caller may change the result without touching
        /// later calls.
        /// </summary>
        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[]
            {   
                "@BlogComment.Id@",
                "@BlogComment.Message@",
                "@appBlogId@",
                "@appBlogName@"
            });

            return tokenList;
        }
    }
}
