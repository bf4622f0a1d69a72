/*
 * Clears the "tag:{id}" cache entry when a tag is updated or deleted. Adding a tag does nothing,
 * and none of the three handlers calls its base handler.
 */
namespace Jallavik.Cms.Community
{
    using Jallavik.Cms;
    using Jallavik.Cms.Extensibility;

    public class CmsTagStrategy : TagStrategy
    {
        public CmsTagStrategy() 
        {
        }

        public override void OnAdd(TagData tagData, CmsEventArgs eventArgs)
        {
        }

        public override void OnUpdate(TagData tagData, CmsEventArgs eventArgs)
        {
            Context.Cache.Invalidate("tag:" + tagData.Id);
        }

        public override void OnDelete(long id, CmsEventArgs eventArgs)
        {
            Context.Cache.Invalidate("tag:" + id);
        }
    }
}
