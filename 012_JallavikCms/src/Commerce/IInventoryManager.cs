using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents the current Inventory of a catalog entry in stock (quantity)
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(InventoryData))]
    [ServiceKnownType(typeof(InventoryProperty))]
    [ServiceKnownType(typeof(InventoryCriteria))]
    [ServiceKnownType(typeof(EkEnumeration.CatalogEntryType))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface IInventoryManager : ICmsObject
    {
        /// <summary>
        /// Inserts a new inventory item
        /// </summary>
        [OperationContract(Action = "Add")]
        InventoryData Add(InventoryData inventory);

        /// <summary>
        /// Updates a current inventory item
        /// </summary>
        [OperationContract(Action = "Update")]
        InventoryData Update(InventoryData inventory);

        /// <summary>
        /// Returns the inventory for a particular entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Populated <see cref="InventoryData"/></returns>
        [OperationContract(Action = "GetItem")]
        InventoryData GetItem(long entryId);

        /// <summary>
        /// Returns the current number of units in stock for a given entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Units</returns>
        [OperationContract(Action = "GetUnitsInStock")]
        int GetUnitsInStock(long entryId);

        /// <summary>
        /// Returns the current number of units on order for a given entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Units</returns>
        [OperationContract(Action = "GetUnitsOnOrder")]
        int GetUnitsOnOrder(long entryId);

        /// <summary>
        /// Returns the re-order limit for a given entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>Units</returns>
        [OperationContract(Action = "GetReorderLevel")]
        int GetReorderLevel(long entryId);

        /// <summary>
        /// Increases the stock level of an entry by a given quantity
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="quantity"></param>
        [OperationContract(Action = "IncreaseStockLevel")]
        void IncreaseStockLevel(long entryId, int quantity);

        /// <summary>
        /// Decreases the stock level of an entry by a given quantity
        /// </summary>
        /// <remarks>
        /// The quantity will not reduce the stock level below zero
        /// </remarks>
        /// <param name="entryId"></param>
        /// <param name="quantity"></param>
        [OperationContract(Action = "DecreaseStockLevel")]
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
        [OperationContract(Action = "IsItemAvailable")]
        bool IsItemAvailable(long entryId, int quantity, bool checkInventoryDisabled = true);

        /// <summary>
        /// Returns a filtered list of <see cref="InventoryData"/>
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        [OperationContract(Action = "GetList")]
        List<InventoryData> GetList(InventoryCriteria criteria);
        
    } // End public interface
} // End namespace
