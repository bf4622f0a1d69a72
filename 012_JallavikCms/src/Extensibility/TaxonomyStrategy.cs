/*
 * Two hook classes for taxonomies. TaxonomyItemStrategy offers only after-delete and after-update
 * hooks for taxonomy items, while TaxonomyStrategy pairs before and after hooks for add, update,
 * delete, copy, item assignment and item removal on taxonomies themselves. The delete and copy
 * hooks carry a language id, and copy also carries a deleteSource flag. All bodies are empty.
 */
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Security;

namespace Jallavik.Cms.Extensibility
{
    public abstract class TaxonomyItemStrategy : StrategyBase
    {
        public TaxonomyItemStrategy()
        {
        }

        /// <summary>
        /// Occurs after the taxonomy item has been deleted.
        /// </summary>
        /// <param name="id">Item Id</param>
        public virtual void OnAfterDeleteTaxonomyItem(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the taxonomy item has been updated.
        /// </summary>
        /// <param name="taxonomyItem">Taxonomy Item Data</param>
        public virtual void OnAfterUpdateTaxonomyItem(TaxonomyItemData taxonomyItem, CmsEventArgs eventArgs)
        { }
    }

   /// <summary>
   /// Independent of TaxonomyItemStrategy: overriding one class's hooks has no effect on the other.
   /// </summary>
   public abstract class TaxonomyStrategy : StrategyBase
   {
        public TaxonomyStrategy()
        {
        }


        public virtual void OnBeforeAdd (TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterAdd(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        {}

        public virtual void OnBeforeUpdate(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterUpdate(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        { }

        public virtual void OnBeforeDelete(long id, int languageId, CmsEventArgs eventArgs)
        { }
        public virtual void OnAfterDelete(long id, int languageId, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// The before hook receives destinationId and the after hook receives newId, so the two
        /// hooks of one copy do not share the same second id parameter.
        /// </summary>
        public virtual void OnBeforeCopy(long sourceId, long destinationId, int languageId, bool deleteSource, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterCopy(long sourceId, long newId, int languageId, bool deleteSource, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// The assign and remove hooks are overloaded on TaxonomyRequest and TaxonomySyncRequest.
        /// C# picks the overload from the argument's static type, so overriding one overload has no
        /// effect when the other request type is passed.
        /// </summary>
        public virtual void OnBeforeAssignItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterAssignItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        { }
        
        public virtual void OnBeforeAssignItem(TaxonomySyncRequest request, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterAssignItem(TaxonomySyncRequest request, CmsEventArgs eventArgs)
        { }


        public virtual void OnBeforeRemoveItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterRemoveItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        { } 

        public virtual void OnBeforeRemoveItem(TaxonomySyncRequest request, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterRemoveItem(TaxonomySyncRequest request, CmsEventArgs eventArgs)
        { } 

       

    }
}
