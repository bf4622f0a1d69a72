using System;
using System.Collections.Generic;
using System.ComponentModel;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Hidden from IntelliSense and marked obsolete in favour of ActivityCommentManager; Add and
    /// Update here return nothing.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Activity.ActivityCommentManager")]
    public class ActivityComment : CmsApi<ActivityComment>
    {
        private Jallavik.Cms.Activity.IActivityComment _activityComment;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityComment"/> class.
        /// </summary>
        public ActivityComment() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityComment"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityComment(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// An internal variable for the activity comment service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivityComment ActivityCommentService
        {
            get
            {
                // Created lazily from this instance's request information and reused afterwards.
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
        public void Add(Jallavik.Cms.Activity.ActivityCommentData comment)
        {
            try
            {
                // The comment returned by the service is dropped.
                ActivityCommentService.Add(comment);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Update an activity comment.
        /// </summary>
        /// <param name="comment">The activity comment data.</param>
        public void Update(Jallavik.Cms.Activity.ActivityCommentData comment)
        {
            try
            {
                // The updated comment is dropped, so callers must fetch it again to see stored
                // values.
                ActivityCommentService.Update(comment);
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
        /// <param name="criteria">Criteria used to determing the comments</param>
        /// <returns>The list of activity comment data for the specified activity.</returns>
        public List<Jallavik.Cms.Activity.ActivityCommentData> GetList(Jallavik.Cms.Common.Criteria<Jallavik.Cms.Activity.ActivityCommentProperty> criteria)
        {
            try
            {
                // Accepts the plain criteria type rather than ActivityCommentCriteria.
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
