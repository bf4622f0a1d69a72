/*
 * Exposes inventory queries and updates for catalog entries, forwarding each to the inventory
 * provider chosen by InventoryProviderManager. Availability checks combine the provider's units in
 * stock with the catalog entry's inventory-management flag. Saves first pass a permission check
 * for the current user. Add and Update only save entries with a positive EntryId, and they wrap
 * their work in start and end log calls.
 */
namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce.Inventory.Provider;
    using Jallavik.Cms.Instrumentation;
    using System.Collections.Generic;

    public class InventoryManager : CommerceBaseObject, IInventory, Jallavik.Cms.ICmsObject, IInventoryManager
    {


        public InventoryManager() : base()
        {
        }
       
        public InventoryData GetInventory(long entryId)
        {
           return InventoryProviderManager.Provider.GetInventory(entryId);
        }

        public List<InventoryData> GetList(Criteria<InventoryProperty> criteria)
        {
            return InventoryProviderManager.Provider.GetList(criteria);
        }
        public int GetUnitsInStock(long entryId)
        {
            return InventoryProviderManager.Provider.GetUnitsInStock(entryId);
        }

        public int GetUnitsOnOrder(long entryId)
        {
            return InventoryProviderManager.Provider.GetUnitsOnOrder(entryId);
        }

        public int GetReorderLevel(long entryId)
        {
            return InventoryProviderManager.Provider.GetReorderLevel(entryId);
        }

        public void IncreaseStockLevel(long entryId, int quantity)
        {
            InventoryProviderManager.Provider.IncreaseStockLevel(entryId, quantity);
        }

        public void DecreaseStockLevel(long entryId, int quantity)
        {
            InventoryProviderManager.Provider.DecreaseStockLevel(entryId, quantity);
        }
        
        /// <summary>
        /// Defaults to honouring the catalog entry's inventory-disabled flag.
        /// </summary>
        public bool IsItemAvailable(long entryId, int quantity)
        {
            return IsItemAvailable(entryId, quantity, true);
        }

        public bool IsItemAvailable(long entryId, int quantity, bool checkInventoryDisabled)
        {
            bool inventoryDisabled = false;
            // The catalog entry service is only queried when checkInventoryDisabled is true.
            ICatalogEntry catalogEntry = ObjectFactory.GetCatalogEntry();
            if (checkInventoryDisabled)
            {
                inventoryDisabled = catalogEntry.IsInventoryManagementDisabled(entryId);
            }

            // The item counts as available unless inventory is tracked and stock is short.
            // Example: with 3 in stock and tracking on, quantity 5 gives false and quantity 3
            // gives true, because the test is strict. With tracking disabled, the answer is true
            // whatever the stock.
            if (!inventoryDisabled && GetUnitsInStock(entryId) < quantity)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        public InventoryData SaveInventory(InventoryData inventory)
        {
            // The check uses the current request's user, not a user taken from the inventory data;
            // the passed object itself is returned.
            CheckUserPermission(base.RequestInformation.UserId);
            Jallavik.Cms.Commerce.Inventory.Provider.InventoryProviderManager.Provider.SaveInventory(inventory); 
            return inventory;
        }

        public InventoryData Add(InventoryData inventoryData)
        {
            Log.WriteStartMethod();
            InventoryData inserted = null;
            try
            {
                // An EntryId of zero or below is not saved, and the method then returns null.
                if (inventoryData.EntryId > 0)
                {
                    inserted = SaveInventory(inventoryData);
                }
                return inserted;
            }
            finally
            {
                // Runs on every exit, including an exception from the permission check or the
                // provider.
                Log.WriteEndMethod();
            }

        }


        public InventoryData Update(InventoryData inventoryData)
        {
            Log.WriteStartMethod();
            InventoryData updated = null;
            try
            {
                if(inventoryData.EntryId > 0)
                {
                    updated = SaveInventory(inventoryData);
                }
                return updated;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public InventoryData GetItem(long inventoryId)
        {
            Log.WriteStartMethod();
            try
            {
                return GetInventory(inventoryId);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        public System.Collections.Generic.List<InventoryData> GetList(InventoryCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                // Assigning to the base criteria type makes the next call bind to the general
                // overload. Passing criteria directly would resolve to this method again and
                // recurse.
                Criteria<InventoryProperty> tmp = criteria;
                return GetList(tmp);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
    }
}
