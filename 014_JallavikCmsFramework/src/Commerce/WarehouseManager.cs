using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Namespace = Jallavik.Cms;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// Implements methods for managing the warehouses that stock sales products.
    /// </summary>
    public class WarehouseManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.WarehouseManager>
    {
        /// <summary>
        /// The field is filled when WarehouseService is first read and reused by every call on this
        /// instance.
        /// </summary>
        private Jallavik.Cms.Commerce.IWarehouseManager _warehouseService = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public WarehouseManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public WarehouseManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The <see cref="Jallavik.Cms.Commerce.IWarehouseManager"/> object used by this manager.
        /// </summary>
        protected Jallavik.Cms.Commerce.IWarehouseManager WarehouseService
        {
            get
            {
                // Two threads that reach this check at the same moment may each create a service,
                // since nothing locks it.
                if (_warehouseService == null)
                {
                    // The service works under this manager's request information.
                    _warehouseService = ObjectFactory.GetWarehouseManager(this.RequestInformation);
                }
                return _warehouseService;
            }
        }

        /// <summary>
        /// Calls the server method to add the specified warehouse.
        ///  <para>Jallavik.Cms.Commerce.IWarehouseManager.Add()</para>
        /// </summary>
        /// <param name="warehouseData">An instance of <see cref="Jallavik.Cms.Commerce.WarehouseData"/> object that contains the warehouse to add.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.WarehouseData"/> object that contains the added warehouse.</returns>
        public Namespace.Commerce.WarehouseData Add(Namespace.Commerce.WarehouseData warehouseData)
        {
            try
            {
                // The failure is logged and then rethrown with a bare throw, so the original stack
                // trace is kept.
                return this.WarehouseService.Add(warehouseData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified warehouse.
        ///  <para>Jallavik.Cms.Commerce.IWarehouseManager.Update()</para>
        /// </summary>
        /// <param name="warehouseData">An instance of <see cref="Jallavik.Cms.Commerce.WarehouseData"/> object that identifies the warehouse to update.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.WarehouseData"/> object that contains the updated warehouse.</returns>
        public Namespace.Commerce.WarehouseData Update(Namespace.Commerce.WarehouseData warehouseData)
        {
            try
            {
                return this.WarehouseService.Update(warehouseData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified warehouse.
        ///  <para>Jallavik.Cms.Commerce.IWarehouseManager.Delete()</para>
        /// </summary>
        /// <param name="warehouseId">An integer that identifies the warehouse to delete.</param>
        public void Delete(long warehouseId)
        {
            try
            {
                // This wrapper does not stop a caller from deleting the default warehouse; any
                // such rule belongs to the service.
                this.WarehouseService.Delete(warehouseId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to set the default warehouse.
        ///  <para>Jallavik.Cms.Commerce.IWarehouseManager.SetDefault()</para>
        /// </summary>
        /// <param name="warehouseId">An <see cref="long"></see> value that identifies the warehouse.</param>
        public void SetDefault(long warehouseId)
        {
            try
            {
                // The default is changed on the server only; no cached default is kept in this
                // manager, so a later GetDefault asks the service again.
                this.WarehouseService.SetDefault(warehouseId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to return the default warehouse.
        ///  <para>Jallavik.Cms.Commerce.IWarehouseManager.GetDefault()</para>
        /// </summary>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.WarehouseData"/> object that contains the default warehouse.</returns>
        public Namespace.Commerce.WarehouseData GetDefault()
        {
            try
            {
                // Whatever the service returns when no default warehouse is set is passed on
                // unchanged.
                return this.WarehouseService.GetDefault();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the specified warehouse.
        ///  <para>Jallavik.Cms.Commerce.IWarehouseManager.GetItem()</para>
        /// </summary>
        /// <param name="warehouseId">An integer that identifies the warehouse to retrieve.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.WarehouseData"/> object that contains the requested data.</returns>
        public Namespace.Commerce.WarehouseData GetItem(long warehouseId)
        {
            try
            {
                // Whatever the service returns for an identifier it does not know is passed on
                // unchanged.
                return this.WarehouseService.GetItem(warehouseId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve list of warehouses that meet the specified criteria.
        ///  <para>Jallavik.Cms.Commerce.IWarehouseManager.GetList()</para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.WarehouseCriteria"/> object that defines the warehouses to retrieve.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> that contains <see cref="Jallavik.Cms.Commerce.WarehouseData"/> objects that meet the criteria.</returns>
        public List<Namespace.Commerce.WarehouseData> GetList(Namespace.Commerce.WarehouseCriteria criteria)
        {
            try
            {
                // The criteria are passed through without any change or check.
                return this.WarehouseService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
