/*
 * After a content rating is updated or deleted, runs the base handler first and then clears
 * "contentrating:{id}". It uses the deleted id or the updated rating's Id, so both paths hit the
 * same key.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Extensibility;

    public class CmsContentRatingStrategy : ContentRatingStrategy
    {
        public override void OnAfterDeleteContentRating(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteContentRating(id, eventArgs);
            Context.Cache.Invalidate("contentrating:" + id);
        }

        public override void OnAfterUpdateContentRating(ContentRatingData data, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateContentRating(data, eventArgs);
            Context.Cache.Invalidate("contentrating:" + data.Id);
        }
    }
}
