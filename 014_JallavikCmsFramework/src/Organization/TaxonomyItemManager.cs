/*
 * Manages the items attached to taxonomies (add, update, delete, reorder and list) by forwarding
 * to an ITaxonomyItemManager service. The service is created on first use from ObjectFactory with
 * the current RequestInformation and then cached. Each method logs any exception through
 * EkException.LogException and rethrows it with the original stack trace.
 */
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Organization;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Organization
{
    public class TaxonomyItemManager : CmsApi<TaxonomyItemManager>
    {
        private ITaxonomyItemManager _taxonomyService;

        public TaxonomyItemManager() : base() { }
        public TaxonomyItemManager(ApiAccessMode mode) : base(mode) { }

        protected ITaxonomyItemManager TaxonomyService
        {
            get
            {
                // Created only while the field is null, so later calls on this instance reuse the
                // same service.
                return _taxonomyService ?? (_taxonomyService = ObjectFactory.GetTaxonomyItemManager(RequestInformation));
            }
        }

        public TaxonomyItemData Add(TaxonomyItemData taxonomyData)
        {
            try
            {
                return TaxonomyService.Add(taxonomyData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TaxonomyItemData Update(TaxonomyItemData taxonomyData)
        {
            try
            {
                return TaxonomyService.Update(taxonomyData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// An item is identified by the owning taxonomy ID, the item ID and its TaxonomyItemType
        /// together; all three are forwarded as given.
        /// </summary>
        public void Delete(long taxonomyId, long taxonomyItemId, TaxonomyItemType type)
        {
            try
            {
                TaxonomyService.Delete(taxonomyId, taxonomyItemId, type);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// forAllLanguages defaults to false. position is passed through with no range check here.
        /// </summary>
        public void Reorder(long taxonomyId, long itemId, int position, TaxonomyReorderItemType itemType, bool forAllLanguages = false)
        {
            try
            {
                TaxonomyService.Reorder(taxonomyId, itemId, position, itemType, forAllLanguages);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TaxonomyItemData> GetList(TaxonomyItemCriteria criteria)
        {
            try
            {
                return TaxonomyService.GetList(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
