/*
 * Clears a collection's entry from the shared context cache after the collection is deleted or
 * updated. The base strategy's handling runs first in each hook.
 */
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Extensibility
{
    public class CmsCollectionStrategy : CollectionStrategy
    {
        public override void OnAfterDeleteCollection(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteCollection(id, eventArgs);
            // For id 42 the key is "collection:42". The update hook builds the same key from
            // collectionData.Id, so both hooks clear one entry.
            Jallavik.Cms.Context.Cache.Invalidate(string.Concat("collection:", id));
        }

        public override void OnAfterUpdateCollection(Jallavik.Cms.Organization.ContentCollectionData collectionData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateCollection(collectionData, eventArgs);
            Jallavik.Cms.Context.Cache.Invalidate(string.Concat("collection:", collectionData.Id));
        }
    }
}
