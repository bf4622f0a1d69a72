using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a warehouse to store inventory
    /// </summary>
    public class Warehouse : CommerceBaseObject, IWarehouse, IWarehouseManager
    {
        #region Member Variables
        protected WarehouseDal WarehouseDalInstance = null;
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="Warehouse"/> class
        /// </summary>
        public Warehouse() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="Warehouse"/> class
        /// </summary>
        /// <param name="requestInformation">The <see cref="EkRequestInformation"/> object</param>
        public Warehouse(EkRequestInformation requestInformation) : base(requestInformation) { }
        #endregion


        #region Properties
        /// <summary>
        /// Gets the <see cref="Warehouse"/> DAL Object
        /// </summary>
        internal WarehouseDal warehouseDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new System.InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (WarehouseDalInstance == null)
                {
                    WarehouseDalInstance = new WarehouseDal(RequestInformation);
                }

                return WarehouseDalInstance;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Adds a warehouse to the database
        /// </summary>
        /// <param name="warehouseData">The <see cref="WarehouseData"/> to add</param>
        /// <returns>An added <see cref="WarehouseData"/> object</returns>
        /// <exception cref="CmsException">If the user doesn't have access</exception>
        public WarehouseData Add(WarehouseData warehouseData)
        {
            try
            {
                // check rights for user
                this.CheckUserPermission();
                
                warehouseData.Id = this.warehouseDal.AddWarehouse(warehouseData);

                return warehouseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a warehouse from the database
        /// </summary>
        /// <param name="warehouseId">The ID of the warehouse to delete</param>
        /// <exception cref="CmsException">If the user doesn't have access</exception>
        public void Delete(long warehouseId)
        {
            try
            {
                // check rights for user
                this.CheckUserPermission();
                warehouseDal.DeleteWarehouse(warehouseId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a <see cref="WarehouseData"/> in the database
        /// </summary>
        /// <param name="warehouseData">The <see cref="WarehouseData"/> to update</param>
        /// <returns>An updated <see cref="WarehouseData"/></returns>
        /// <exception cref="CmsException">If the user doesn't have access</exception>
        public WarehouseData Update(WarehouseData warehouseData)
        {
            try
            {
                // check rights for user
                this.CheckUserPermission();
                warehouseDal.UpdateWarehouse(warehouseData);

                return warehouseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an item by id
        /// </summary>
        /// <param name="warehouseId">The ID of the item to retrieve</param>
        /// <returns>A warehouse object</returns>
        public WarehouseData GetItem(long warehouseId)
        {
            Criteria<WarehouseProperty> criteria = new Criteria<WarehouseProperty>(WarehouseProperty.Id, EkEnumeration.OrderByDirection.Descending);
            criteria.Filters.Add(new CriteriaFilter<WarehouseProperty>(WarehouseProperty.Id, CriteriaFilterOperator.EqualTo, warehouseId));

            List<WarehouseData> warehousesRec = this.GetList(criteria);

            if (warehousesRec.Count == 0)
            {
                return new WarehouseData();
            }

            return warehousesRec[0];
        }

        /// <summary>
        /// Gets the first default warehouse
        /// </summary>
        /// <returns>A warehouse data</returns>
        public WarehouseData GetDefaultWarehouse()
        {
            Criteria<WarehouseProperty> criteria = new Criteria<WarehouseProperty>(WarehouseProperty.Id, EkEnumeration.OrderByDirection.Descending);
            criteria.Filters.Add(new CriteriaFilter<WarehouseProperty>(WarehouseProperty.IsDefault, CriteriaFilterOperator.EqualTo, 1));

            List<WarehouseData> warehousesRec = this.GetList(criteria);

            if (warehousesRec.Count == 0)
            {
                return new WarehouseData();
            }

            return warehousesRec[0];
        }

        /// <summary>
        /// Gets warehouses based on criteria
        /// </summary>
        /// <param name="criteria">The criteria to use</param>
        /// <returns>A list of <see cref="WarehouseData"/> objects</returns>
        public List<WarehouseData> GetList(Criteria<WarehouseProperty> criteria)
        {
            try
            {
                return this.warehouseDal.GetWarehouseList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Marks a warehouse as default in the database
        /// </summary>
        /// <param name="warehouseId">The ID of the warehouse to mark</param>
        public void MarkAsDefault(long warehouseId)
        {
            try
            {
                // check rights for user
                this.CheckUserPermission();
                warehouseDal.MarkAsDefault(warehouseId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #region IWarehouseManager

        /// <summary>
        /// Marks a warehouse as the default
        /// </summary>
        /// <param name="warehouseId">The ID of the warehouse to mark</param>
        public void SetDefault(long warehouseId)
        {
            Log.WriteStartMethod();
            try
            {
                this.MarkAsDefault(warehouseId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the one default Warehouse
        /// </summary>
        /// <returns>A WarehouseData object</returns>
        public WarehouseData GetDefault()
        {
            Log.WriteStartMethod();
            try
            {
                return this.GetDefaultWarehouse();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of <see cref="WarehouseData"/> objects by criteria
        /// </summary>
        /// <param name="criteria">The criteria ot use</param>
        /// <returns>A list of <see cref="WarehouseData"/> objects</returns>
        public List<WarehouseData> GetList(WarehouseCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                Criteria<WarehouseProperty> c = criteria;
                return this.GetList(c);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        #endregion

        #endregion
    }
}
