using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents the current Inventory of a catalog entry in stock (quantity)
    /// </summary>
    public interface IInventory : ICmsObject
    {
        /// <summary>
        /// Returns the inventory for a particular entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Populated <see cref="InventoryData"/></returns>
        InventoryData GetInventory(long entryId);

        /// <summary>
        /// Returns the current number of units in stock for a given entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Units</returns>
        int GetUnitsInStock(long entryId);

        /// <summary>
        /// Returns the current number of units on order for a given entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Units</returns>
        int GetUnitsOnOrder(long entryId);

        /// <summary>
        /// Returns the inventory re-order threshold for a given entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Units</returns>
        int GetReorderLevel(long entryId);

        /// <summary>
        /// Increases the stock level of an entry by a given quantity
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="quantity"></param>
        void IncreaseStockLevel(long entryId, int quantity);

        /// <summary>
        /// Decreases the stock level of an entry by a given quantity
        /// </summary>
        /// <remarks>
        /// The quantity will not reduce the stock level below zero
        /// </remarks>
        /// <param name="entryId"></param>
        /// <param name="quantity"></param>
        void DecreaseStockLevel(long entryId, int quantity);

        /// <summary>
        /// Determines whether an item is in stock
        /// </summary>
        /// <remarks>
        /// Returns TRUE when the current stock level is greater than the requested qty
        /// </remarks>
        /// <param name="entryId"></param>
        /// <param name="quantity"></param>
        /// <returns></returns>
        bool IsItemAvailable(long entryId, int quantity);

        /// <summary>
        /// Determines whether an item is in stock
        /// </summary>
        /// <remarks>
        /// Returns TRUE when the current stock level is greater than the requested qty
        /// </remarks>
        /// <param name="entryId">The <see cref="EntryData.Id"/></param>
        /// <param name="quantity">The requested quantity</param>
        /// <returns></returns>
        bool IsItemAvailable(long entryId, int quantity, bool checkInventoryDisabled);

        /// <summary>
        /// Inserts or updates inventory data for a product
        /// </summary>
        /// <remarks>
        /// If the <see cref="InventoryData.Id"/> property has a value, then <see cref="InventoryData"/> will be updated else <see cref="InventoryData"/> will be inserted
        /// </remarks>
        /// <param name="inventory"></param>
        /// <returns></returns>
        InventoryData SaveInventory(InventoryData inventory);

        /// <summary>
        /// Returns a filtered list of <see cref="InventoryData"/>
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<InventoryData> GetList(Criteria<InventoryProperty> criteria);

    } // End public interface
} // End namespace
