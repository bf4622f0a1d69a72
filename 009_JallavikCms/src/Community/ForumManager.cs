/*
 * Keeps a forum's and a topic's statistics in step with the latest reply to that topic. The
 * manager creates each helper lazily from the same request information and reuses it for its
 * lifetime. UpdateStatisticsForTopic reads the latest-reply details as a string array, loads the
 * topic, and writes the topic's last message, date and reply count. For a topic with status "A",
 * it then updates the owning forum's last-post fields and counts. Any exception is logged and
 * rethrown.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Community.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.User;
using Jallavik.Cms.Content;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Site;

namespace Jallavik.Cms.Community
{
    /// <summary>
    /// Provides management for Forums
    /// </summary>
    public class ForumManager : CmsBusinessObject, IForum
    {
        #region Fields

        /// <summary>
        /// provides interaction for forums data
        /// </summary>
        private ForumDal _ForumDal;
        /// <summary>
        /// Each helper is null until its property is first read; the property then creates it from
        /// RequestInformation and returns the same instance afterwards.
        /// </summary>
        private EkTask _EkTask;
        private EkContent _EkContent;
        private EkContentRW _EkContentRW;
        private EkUser _EkUser;

        #endregion


        #region Construction

        /// <summary>
        /// Creates instance of ForumManager
        /// </summary>
        public ForumManager() : base()
        {
        }

        /// <summary>
        /// Creates instance of ForumManager with caller's request information
        /// </summary>
        /// <param name="requestInformation">Information updated on each request
        /// <para/>Example of information includes userid and latest tracing settings
        /// </param>
        public ForumManager(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Returns a new or existing instance of the ForumDal class.
        /// </summary>
        protected ForumDal ForumDal
        {
            get
            {
                if (null == _ForumDal)
                {
                    _ForumDal = new ForumDal(this.RequestInformation);
                }
                return _ForumDal;
            }
        }

        private EkTask GetEkTaskInstance
        {
            get
            {
                if (_EkTask == null)
                {
                    _EkTask = new EkTask (this.RequestInformation);
                }
                return _EkTask;
            }
        }

        private EkContent GetEkContentInstance
        {
            get
            {
                if (_EkContent == null)
                {
                    _EkContent = new EkContent(this.RequestInformation);
                }
                return _EkContent;
            }
        }

        private EkContentRW GetEkContentRWInstance
        {
            get
            {
                if (_EkContentRW == null)
                {
                    _EkContentRW = new EkContentRW(this.RequestInformation);
                }
                return _EkContentRW;
            }
        }

        private EkUser GetEkUserInstance
        {
            get
            {
                if (_EkUser == null)
                {
                    _EkUser = new EkUser(this.RequestInformation);
                }
                return _EkUser;
            }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Update the forum statistics for topic.
        /// </summary>
        /// <param name="topicId"></param>
        public void UpdateStatisticsForTopic(long topicId)
        {
            DiscussionBoard topic;
            // A fresh task object that only carries the latest reply's id, date and author; this
            // method never saves it.
            var task = new EkTask(this.RequestInformation);
            var replyDetails = new System.Collections.Generic.List<string>().ToArray();
            long createByUserId = 0;
            DateTime dateCreated;
            try
            {
                // The array is used by position: 0 reply id, 1 creation date, 2 author user id, 3
                // author name, 4 reply count, 5 topic count, 6 post total. An empty entry 0 means
                // no reply was found.
                replyDetails = this.GetEkContentRWInstance.GetLatestReplyForTopic(topicId);
                // MinValue is only a placeholder; when no reply is found, the topic's
                // LastPostedDate and the forum's last-post fields are left unchanged.
                dateCreated = DateTime.MinValue;
                if (!string.IsNullOrEmpty(replyDetails[0]))
                {
                    task.TaskID = Convert.ToInt64(replyDetails[0]);
                    dateCreated = Convert.ToDateTime(replyDetails[1]);
                    task.DateCreated = replyDetails[1];
                    // If the author id does not parse, CreatedByUserID keeps its prior value, and
                    // TryParse sets createByUserId to 0, which the forum's LastUserID then
                    // receives.
                    if (long.TryParse(replyDetails[2], out createByUserId))
                    {
                        task.CreatedByUserID = createByUserId;
                    }
                    task.CreatedByUser = replyDetails[3];
                }

                // The topic must come back with at least one forum holding at least one topic;
                // index 0 of each is this topic and its forum.
                topic = this.GetEkContentInstance.GetTopicbyID(topicId.ToString(), true);
                // LastMessageID is set even when no reply was found, taking whatever TaskID a new
                // task holds.
                topic.Forums[0].Topics[0].LastMessageID = task.TaskID;
                if (!string.IsNullOrEmpty(replyDetails[0]))
                {
                    topic.Forums[0].Topics[0].LastPostedDate = dateCreated;
                }

                topic.Forums[0].Topics[0].Replies = Convert.ToInt32(replyDetails[4]);
                this.GetEkContentRWInstance.UpdateDiscussionTopic(topic.Forums[0].Topics[0], true);
                if (topic.Forums[0].Topics[0].Status == "A")
                {
                    if (!string.IsNullOrEmpty(replyDetails[0]))
                    {
                        // The forum's last-post fields move to this reply when it is newer than
                        // the forum's last post, or when this topic is already the forum's last
                        // topic, so a recount of that topic can also move the date back.
                        if (topic.Forums[0].LastPosted < dateCreated || topic.Forums[0].LastTopicID == topicId)
                        {
                            topic.Forums[0].LastTopicID = topicId;
                            topic.Forums[0].LastMessageID = task.TaskID;
                            topic.Forums[0].LastPosted = dateCreated;
                            topic.Forums[0].LastUserID = createByUserId;
                            topic.Forums[0].LastUsername = task.CreatedByUser;
                        }
                    }
                    topic.Forums[0].NumberofTopics = Convert.ToInt32(replyDetails[5]);
                    // Posts exclude the topics themselves: with 3 topics and 10 in entry 6,
                    // NumberofPosts becomes 7.
                    topic.Forums[0].NumberofPosts = (Convert.ToInt32(replyDetails[6]) - Convert.ToInt32(replyDetails[5]));
                    this.GetEkContentRWInstance.UpdateForum(topic.Forums[0], true);
                }
            }
            catch (Exception ex)
            {
                // The exception is logged here and rethrown unchanged, so callers still see the
                // original exception.
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion



    }
}
