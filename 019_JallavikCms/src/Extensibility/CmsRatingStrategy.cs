/*
 * After a rating is updated or deleted, runs the base handler and then clears "rating:{id}", keyed
 * by the deleted id or the updated rating's Id.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Extensibility;

    public class CmsRatingStrategy : RatingStrategy
    {
        public override void OnAfterDeleteRating(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteRating(id, eventArgs);
            Context.Cache.Invalidate("rating:" + id);
        }

        public override void OnAfterUpdateRating(RatingData data, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateRating(data, eventArgs);
            Context.Cache.Invalidate("rating:" + data.Id);
        }
    }
}
