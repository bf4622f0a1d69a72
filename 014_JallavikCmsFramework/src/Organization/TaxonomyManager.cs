/*
 * Handles taxonomies themselves by forwarding to an ITaxonomyManager service: configuration,
 * creation, deletion, updates, lookup by ID or path, tree retrieval, reordering, listing, XML
 * import and moving. The service is built on first access through ObjectFactory with the current
 * RequestInformation and kept for the life of the instance. Every method wraps its call so that an
 * exception is logged via EkException.LogException and then rethrown unchanged. Several members
 * are overloaded by argument type, so the declared type of an ID, path or criteria object decides
 * which service overload runs.
 */
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Organization;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Organization
{
    public class TaxonomyManager : CmsApi<TaxonomyManager>
    {
        /// <summary>
        /// Null until TaxonomyService is first read.
        /// </summary>
        private ITaxonomyManager _taxonomyService;

        public TaxonomyManager() : base() { }
        public TaxonomyManager(ApiAccessMode mode) : base(mode) { }

        protected ITaxonomyManager TaxonomyService
        {
            get
            {
                // The factory is called on any read where the field is still null; once a service
                // is stored, it is reused.
                return _taxonomyService ?? (_taxonomyService = ObjectFactory.GetTaxonomyManager(RequestInformation));
            }
        }

        /// <summary>
        /// The whole configuration list is forwarded in one call for the given taxonomy; nulls and
        /// duplicates are not filtered here.
        /// </summary>
        public void UpdateTaxonomyConfigurations(long taxonomyId, List<TaxonomyConfiguration> configurationList)
        {
            try
            {
                TaxonomyService.UpdateTaxonomyConfigurations(taxonomyId, configurationList);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TaxonomyData Add(TaxonomyData taxonomyData)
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
        public void Delete(long taxonomyId)
        {
            try
            {
                TaxonomyService.Delete(taxonomyId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Adds a language ID to the delete, unlike the single-argument overload above.
        /// </summary>
        public void Delete(long taxonomyId, int LanguageId)
        {
            try
            {
                TaxonomyService.Delete(taxonomyId, LanguageId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// IDs arrive as strings and are passed on without parsing, so conversion and invalid
        /// entries are left to the service.
        /// </summary>
        public void Delete(string[] taxonomyIds, int LanguageId)
        {
            try
            {
                TaxonomyService.Delete(taxonomyIds,LanguageId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        

        public TaxonomyData Update(TaxonomyData taxonomyData)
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

        public TaxonomyData GetItem(long id)
        {
            try
            {
                return TaxonomyService.GetItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Looks up a taxonomy by path string instead of numeric ID; the path is forwarded
        /// unmodified.
        /// </summary>
        public TaxonomyData GetItem(string path)
        {
            try
            {
                return TaxonomyService.GetItem(path);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// A call with only an ID sends depth 1, includeItems false, null paging, TaxonomyType.All
        /// and SortOrder ordering to the service. Optional defaults are compiled into callers, so
        /// changing them requires callers to be rebuilt.
        /// </summary>
        public TaxonomyData GetTree(long taxonomyId,
            int depth = 1,
            bool includeItems = false,
            PagingInfo pagingInfo = null,
            TaxonomyType type = TaxonomyType.All,
            TaxonomyItemsSortOrder sortOrder = TaxonomyItemsSortOrder.SortOrder )
        {
            try
            {
                return TaxonomyService.GetTree(taxonomyId, depth, includeItems, pagingInfo, type, sortOrder);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Same defaults as the ID-based overload, but the tree root is identified by path.
        /// </summary>
        public TaxonomyData GetTree(string taxonomyPath,
            int depth = 1,
            bool includeItems = false,
            PagingInfo pagingInfo = null,
            TaxonomyType type = TaxonomyType.All,
            TaxonomyItemsSortOrder sortOrder = TaxonomyItemsSortOrder.SortOrder )
        {
            try
            {
                return TaxonomyService.GetTree(taxonomyPath, depth, includeItems, pagingInfo, type, sortOrder);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// forAllLanguages defaults to false; the position is forwarded with no range check here.
        /// </summary>
        public void Reorder(long taxonomyId, int position, bool forAllLanguages = false)
        {
            try
            {
                TaxonomyService.Reorder(taxonomyId, position, forAllLanguages);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TaxonomyData> GetList(TaxonomyCriteria criteria)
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

        /// <summary>
        /// Separate overload for custom-property criteria; the criteria's declared type selects the
        /// service method.
        /// </summary>
        public List<TaxonomyData> GetList(TaxonomyCustomPropertyCriteria criteria)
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
        public List<TaxonomyConfiguration> GetTaxonomyConfigurationList(long taxonomyId)
        {
            try
            {
                return TaxonomyService.GetTaxonomyConfigurationList(taxonomyId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the long produced by the service's import of the given XML and title.
        /// </summary>
        public long ImportTaxonomy(string taxonomyXml, string title)
        {
            try
            {
                return TaxonomyService.ImportTaxonomy(taxonomyXml, title);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void MoveTaxonomy(long sourceTaxonomyId, long destinationTaxonmyId)
        {
            try
            {
                TaxonomyService.MoveTaxonomy(sourceTaxonomyId, destinationTaxonmyId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
