/*
 * Clears the cached "taxonomy:" entry for a taxonomy after the base delete or update hook returns.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// CmsTaxonomyStrategy
    /// </summary>
    public class CmsTaxonomyStrategy : TaxonomyStrategy
    {
        /// <summary>
        /// OnAfterDelete
        /// </summary>
        /// <param name="id">long</param>
        /// <param name="languageId">int</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDelete(long id, int languageId, CmsEventArgs eventArgs)
        {
            base.OnAfterDelete(id, languageId, eventArgs);
            // languageId is not part of the key, so a delete for one language clears the entry
            // shared by every language with that id.
            Context.Cache.Invalidate("taxonomy:" + id);

        }

        public override void OnAfterUpdate(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdate(taxonomyData, eventArgs);
            Context.Cache.Invalidate("taxonomy:" + taxonomyData.Id);
        }


    }
}
