using System;
using System.Collections.Generic;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Thin wrapper over the activity comment service; every call logs any exception and rethrows
    /// it unchanged, so callers still see the original error and stack.
    /// </summary>
    public class ActivityCommentManager : CmsApi<ActivityCommentManager>
    {
        private Jallavik.Cms.Activity.IActivityComment _activityComment;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityCommentManager"/> class.
        /// </summary>
        public ActivityCommentManager() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityCommentManager"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityCommentManager(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// An internal variable for the activity comment service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivityComment ActivityCommentService
        {
            get
            {
                // The service is created lazily from this instance's request information and then
                // reused for the life of this manager.
                if (_activityComment == null)
                {
                    _activityComment = ObjectFactory.GetActivityComment(this.RequestInformation);
                }
                return _activityComment;
            }

        }

        /// <summary>
        /// Add an activity comment.
        /// </summary>
        /// <param name="comment">The activity comment data.</param>
        public Jallavik.Cms.Activity.ActivityCommentData Add(Jallavik.Cms.Activity.ActivityCommentData comment)
        {
            try
            {
                // Returns the stored comment as the service gives it back.
                return ActivityCommentService.Add(comment);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace; throw ex would reset it.
                throw;
            }
        }

        /// <summary>
        /// Update an activity comment.
        /// </summary>
        /// <param name="comment">The activity comment data.</param>
        /// <returns>Updated comment</returns>
        public Jallavik.Cms.Activity.ActivityCommentData Update(Jallavik.Cms.Activity.ActivityCommentData comment)
        {
            try
            {
                return ActivityCommentService.Update(comment);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Delete an activity comment.
        /// </summary>
        /// <param name="id">The ID of the comment to delete.</param>
        public void Delete(long id)
        {
            try
            {
                ActivityCommentService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an activity comment.
        /// </summary>
        /// <param name="id">The ID of the comment to get.</param>
        /// <returns>The activity comment data.</returns>
        public Jallavik.Cms.Activity.ActivityCommentData GetItem(long id)
        {
            try
            {
                return ActivityCommentService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Return list of comments for an entire activity.
        /// </summary>
        /// <param name="criteria">Criteria used to determine the comments</param>
        /// <returns>The list of activity comment data for the specified activity.</returns>
        public List<Jallavik.Cms.Activity.ActivityCommentData> GetList(Jallavik.Cms.Activity.ActivityCommentCriteria criteria)
        {
            try
            {
                // The criteria object goes through unchanged, so filtering and paging rest
                // entirely with the service.
                return ActivityCommentService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
