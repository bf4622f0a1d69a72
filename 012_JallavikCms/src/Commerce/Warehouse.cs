/*
 * Defines the search criteria and the data object for warehouses. WarehouseCriteria only picks the
 * sort field and direction, sorting by Id ascending when none is given, and passes both to the
 * generic Criteria base. WarehouseData is a plain holder of id, name, address and a
 * default-warehouse flag; its setters do no checks, and nothing here limits how many warehouses
 * are marked as default.
 */
using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Warehouse search criteria.
    /// </summary>
    [Serializable]
    [DataContract]
    public class WarehouseCriteria : Criteria<WarehouseProperty>
    {
        public WarehouseCriteria() : this(WarehouseProperty.Id, EkEnumeration.OrderByDirection.Ascending) { }

        public WarehouseCriteria(WarehouseProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
    }

    /// <summary>
    /// Warehouse data - used by warehouse manager to create, save, update, and reload warehouse information.
    /// </summary>
    [Serializable]
    public class WarehouseData
    {
        #region Members
        
        /// <summary>
        /// Id, name and the default flag are protected so subclasses can set them directly, while
        /// the address field is private and reachable only through Address.
        /// </summary>
        protected long _id;
        private AddressData _addressData;
        protected string _name = "";
        protected bool _isDefaultWarehouse;

        #endregion

        #region Constructors

        public WarehouseData()
        {
        }

        /// <summary>
        /// Leaves Id at zero and IsDefaultWarehouse false; the address object is stored as passed,
        /// not copied.
        /// </summary>
        public WarehouseData(string warehouseName, AddressData address)
        {
            this._addressData = address;
            this._name = warehouseName;
        }

        #endregion

        #region Properties

        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }

        public AddressData Address
        {
            get { return this._addressData; }
            set { this._addressData = value; }
        }

        public bool IsDefaultWarehouse
        {
            get { return this._isDefaultWarehouse; }
            set { this._isDefaultWarehouse = value; }
        }

        #endregion
    }
}
