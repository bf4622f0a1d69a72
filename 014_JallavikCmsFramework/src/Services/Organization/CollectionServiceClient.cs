namespace Jallavik.Cms.Framework.Services.Organization
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Organization;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the CollectionService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class CollectionServiceClient : ServiceClient<ICollectionManager>, ICollectionManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the CollectionServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public CollectionServiceClient() : base("CollectionService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the CollectionServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public CollectionServiceClient(string authenticationToken) : base("CollectionService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the specified contentCollectionData.
        /// </summary>
        /// <param name="contentCollectionData">The contentCollectionData.</param>
        /// <returns>A ContentCollectionData</returns>
        public ContentCollectionData Add(ContentCollectionData contentCollectionData)
        {
            // The connection is closed in the finally block, so it is closed whether the service
            // call returns or throws. The exception still reaches the caller.
            try
            {
                var added = this.ServiceInstance.Add(contentCollectionData);
                // The caller's own object gets the service-assigned Id. Code that keeps using the
                // argument rather than the return value then sees the new Id. If the service
                // throws, the argument is left unchanged.
                contentCollectionData.Id = added.Id;
                return added;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specified contentCollectionData.
        /// </summary>
        /// <param name="contentCollectionData">The contentCollectionData.</param>
        /// <returns>A ContentCollectionData</returns>
        public ContentCollectionData Update(ContentCollectionData contentCollectionData)
        {
            // Update returns whatever the service sends back. Unlike Add, no field is copied onto
            // the argument, so callers must use the return value to see server-side changes.
            try
            {
                return this.ServiceInstance.Update(contentCollectionData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes a collection with the specified Id.
        /// </summary>
        /// <param name="id">The id for the collection to be deleted</param>
        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a specified collection.
        /// </summary>
        /// <param name="id">The unique id for the collection.</param>
        /// <returns>A singe unique collection</returns>
        public ContentCollectionData GetItem(long id)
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
        /// Gets a list of all collections based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The Collection Criteria object used to refine the list of collections.</param>
        /// <returns>A list of Collections that met the specified parameters of the criteria.</returns>
        public List<ContentCollectionData> GetList(CollectionCriteria criteria)
        {
            // If criteria is null, this throws a NullReferenceException when the total is copied
            // back. CloseService still runs because of the finally block.
            try
            {
                // The ref call may replace tempCriteria with a different instance, so it is kept
                // apart from the caller's reference. Only the total record count is copied back to
                // the original object.
                CollectionCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                // Paging relies on this copy. For example, if the service reports TotalRecords =
                // 250 for a page size of 50, the caller's PagingInfo now holds 250 and can show 5
                // pages. Other fields the service changed on tempCriteria are not copied.
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of all collections based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The Collection Criteria object used to refine the list of collections.</param>
        /// <returns>A list of Collections that met the specified parameters of the criteria.</returns>
        List<ContentCollectionData> ICollectionManager.GetListRef(ref CollectionCriteria criteria)
        {
            // The ref argument is never reassigned here. The caller's reference stays the same
            // object, and GetList writes the total record count onto it.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Assigns Content to the collection
        /// </summary>
        /// <param name="collectionId">The ID of the collection to which to add the content</param>
        /// <param name="contentId">The ID of the content to add to the collection</param>
        public void AddContent(long collectionId, long contentId)
        {
            try
            {
                this.ServiceInstance.AddContent(collectionId, contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Delete Content to the collection
        /// </summary>
        /// <param name="collectionId">The ID of the collection to which to delete the content</param>
        /// <param name="contentId">The ID of the content to delete to the collection</param>
        public void DeleteContent(long collectionId, long contentId)
        {
            try
            {
                this.ServiceInstance.DeleteContent(collectionId, contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Update the position of the content in the collection based on the enumeration passed in
        /// </summary>
        /// <param name="collectionId">The Id of the collection</param>
        /// <param name="contentIdlist">The Idlist of the content to add</param>
        public void UpdateItemOrder(long collectionId, IEnumerable<long> contentIdlist)
        {
            try
            {
                this.ServiceInstance.UpdateItemOrder(collectionId, contentIdlist);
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
            // These accessors pass the request information through to the ServiceClient base, so
            // the explicit ICmsObject view and the base class share one value.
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
