namespace Jallavik.Cms.Framework.Services.Content
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Interfaces.Context;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the LibraryService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class LibraryServiceClient : ServiceClient<ILibraryManager>, ILibraryManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the LibraryServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public LibraryServiceClient() : base("LibraryService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the LibraryServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public LibraryServiceClient(string authenticationToken) : base("LibraryService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the specified LibraryData.
        /// </summary>
        /// <param name="libraryData">The LibraryData.</param>
        /// <returns>A LibraryData</returns>
        public LibraryData Add(LibraryData libraryData)
        {
            try
            {
                // Only the Id is copied onto the caller's libraryData. Other server-assigned
                // values are on the returned object only.
                var added = this.ServiceInstance.Add(libraryData);
                libraryData.Id = added.Id;
                return added;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specified LibraryData.
        /// </summary>
        /// <param name="libraryData">The LibraryData.</param>
        /// <returns>A LibraryData</returns>
        public LibraryData Update(LibraryData libraryData)
        {
            try
            {
                return this.ServiceInstance.Update(libraryData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes Library with the specified Id.
        /// </summary>
        /// <param name="id">The id for the library item to be deleted</param>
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
        /// Gets a specified library item.
        /// </summary>
        /// <param name="id">The unique id for the library.</param>
        /// <returns>A singe unique library item</returns>
        public LibraryData GetItem(long id)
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
        /// Gets a list of library items based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of library items</param>
        /// <returns>A list of LibraryData</returns>
        public List<LibraryData> GetList(LibraryCriteria criteria)
        {
            try
            {
                // The ref call may return a replacement criteria instance, so only the total
                // record count is carried back.
                LibraryCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                // This line throws if criteria or its PagingInfo is null, and the service is still
                // closed in finally.
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of library items based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of library items</param>
        /// <returns>A list of LibraryData</returns>
        List<LibraryData> ILibraryManager.GetListRef(ref LibraryCriteria criteria)
        {
            // The ref parameter is not reassigned. The total record count is written onto the
            // caller's existing object.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Gets a specified Library Item based on the content ID.
        /// </summary>
        /// <param name="contentId">The unique id for the content.</param>
        /// <param name="languageId">Language Id for which the library item is to be retrieved.</param>
        /// <returns>A singe unique library item</returns>
        public LibraryData GetLibraryItemByContentId(long contentId, int languageId = -9999)
        {
            try
            {
                // When the caller omits languageId, -9999 is forwarded as is.
                return this.ServiceInstance.GetLibraryItemByContentId(contentId, languageId);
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
            // The value is shared with the ServiceClient base.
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
