using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Provides a base class for Inventory extensibility points.
    /// </summary>
    public abstract class InventoryStrategy : StrategyBase
    {
        /// <summary>
        /// Occurs before a product's inventory is saved.
        /// </summary>
        public virtual void OnBeforeInventorySave(InventoryData inventoryData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Occurs after a product's inventory has been saved.
        /// </summary>
        public virtual void OnAfterInventorySave(InventoryData inventoryData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Occurs when a product's inventory level reaches its specified reorder level.
        /// </summary>
        public virtual void OnInventoryReorderLevelReached(InventoryData inventoryData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Occurs when a product's inventory level reaches its out-of-stock level,
        /// then later returns to an in-stock level. This method does not get called if 
        /// the item has always had an in-stock level.
        /// </summary>
        public virtual void OnInventoryNowInStock(InventoryData inventoryData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// The now-in-stock hook fires only on a move from out-of-stock back to in-stock, not on
        /// every save that has stock.
        /// </summary>
        protected InventoryStrategy()
            : base()
        {
        }
    }
}
