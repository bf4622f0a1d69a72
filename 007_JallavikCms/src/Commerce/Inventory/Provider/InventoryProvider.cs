/*
 * Base class for configurable inventory providers. Subclasses supply reading, listing and saving
 * of inventory records. The base builds stock queries and stock changes on top of those members. A
 * stock change reads the record, adjusts UnitsInStock and saves it. Event helpers send inventory
 * events to the strategies registered under the Inventory key. Each provider instance loads those
 * strategies once and reuses them. Subclasses choose when to call the helpers. Only the
 * before-save helper also asks each strategy to check for cancellation.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;
using System.Collections.Generic;
using System.Configuration.Provider;
using System.Reflection;

namespace Jallavik.Cms.Commerce.Inventory.Provider
{
    public abstract class InventoryProvider : ProviderBase
    {
        /// <summary>
        /// This list is filled on the first access to StrategyList and is never reloaded for this
        /// provider instance.
        /// </summary>
        private List<InventoryStrategy> _strategyList;

        protected EkRequestInformation RequestInformation
        {
            get
            {
                // Resolved on each use so the current request's context is returned.
                return ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            }
        }

        protected List<InventoryStrategy> StrategyList
        {
            get
            {
                if (_strategyList == null)
                    _strategyList = ObjectFactory.GetStrategyList<InventoryStrategy>("Inventory");

                return _strategyList;
            }
        }

        public abstract InventoryData GetInventory(long entryId);

        public abstract List<InventoryData> GetList(Criteria<InventoryProperty> criteria);

        public abstract void SaveInventory(InventoryData inventory);

        /// <summary>
        /// Each of these readers performs a full GetInventory call and returns a single field.
        /// </summary>
        public virtual int GetUnitsInStock(long entryId)
        {
            return GetInventory(entryId).UnitsInStock;
        }

        public virtual int GetUnitsOnOrder(long entryId)
        {
            return GetInventory(entryId).UnitsOnOrder;
        }

        public virtual int GetReorderLevel(long entryId)
        {
            return GetInventory(entryId).ReorderLevel;
        }

        /// <summary>
        /// The adjustment is done with a read, an add and a SaveInventory call. For example, 10 in
        /// stock plus a quantity of 3 saves 13, and a negative quantity lowers the stock.
        /// </summary>
        public virtual void IncreaseStockLevel(long entryId, int quantity)
        {
            InventoryData Inventory = GetInventory(entryId);

            Inventory.UnitsInStock = Inventory.UnitsInStock + quantity;
            SaveInventory(Inventory);
        }

        /// <summary>
        /// This code applies no lower bound: 2 in stock minus 5 passes -3 to SaveInventory.
        /// </summary>
        public virtual void DecreaseStockLevel(long entryId, int quantity)
        {
            InventoryData Inventory = GetInventory(entryId);

            Inventory.UnitsInStock = Inventory.UnitsInStock - quantity;
            SaveInventory(Inventory);
        }

        /// <summary>
        /// Each strategy gets a new event args object. CheckCancelAction is called with this
        /// method's name right after that strategy's handler and before the next strategy runs.
        /// </summary>
        protected void OnBeforeInventorySave(InventoryData inventory)
        {
            foreach (InventoryStrategy strategy in StrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(inventory.EntryId, RequestInformation);
                strategy.OnBeforeInventorySave(inventory, e);
                strategy.CheckCancelAction(MethodBase.GetCurrentMethod().Name, e);
            }
        }

        /// <summary>
        /// Unlike the before-save helper, this helper and the two below only notify the strategies
        /// and never call CheckCancelAction.
        /// </summary>
        protected void OnAfterInventorySave(InventoryData inventory)
        {
            foreach (InventoryStrategy strategy in StrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(inventory.EntryId, RequestInformation);
                strategy.OnAfterInventorySave(inventory, e);
            }
        }

        protected void OnInventoryReorderLevelReached(InventoryData inventoryData)
        {
            foreach (InventoryStrategy strategy in StrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(inventoryData.EntryId, RequestInformation);
                strategy.OnInventoryReorderLevelReached(inventoryData, e);
            }
        }

        protected void OnInventoryNowInStock(InventoryData inventoryData)
        {
            foreach (InventoryStrategy strategy in StrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(inventoryData.EntryId, RequestInformation);
                strategy.OnInventoryNowInStock(inventoryData, e);
            }
        }
    }
}
