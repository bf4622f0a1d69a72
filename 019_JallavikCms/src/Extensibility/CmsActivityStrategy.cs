/*
 * After an activity is updated or deleted, runs the base handler first and then clears the cached
 * comment counts kept for that activity.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Framework;

    public class CmsActivityStrategy : ActivityStrategy
    {
        public override void OnAfterDeleteActivity(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteActivity(id, eventArgs);
            InvalidateActivityCache(id);
        }

        public override void OnAfterUpdateActivity(ActivityData activity, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateActivity(activity, eventArgs);
            InvalidateActivityCache(activity.Id);
        }

        /// <summary>
        /// Both forms of the comment-count key are cleared, so neither stays stale. Example: for id
        /// 7, the keys are "returnCommentCount:0:activity:7" and "returnCommentCount:1:activity:7".
        /// </summary>
        private void InvalidateActivityCache(long id)
        {
            Context.Cache.Invalidate("returnCommentCount:0:activity:" + id);
            Context.Cache.Invalidate("returnCommentCount:1:activity:" + id);
        }
    }
}
