/*
 * After an activity comment is updated or deleted, runs the base handler first and then clears the
 * "activityComment:{id}" cache entry. The key uses the deleted id or the updated comment's Id.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Framework;

    public class CmsActivityCommentStrategy : ActivityCommentStrategy
    {
        public override void OnAfterDeleteActivityComment(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteActivityComment(id, eventArgs);
            InvalidateActivityCommentCache(id);
        }

        public override void OnAfterUpdateActivityComment(ActivityCommentData activity, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateActivityComment(activity, eventArgs);
            InvalidateActivityCommentCache(activity.Id);
        }

        /// <summary>
        /// The key is built only here, so both handlers clear the same entry for the same comment.
        /// </summary>
        private void InvalidateActivityCommentCache(long id)
        {
            Context.Cache.Invalidate("activityComment:" + id);
        }
    }
}
