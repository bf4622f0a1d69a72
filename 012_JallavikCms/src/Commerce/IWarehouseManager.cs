/*
 * Defines the WCF service contract for warehouses. Add and Update return the resulting
 * WarehouseData, delete and lookup work by id, GetList takes a WarehouseCriteria, and one
 * warehouse can be set and read as the default.
 */
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(WarehouseData))]
    [ServiceKnownType(typeof(AddressData))]
    [ServiceKnownType(typeof(WarehouseCriteria))]
    [ServiceKnownType(typeof(Criteria<WarehouseProperty>))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IWarehouseManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        WarehouseData Add(WarehouseData warehouseData);

        [OperationContract(Action = "Update")]
        WarehouseData Update(WarehouseData warehouseData);

        [OperationContract(Action = "Delete")]
        void Delete(long warehouseId);

        /// <summary>
        /// The service calls these operations SetDefault and GetDefault where IWarehouse uses
        /// MarkAsDefault and GetDefaultWarehouse; the Action strings follow the service names.
        /// </summary>
        [OperationContract(Action = "SetDefault")]
        void SetDefault(long warehouseId);

        [OperationContract(Action = "GetItem")]
        WarehouseData GetItem(long warehouseId);

        [OperationContract(Action = "GetDefault")]
        WarehouseData GetDefault();

        [OperationContract(Action = "GetList")]
        List<WarehouseData> GetList(WarehouseCriteria criteria);
    }
}
