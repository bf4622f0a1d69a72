namespace Jallavik.Cms.Framework.Services.Organization
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Organization;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the TaxonomyItemService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class TaxonomyItemServiceClient : ServiceClient<ITaxonomyItemManager>, ITaxonomyItemManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the TaxonomyItemServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public TaxonomyItemServiceClient() : base("TaxonomyItemService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the TaxonomyItemServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public TaxonomyItemServiceClient(string authenticationToken) : base("TaxonomyItemService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the specified taxonomyItemData.
        /// </summary>
        /// <param name="taxonomyItemData">The taxonomyItemData.</param>
        /// <returns>A TaxonomyItemData Object</returns>
        public TaxonomyItemData Add(TaxonomyItemData taxonomyItemData)
        {
            try
            {
                // Only the Id is copied onto the caller's taxonomyItemData. Other fields the
                // server fills in are available only on the returned object.
                var added = this.ServiceInstance.Add(taxonomyItemData);
                taxonomyItemData.Id = added.Id;
                return added;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specified taxonomyItemData.
        /// </summary>
        /// <param name="taxonomyItemData">The taxonomyItemData.</param>
        /// <returns>A TaxonomyItemData Object</returns>
        public TaxonomyItemData Update(TaxonomyItemData taxonomyItemData)
        {
            try
            {
                return this.ServiceInstance.Update(taxonomyItemData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes TaxonomyItem with the specified Id.
        /// </summary>
        /// <param name="taxonomyId">The unique id for the taxonomy to be deleted</param>
        /// <param name = "taxonomyItemId">The unique id for the taxonomy item to be deleted</param>
        /// <param name = "type">The unique Id for the taxonomy item type</param>
        public void Delete(long taxonomyId, long taxonomyItemId, EkEnumeration.TaxonomyItemType type)
        {
            try
            {
                // The item is identified by taxonomy, item id and item type together, and all
                // three are forwarded unchanged.
                this.ServiceInstance.Delete(taxonomyId, taxonomyItemId, type);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Reorders a taxonomy item
        /// </summary>
        /// <param name="taxonomyId">The unique id of the taxonomy</param>
        /// <param name="itemId">The unique id of the item to reorder</param>
        /// <param name="position">The new position of the taxonomy item</param>
        /// <param name="itemType">The type of item</param>
        /// <param name="forAllLanguages">Item is reordered for all languages, default is false.</param>
        public void Reorder(long taxonomyId, long itemId, int position, EkEnumeration.TaxonomyReorderItemType itemType, bool forAllLanguages = false)
        {
            try
            {
                // position and forAllLanguages are forwarded unchanged. forAllLanguages defaults
                // to false, so by default only one language's order is changed.
                this.ServiceInstance.Reorder(taxonomyId, itemId, position, itemType, forAllLanguages);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Retrieves a list of items based on criteria
        /// </summary>
        /// <param name="criteria">TaxonomyItemCriteria</param>
        /// <returns>List of TaxonomyItemData</returns>
        public List<TaxonomyItemData> GetList(TaxonomyItemCriteria criteria)
        {
            try
            {
                // The ref call may return a different criteria instance. Only the total record
                // count is copied back to the caller's criteria afterwards.
                TaxonomyItemCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                // If criteria or its PagingInfo is null, this line throws. The finally block still
                // closes the service.
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Retrieves a list of items based on criteria
        /// </summary>
        /// <param name="criteria">TaxonomyItemCriteria</param>
        /// <returns>List of TaxonomyItemData</returns>
        List<TaxonomyItemData> ITaxonomyItemManager.GetListRef(ref TaxonomyItemCriteria criteria)
        {
            // The caller's ref variable is left pointing at the same object, which has been
            // updated with the total record count.
            return this.GetList(criteria);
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
    }
}
