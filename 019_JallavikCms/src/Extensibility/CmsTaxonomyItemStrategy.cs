/*
 * Clears the cached "taxonomyItem:" entry after the base delete or update hook for a taxonomy item
 * returns.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// CmsTaxonomyItemStrategy
    /// </summary>
    public class CmsTaxonomyItemStrategy : TaxonomyItemStrategy
    {
        /// <summary>
        /// OnAfterDeleteTaxonomyItem
        /// </summary>
        /// <param name="id">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeleteTaxonomyItem(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteTaxonomyItem(id, eventArgs);
            Context.Cache.Invalidate("taxonomyItem:" + id);

        }

        /// <summary>
        /// Updates key off ItemId, so they reach the same entry as a delete only when ItemId equals
        /// the id that hook receives.
        /// </summary>
        public override void OnAfterUpdateTaxonomyItem(TaxonomyItemData taxonomyItem, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateTaxonomyItem(taxonomyItem, eventArgs);
            Context.Cache.Invalidate("taxonomyItem:" + taxonomyItem.ItemId);
        }
    }
}
