/*
 * Exposes a discussion reply, held as task data, to message templates. Assigning Reply writes only
 * its TaskID, as text, under "TopicReply.Id" in the base template map, and GetTokenList returns
 * that single placeholder.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class DiscussionTopicReplyMessageData : MessageTemplateData
    {
        private TaskData _reply;

        public DiscussionTopicReplyMessageData()
        {
        }

        public DiscussionTopicReplyMessageData(TaskData reply)
        {
            // Assigning through the property fills the map during construction.
            Reply = reply;
        }

        public TaskData Reply
        {
            get
            {
                return _reply;
            }

            set
            {
                this._reply = value;
                this.InitializeMap("TopicReply", this._reply);
            }
        }

        /// <summary>
        /// A prefix without a trailing dot gains one. A null reply writes and removes nothing.
        /// </summary>
        public void InitializeMap(string prefix, TaskData reply)
        {
            if (!prefix.EndsWith("."))
            {
                prefix += ".";
            }
            if (reply == null)
            {
                return;
            }

            this[prefix + "Id"] = reply.TaskID.ToString();
        }

        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[] { "@TopicReply.Id@" });

            return tokenList;
        }
    }
}
