namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of warehouses.
    /// </summary>
    public class WarehouseServiceClient : ServiceClient<IWarehouseManager>, IWarehouseManager
    {
        /// <summary>
        /// Initializes a new instance of the WarehoueService service, which in turn initializes the WarehouseServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public WarehouseServiceClient() : base("Commerce/WarehouseService.svc") { }

        /// <summary>
        /// Initializes a new instance of the WarehoueService service, which in turn initializes the WarehouseServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public WarehouseServiceClient(string authenticationToken) : base("Commerce/warehouseService.svc", authenticationToken) { }

        /// <summary>
        /// Add a warehouse.
        /// </summary>
        /// <param name="warehouseData">Warehouse data.</param>
        /// <returns>WarehouseData.</returns>
        public WarehouseData Add(WarehouseData warehouseData)
        {
            try
            {
                // The finally block closes the channel whether or not the remote Add succeeds.
                return ServiceInstance.Add(warehouseData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update a warehouse.
        /// </summary>
        /// <param name="warehouseData">Warehouse data.</param>
        /// <returns>WarehouseData.</returns>
        public WarehouseData Update(WarehouseData warehouseData)
        {
            try
            {
                return ServiceInstance.Update(warehouseData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a warehouse.
        /// </summary>
        /// <param name="warehouseId">Warehouse Id.</param>
        public void Delete(long warehouseId)
        {
            try
            {
                ServiceInstance.Delete(warehouseId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Set as the default warehouse.
        /// </summary>
        /// <param name="warehouseId">Warehouse Id.</param>
        public void SetDefault(long warehouseId)
        {
            try
            {
                // SetDefault and GetDefault are separate connections, so the default read
                // afterwards may already have been changed by another client.
                ServiceInstance.SetDefault(warehouseId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific warehouse.
        /// </summary>
        /// <param name="warehouseId">Warehouse Id.</param>
        /// <returns>WarehouseData.</returns>
        public WarehouseData GetItem(long warehouseId)
        {
            try
            {
                return ServiceInstance.GetItem(warehouseId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of warehouses.
        /// </summary>
        /// <param name="criteria">Warehouse criteria.</param>
        /// <returns>List of WarehouseData.</returns>
        public List<WarehouseData> GetList(WarehouseCriteria criteria)
        {
            try
            {
                // The criteria object is sent as it is, and the channel is closed once the list
                // has been received.
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return default warehouse.
        /// </summary>
        /// <returns>WarehouseData.</returns>
        public WarehouseData GetDefault()
        {
            try
            {
                return ServiceInstance.GetDefault();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the base request information, so every warehouse call carries the
            // same token.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
