using System.Collections.Generic;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Inventory.Provider
{
    /// <summary>
    /// The inventory kept in the CMS database (the inventoryProvider section's default provider
    /// name): stock levels through the inventory data layer, with the inventory strategies told
    /// before and after a save, when the stock falls to its reorder level and when an entry that
    /// was out of stock has stock again.
    /// </summary>
    public class JallavikInventoryProvider : InventoryProvider
    {
        private InventoryDal InventoryDal
        {
            get { return new InventoryDal(RequestInformation); }
        }

        public override InventoryData GetInventory(long entryId)
        {
            return InventoryDal.GetInventory(entryId);
        }

        public override List<InventoryData> GetList(Criteria<InventoryProperty> criteria)
        {
            return InventoryDal.GetList(criteria);
        }

        public override void SaveInventory(InventoryData inventory)
        {
            OnBeforeInventorySave(inventory);
            InventoryDal dal = InventoryDal;
            InventoryData before = dal.GetInventory(inventory.EntryId);
            dal.SaveInventory(inventory);
            OnAfterInventorySave(inventory);

            if (inventory.UnitsInStock <= inventory.ReorderLevel && (before == null || before.UnitsInStock > before.ReorderLevel))
            {
                OnInventoryReorderLevelReached(inventory);
            }
            if (before != null && before.UnitsInStock <= 0 && inventory.UnitsInStock > 0)
            {
                OnInventoryNowInStock(inventory);
            }
        }
    }
}
