/*
 * Extension hooks for content collections: one after deletion, given only the id, and one after
 * update, given the collection data. Both bodies are empty, so a subclass overrides only what it
 * needs.
 */
using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Organization;

namespace Jallavik.Cms.Extensibility
{
    public abstract class CollectionStrategy : StrategyBase
    {
        public CollectionStrategy() 
        { }
        
        /// <param name="id">Collection Id</param>
        public virtual void OnAfterDeleteCollection(long id, CmsEventArgs eventArgs)
        { }

        /// <param name="collectionData">Collection Data</param>
        public virtual void OnAfterUpdateCollection(ContentCollectionData collectionData, CmsEventArgs eventArgs)
        { }
    }
}
