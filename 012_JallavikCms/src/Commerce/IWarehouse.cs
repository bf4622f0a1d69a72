/*
 * Declares warehouse operations: add, update, delete and lookup by id, a criteria list query, and
 * reading or marking the default warehouse.
 */
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    public interface IWarehouse : ICmsObject
    {
        WarehouseData Add(WarehouseData warehouseData);
        void Delete(long warehouseId);
        WarehouseData Update(WarehouseData warehouseData);
        WarehouseData GetItem(long warehouseId);
        WarehouseData GetDefaultWarehouse();
        List<WarehouseData> GetList(Criteria<WarehouseProperty> criteria);
        void MarkAsDefault(long warehouseId);
    }
}
