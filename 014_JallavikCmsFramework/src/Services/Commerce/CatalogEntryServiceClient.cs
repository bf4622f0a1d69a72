namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a catalog entry service client.
    /// </summary>
    public class CatalogEntryServiceClient : ServiceClient<ICatalogEntryManager>, ICatalogEntryManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref = "CatalogEntryServiceClient" /> class.
        /// </summary>
        [InjectionConstructor]
        public CatalogEntryServiceClient()
            : base("Commerce/CatalogEntryService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref = "CatalogEntryServiceClient" /> class.
        /// </summary>
        /// <param name = "authenticationToken">Authentication token issued by provider</param>
        public CatalogEntryServiceClient(string authenticationToken)
            : base("Commerce/CatalogEntryService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds a new entry.
        /// </summary>
        /// <param name="entry">The EntryData object to add</param>
        /// <returns>Returns the added entry</returns>
        public EntryData Add(EntryData entry)
        {
            // The entry returned by the service is captured before the finally block closes the
            // connection.
            try
            {
                return this.ServiceInstance.Add(entry);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates an existing entry.
        /// </summary>
        /// <param name="entry">Entry to update</param>
        /// <returns>Returns the updated entry</returns>
        public EntryData Update(EntryData entry)
        {
            try
            {
                return this.ServiceInstance.Update(entry);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes an existing entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to delete</param>
        public void Delete(long entryId)
        {
            try
            {
                this.ServiceInstance.Delete(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function checks in an entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to check in</param>
        public void CheckIn(long entryId)
        {
            // Check-in, check-out, cancel and submit are separate remote calls; this client
            // enforces no order among them.
            try
            {
                this.ServiceInstance.CheckIn(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function checks out an entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to check out</param>
        public void CheckOut(long entryId)
        {
            try
            {
                this.ServiceInstance.CheckOut(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function cancels an entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to cancel</param>
        public void Cancel(long entryId)
        {
            try
            {
                this.ServiceInstance.Cancel(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function submits an entry. 
        /// </summary>
        /// <param name="entryId">ID of the entry to submit</param>
        public void Submit(long entryId)
        {
            try
            {
                this.ServiceInstance.Submit(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function restores a catalog entry to a specified version.
        /// </summary>
        /// <param name="entryId">ID of the entry to restore</param>
        /// <param name="versionId">The version ID to restore to</param>
        public void Restore(long entryId, long versionId)
        {
            try
            {
                // The arguments go in the order entry ID, then version ID; swapping them would
                // still compile, because both are long.
                this.ServiceInstance.Restore(entryId, versionId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function disables inventory level checking for a given entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to disable inventory checking for</param>
        public void DisableInventory(long entryId)
        {
            try
            {
                // Turning inventory checking off or back on is a separate remote call from the
                // stock operations in InventoryServiceClient.
                this.ServiceInstance.DisableInventory(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function enables inventory level checking for a given entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to enable inventory checking for</param>
        public void EnableInventory(long entryId)
        {
            try
            {
                this.ServiceInstance.EnableInventory(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves an entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to retrieve</param>
        /// <returns>Returns the entry for a given ID</returns>
        public EntryData GetItem(long entryId)
        {
            try
            {
                return this.ServiceInstance.GetItem(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of entries.
        /// </summary>
        /// <param name="criteria">Only retrieve entries satisfying the criteria</param>
        /// <returns>Returns a list of entries</returns>
        public List<EntryData> GetList(CatalogEntryCriteria criteria)
        {
            try
            {
                // Overloads are chosen by the criteria type: CatalogEntryCriteria here, and
                // EntryAttributeCriteria in the method below.
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of entries by attribute
        /// </summary>
        /// <param name="criteria">Only retrieve entries satisfying the criteria</param>
        /// <returns>Returns list of entries</returns>
        public List<EntryData> GetList(EntryAttributeCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so ICmsObject callers
        /// and the base class share one value.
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
