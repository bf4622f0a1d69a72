namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents an inventory service client.
    /// </summary>
    public class InventoryServiceClient : ServiceClient<IInventoryManager>, IInventoryManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InventoryServiceClient"/> class.
        /// </summary>
        [InjectionConstructor]
        public InventoryServiceClient()
            : base("Commerce/InventoryService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InventoryServiceClient"/> class.
        /// </summary>
        /// <param name="authenticationToken">Authentication token issued by provider</param>
        public InventoryServiceClient(string authenticationToken)
            : base("Commerce/InventoryService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds an entry to inventory with initial settings.
        /// </summary>
        /// <param name="inventoryData">The InventoryData object to add</param>
        /// <returns>Returns the added InventoryData object.</returns>
        public InventoryData Add(InventoryData inventoryData)
        {
            // Unlike the other methods in this client, Add and Update also catch the exception to log
            // it before the finally block runs.
            try
            {
                return this.ServiceInstance.Add(inventoryData);
            }
            catch (Exception ex)
            {
                // The exception is logged before it goes back to the caller.
                EkException.LogException(ex);
                // A bare throw rethrows the same exception with its original stack trace.
                throw;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates an inventory entry.
        /// </summary>
        /// <param name="inventoryData"> The InventoryData object to update.</param>
        /// <returns>A returned updated InventoryData object.</returns>
        public InventoryData Update(InventoryData inventoryData)
        {
            try
            {
                // This follows the same log-and-rethrow path as Add.
                return this.ServiceInstance.Update(inventoryData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function increases the stock by a given amount.
        /// </summary>
        /// <param name="entryId">ID of the entry to increase inventory for</param>
        /// <param name="quantity">Amount to increase stock by</param>
        public void IncreaseStockLevel(long entryId, int quantity)
        {
            try
            {
                // The quantity is passed through unchecked; the service decides how to treat zero
                // or negative values.
                this.ServiceInstance.IncreaseStockLevel(entryId, quantity);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function decreases the stock by a given amount.
        /// </summary>
        /// <param name="entryId">ID of the entry to decrease inventory from</param>
        /// <param name="quantity">Amount to decrease stock by</param>
        public void DecreaseStockLevel(long entryId, int quantity)
        {
            try
            {
                // The quantity is forwarded unchanged, so any limit on how far stock can fall is
                // applied by the service.
                this.ServiceInstance.DecreaseStockLevel(entryId, quantity);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves an inventory item.
        /// </summary>
        /// <param name="entryId">ID of the entry to retrieve</param>
        /// <returns>Returns the inventory request for a given ID</returns>
        public InventoryData GetItem(long entryId)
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
        /// This function retrieves the stock level for a single catalog entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to get level for</param>
        /// <returns>Returns stock level for a given ID</returns>
        public int GetUnitsInStock(long entryId)
        {
            try
            {
                // The count is read in its own remote call, so it can differ from a count read
                // later once other calls have changed the stock.
                return this.ServiceInstance.GetUnitsInStock(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves the number of units on order for an entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to get number for</param>
        /// <returns>Returns the number of units on order for a given ID</returns>
        public int GetUnitsOnOrder(long entryId)
        {
            try
            {
                return this.ServiceInstance.GetUnitsOnOrder(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves the reorder stock level for an entry.
        /// </summary>
        /// <param name="entryId">ID of the entry to retrieve stock level for.</param>
        /// <returns>Returns the re-order stock level for a given ID</returns>
        public int GetReorderLevel(long entryId)
        {
            try
            {
                return this.ServiceInstance.GetReorderLevel(entryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function determines if a given quantity of a product is available.
        /// </summary>
        /// <param name="entryId">ID of product to check</param>
        /// <param name="quantity">Amount of product to require</param>
        /// <param name="checkInventoryDisabled">Flag to check inventory disabled</param>
        /// <returns>True if available, false if not</returns>
        public bool IsItemAvailable(long entryId, int quantity, bool checkInventoryDisabled = true)
        {
            try
            {
                // The default of true is applied here at compile time and then always sent to the
                // service explicitly.
                return this.ServiceInstance.IsItemAvailable(entryId, quantity, checkInventoryDisabled);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of inventory items.
        /// </summary>
        /// <param name="criteria">Only retrieve items satisfying the criteria</param>
        /// <returns>Returns list of products</returns>
        public List<InventoryData> GetList(InventoryCriteria criteria)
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
