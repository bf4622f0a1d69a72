/*
 * Fills a message template for blog comment activities. The activity's object id is treated as a
 * task id, and that task is turned into a BlogComment. The template then goes through the
 * comment's placeholders and after that through the placeholders of the blog post the comment
 * belongs to. Comments are cached per formatter instance, while posts come through the inherited
 * GetContent cache keyed by content and language. Any other activity type returns the template
 * unchanged.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.Common.EkEnumeration;
using ActivityType = Jallavik.Cms.Common.EkEnumeration.ActivityType;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using Jallavik.Cms.Messaging.MessageFormatting;
using Jallavik.Cms.Messaging;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Site;

namespace Jallavik.Cms.Core.Content
{
    public class BlogMessageFormatter : ContentMessageFormatter
    {
        public override string Format(ActivityData activityData, int languageId, string messageTemplate)
        {
            BlogComment blogComment = null;
            BlogCommentMessageData commentData = null;
            ContentData contentData = null;
            ContentMessageData contentMessageData = new ContentMessageData();
            // Only the two comment types are handled here. base.Format is not called, so types
            // such as BlogPost fall through with the template exactly as passed in.
            switch ((ActivityType)activityData.ActivityTypeId)
            {
                case ActivityType.GroupBlogComment:
                case ActivityType.BlogComment:
                    blogComment = GetComment(activityData.ObjectId);
                    if (blogComment != null)
                    {
                        commentData = new BlogCommentMessageData(blogComment);
                        // Comment placeholders are substituted first, and the post pass works on
                        // the already substituted text. If the post lookup returns null, only the
                        // comment values are applied.
                        messageTemplate = ProcessTemplate(commentData, messageTemplate);
                        contentData = GetContent(blogComment.PostID, languageId);
                        if (contentData != null)
                        {
                            contentMessageData = new ContentMessageData(contentData);
                            messageTemplate = ProcessTemplate(contentMessageData, messageTemplate);
                        }
                    }
                    break;

            }

            return messageTemplate;
        }
        /// <summary>
        /// Returns the cached comment for the id when present. Otherwise it loads the task as the
        /// admin user through GetTask and copies the task's fields into a new BlogComment. A
        /// missing task yields null and is not cached, so a later call for the same id queries
        /// again.
        /// </summary>
        private BlogComment GetComment(long commentId)
        {
            if (_commentDictionary.ContainsKey(commentId))
            {
                return _commentDictionary[commentId];
            }
            EkTask task = GetTask(commentId);
            if (task == null)
            {
                return null;
            }
            BlogComment blogComment = new BlogComment();
            blogComment.PostID = task.ContentID;
            blogComment.DateCreated = EkFunctions.ReadDbDate(task.DateCreated);
            blogComment.Title = task.ContentTitle;
            blogComment.Message = task.Description;
            blogComment.Title = task.TaskTitle;
            blogComment.UserID = EkFunctions.ReadDbLong(task.AssignedByUserID);
            blogComment.DisplayName = task.CommentDisplayName;
            blogComment.Email = task.CommentEmail;
            blogComment.URI = task.CommentURI;
            if (!_commentDictionary.ContainsKey(commentId))
            {
                _commentDictionary.Add(commentId, blogComment);
            }
            return blogComment;
        }

        private Dictionary<long, Dictionary<long, ContentData>> _postDictionary = new Dictionary<long, Dictionary<long, ContentData>>();
        /// <summary>
        /// Comment cache keyed by task id. It lives as long as the formatter instance and has no
        /// expiry or size limit.
        /// </summary>
        private Dictionary<long, BlogComment> _commentDictionary = new Dictionary<long, BlogComment>();


    }
}
