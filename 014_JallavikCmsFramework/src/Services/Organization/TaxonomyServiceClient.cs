namespace Jallavik.Cms.Framework.Services.Organization
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Organization;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the TaxonomyService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class TaxonomyServiceClient : ServiceClient<ITaxonomyManager>, ITaxonomyManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the TaxonomyServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public TaxonomyServiceClient() : base("TaxonomyService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the TaxonomyServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public TaxonomyServiceClient(string authenticationToken) : base("TaxonomyService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the specified taxonomyData.
        /// </summary>
        /// <param name="taxonomyData">The taxonomyData.</param>
        /// <returns>A TaxonomyData Object</returns>
        public TaxonomyData Add(TaxonomyData taxonomyData)
        {
            try
            {
                // The new taxonomy's Id is written back onto the argument so both objects carry
                // the same Id. Anything else the server set is only on the returned object.
                var added = this.ServiceInstance.Add(taxonomyData);
                taxonomyData.Id = added.Id;
                return added;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specified taxonomyData.
        /// </summary>
        /// <param name="taxonomyData">The taxonomyData.</param>
        /// <returns>A TaxonomyData Object</returns>
        public TaxonomyData Update(TaxonomyData taxonomyData)
        {
            try
            {
                return this.ServiceInstance.Update(taxonomyData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes Taxonomy with the specified Id.
        /// </summary>
        /// <param name="taxonomyId">The id for the Taxonomy to be deleted</param>
        public void Delete(long taxonomyId)
        {
            try
            {
                this.ServiceInstance.Delete(taxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a specified taxonomy.
        /// </summary>
        /// <param name="id">The Unique Id for the taxonomy to be returned.</param>
        /// <returns>TaxonomyData</returns>
        public TaxonomyData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a specified taxonomy.
        /// </summary>
        /// <param name="path">The path for the taxonomy to be returned</param>
        /// <returns>TaxonomyData</returns>
        public TaxonomyData GetItem(string path)
        {
            try
            {
                // This overload looks up the taxonomy by path instead of Id. The string is passed
                // through unchanged.
                return this.ServiceInstance.GetItem(path);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Get the specified taxonomy items with a tree widget structure from the top-level
        /// </summary>
        /// <param name="taxonomyId">The id of the taxonomy to get</param>
        /// <param name="depth">Used to determine how many levels of items to return in the tree</param>
        /// <param name="includeItems">Determines whether or not items is included.</param>
        /// <param name="pagingInfo">Used to determine the start and end range of items to return</param>
        /// <param name="type">The type of taxonomy</param>
        /// <param name="sortOrder">Enum determining taxonomy sort order</param>
        /// <returns>The list of taxonomies belonging two the top-level</returns>
        public TaxonomyData GetTree(long taxonomyId, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, EkEnumeration.TaxonomyType type = default(EkEnumeration.TaxonomyType), EkEnumeration.TaxonomyItemsSortOrder sortOrder = default(EkEnumeration.TaxonomyItemsSortOrder))
        {
            try
            {
                // The defaults are one level deep, no items, no paging and default enum values.
                // They apply only when the caller omits those arguments. A null pagingInfo is
                // forwarded as null.
                return this.ServiceInstance.GetTree(taxonomyId, depth, includeItems, pagingInfo, type, sortOrder);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Get the specified taxonomy items with a tree widget structure from the top-level
        /// </summary>
        /// <param name="taxonomyPath">The path of the taxonomy to get</param>
        /// <param name="depth">Used to determine how many levels of items to return in the tree</param>
        /// <param name="includeItems">Determines whether or not items is included.</param>
        /// <param name="pagingInfo">Used to determine the start and end range of items to return</param>
        /// <param name="type">The type of taxonomy</param>
        /// <param name="sortOrder">Enum determining taxonomy sort order</param>
        /// <returns>The list of taxonomies belonging two the top-level</returns>
        public TaxonomyData GetTree(string taxonomyPath, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, EkEnumeration.TaxonomyType type = default(EkEnumeration.TaxonomyType), EkEnumeration.TaxonomyItemsSortOrder sortOrder = default(EkEnumeration.TaxonomyItemsSortOrder))
        {
            try
            {
                // This is the path-based form of GetTree with the same defaults, forwarded
                // unchanged to the service.
                return this.ServiceInstance.GetTree(taxonomyPath, depth, includeItems, pagingInfo, type, sortOrder);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of taxonomies based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of taxonomies</param>
        /// <returns>A list of TaxonomyData</returns>
        public List<TaxonomyData> GetList(TaxonomyCriteria criteria)
        {
            try
            {
                // The ref call may return a replacement criteria instance. Only the total record
                // count is carried back to the caller's object.
                TaxonomyCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of taxonomies based on specified custom property criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of taxonomies</param>
        /// <returns>A list of TaxonomyData</returns>
        public List<TaxonomyData> GetList(TaxonomyCustomPropertyCriteria criteria)
        {
            try
            {
                // The custom-property query uses its own service method, GetListTaxCustRef, with
                // the same copy-back of the total record count.
                TaxonomyCustomPropertyCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListTaxCustRef(ref tempCriteria);
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            catch (System.Exception e)
            {
                // The exception is logged and then rethrown with "throw;", which keeps the
                // original stack trace for the caller.
                EkException.LogException(e);
                throw;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of taxonomies based on specified custom property criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of taxonomies</param>
        /// <returns>The list of taxonomies.</returns>
        List<TaxonomyData> ITaxonomyManager.GetListTaxCustRef(ref TaxonomyCustomPropertyCriteria criteria)
        {
            // The ref argument is not reassigned. The total record count reaches the caller
            // through the object it already holds.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Gets a list of taxonomies based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of taxonomies</param>
        /// <returns>The list of taxonomies.</returns>
        List<TaxonomyData> ITaxonomyManager.GetListRef(ref TaxonomyCriteria criteria)
        {
            // Overload resolution picks GetList(TaxonomyCriteria) here because criteria has that
            // static type.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Retrieves a list of Taxonomy Configurations for a specific taxonomy 
        /// </summary>
        /// <param name="taxonomyId">The Id of the taxonomy</param>
        /// <returns>A list of Configurations</returns>
        public List<EkEnumeration.TaxonomyConfiguration> GetTaxonomyConfigurationList(long taxonomyId)
        {
            try
            {
                return this.ServiceInstance.GetTaxonomyConfigurationList(taxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates a Taxonomies Configurations
        /// </summary>
        /// <param name="taxonomyId">The unique id for the taxonomy</param>
        /// <param name="configurationList">The list of taxonomy configurations</param>
        public void UpdateTaxonomyConfigurations(long taxonomyId, List<EkEnumeration.TaxonomyConfiguration> configurationList)
        {
            try
            {
                this.ServiceInstance.UpdateTaxonomyConfigurations(taxonomyId, configurationList);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Reorders a taxonomy.
        /// </summary>
        /// <param name="taxonomyId">The unique id of the taxonomy</param>
        /// <param name="position">The new position of the taxonomy item</param>
        /// <param name="forAllLanguages">Item is reordered for all languages, default is false.</param>
        public void Reorder(long taxonomyId, int position, bool forAllLanguages = false)
        {
            try
            {
                // There is no item type in this overload: the taxonomy itself is moved to the
                // given position.
                this.ServiceInstance.Reorder(taxonomyId, position, forAllLanguages);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method imports a taxonomy.
        /// <remarks>
        /// The imported XML can be determined by running the GetItem Api against the taxonomy being copied.
        /// It will return the taxonomyXml in the taxonomyData.XmlConfiguration property.
        /// </remarks>
        /// </summary>
        /// <param name="taxonomyXml">A well formed taxonomy XML string.</param>
        /// <param name="title">The title of the new taxonomy being created</param>
        /// <returns>The Id of the new taxonomy that was created on successful import</returns>
        public long ImportTaxonomy(string taxonomyXml, string title)
        {
            try
            {
                // The Id returned by the service is passed straight back to the caller.
                return this.ServiceInstance.ImportTaxonomy(taxonomyXml, title);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Moves a taxonomy to a new language
        /// </summary>
        /// <param name="sourceTaxonomyId">The source id of the taxonomy</param>
        /// <param name="destinationTaxonomyId">The destination taxonomy id</param>
        public void MoveTaxonomy(long sourceTaxonomyId, long destinationTaxonomyId)
        {
            try
            {
                this.ServiceInstance.MoveTaxonomy(sourceTaxonomyId, destinationTaxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets or sets request information details including performance and auditing.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
        public void Delete(long contentId, int LanguageId)
        {
            try
            {
                ServiceInstance.Delete(contentId, LanguageId);
            }
            finally
            {
                CloseService();
            }
        }

        public void Delete(string[] ids, int LanguageId)
        {
            try
            {
                ServiceInstance.Delete(ids, LanguageId);
            }
            finally
            {
                CloseService();
            }
        }
    }
}
