/*
 * Passes inventory operations to an IInventoryManager service created lazily from
 * RequestInformation: add, update, raising and lowering stock, reading stock figures, checking
 * availability and listing. Unlike the address and catalog managers, no IsCommerceEnabled check is
 * made, so every call reaches the service. Each method logs any exception through
 * EkException.LogException and rethrows it with throw;, so failures are never turned into default
 * values here.
 */
namespace Jallavik.Cms.Framework.Commerce
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Commerce;
    using System.Collections.Generic;

    using Criteria = Jallavik.Cms.Common.Criteria<Jallavik.Cms.Commerce.InventoryProperty>;

    public class InventoryManager : CmsApi<InventoryManager>
    {
        /// <summary>
        /// Null until InventoryService is first read, then shared by all calls on this manager.
        /// </summary>
        private IInventoryManager _inventoryservice;
        public InventoryManager() { }
        public InventoryManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The factory is called once, with RequestInformation as it is on that first read.
        /// </summary>
        protected IInventoryManager InventoryService
        {
            get
            {
                if (_inventoryservice == null)
                {
                    _inventoryservice = ObjectFactory.GetInventoryManager(RequestInformation);
                }
                return _inventoryservice;
            }
        }

        /// <summary>
        /// Add new inventory data
        /// </summary>
        /// <param name="inventoryData">Inventory data</param>
        public InventoryData Add(InventoryData inventoryData)
        {
            try
            {
                return InventoryService.Add(inventoryData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Update
        /// </summary>
        /// <param name="inventoryData">Inventory data</param>
        public InventoryData Update(InventoryData inventoryData)
        {
            try
            {
                return InventoryService.Update(inventoryData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Increase Stock Level
        /// </summary>
        /// <param name="entryId">Entry Id</param>
        /// <param name="quantity">Stock amount</param>
        public void IncreaseStockLevel(long entryId, int quantity)
        {
            try
            {
                // quantity is forwarded without a sign or range check. This wrapper does not read
                // the level before or after, so a caller that needs the new value must call
                // GetUnitsInStock afterwards.
                InventoryService.IncreaseStockLevel(entryId, quantity);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Decrease Stock Level
        /// </summary>
        /// <param name="entryId">Entry Id</param>
        /// <param name="quantity">Stock amount</param>
        public void DecreaseStockLevel(long entryId, int quantity)
        {
            try
            {
                // Same as IncreaseStockLevel: quantity reaches the service unchecked, and the
                // resulting level is not returned.
                InventoryService.DecreaseStockLevel(entryId, quantity);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get inventory by id
        /// </summary>
        /// <param name="entryId">Entry Id</param>
        public InventoryData GetItem(long entryId)
        {
            try
            {
                // Looks up inventory by the catalog entry id, the same key the stock-level methods
                // use.
                return InventoryService.GetItem(entryId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get UnitsInStock by entery id
        /// </summary>
        /// <param name="entryId">Entry Id</param>
        public int GetUnitsInStock(long entryId)
        {
            try
            {
                // There is no fallback value. When the service fails, the caller sees the rethrown
                // exception rather than a default such as 0.
                return InventoryService.GetUnitsInStock(entryId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Get UnitsOnOrder by entery id
        /// </summary>
        /// <param name="entryId">Entry Id</param>
        public int GetUnitsOnOrder(long entryId)
        {
            try
            {
                return InventoryService.GetUnitsOnOrder(entryId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Get ReorderLevel by entery id
        /// </summary>
        /// <param name="entryId">Entry Id</param>
        public int GetReorderLevel(long entryId)
        {
            try
            {
                return InventoryService.GetReorderLevel(entryId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// checkInventoryDisabled defaults to true. C# places optional values at each call site
        /// when it is compiled, so IsItemAvailable(42, 3) sends true, and changing the default
        /// affects a caller only after that caller is recompiled.
        /// </summary>
        public bool IsItemAvailable(long entryId, int quantity, bool checkInventoryDisabled = true)
        {
            try
            {
                return InventoryService.IsItemAvailable(entryId, quantity, checkInventoryDisabled);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get inventory list based on criteria
        /// </summary>
        /// <param name="criteria">Inventory criteria </param>
        public List<InventoryData> GetList(InventoryCriteria criteria)
        {
            try
            {
                // Criteria go to the service unchanged, and the list comes back as the service
                // returns it.
                return InventoryService.GetList(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
