using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class to represet search criteria for the Inventory plugins.
    /// </summary>
    [Serializable]
    [DataContract]
    public class InventoryCriteria : Jallavik.Cms.Common.Criteria<InventoryProperty>
    {
        /// <summary>
        /// By default results are ordered by EntryId, ascending.
        /// </summary>
        public InventoryCriteria() : this(InventoryProperty.EntryId, EkEnumeration.OrderByDirection.Ascending) { }
                
        public InventoryCriteria(InventoryProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    /// <summary>
    /// Stock figures for one catalog entry; no values are checked here, so negative counts are kept
    /// as given.
    /// </summary>
    [Serializable]
    public class InventoryData
    {
        #region methods

        public InventoryData() { }

        /// <summary>
        /// This constructor creates an inventory for a product that is initialized to the passed-in values.
        /// </summary>
        /// <param name="entryId"> The product id.</param>
        /// <param name="unitsInStock">The number of units in stock.</param>
        /// <param name="unitsOnOrder"> The number of units on order.</param>
        /// <param name="reOrderlevel">The reorder level set for the product.</param>
        public InventoryData(long entryId, int unitsInStock, int unitsOnOrder, int reOrderlevel)
        {
            _entryId = entryId;
            _inStock = unitsInStock;
            _onOrder = unitsOnOrder;

            _reOrder = reOrderlevel;
        }

        #endregion

        #region Private Variables

        private long _entryId;
        private int _inStock;
        private int _onOrder;
        private int _reOrder;
        private string _entryTitle = string.Empty;
        private EkEnumeration.CatalogEntryType _entryType;
        private bool _disableentryInventory;

        #endregion

        #region public Variables


        public long EntryId
        {
            get { return (this._entryId); }
            set { this._entryId = value; }
        }

        public string EntryTitle
        {
            get { return (this._entryTitle); }
            set { this._entryTitle = value; }
        }

        public EkEnumeration.CatalogEntryType EntryType
        {
            get { return (this._entryType); }
            set { this._entryType = value; }
        }

        public Boolean DisableEntryInventoryManagement
        {
            get { return (this._disableentryInventory); }
            set { this._disableentryInventory = value; }
        }

        public int UnitsInStock
        {
            get { return (this._inStock); }
            set { this._inStock = value; }
        }

        public int UnitsOnOrder
        {
            get { return (this._onOrder); }
            set { this._onOrder = value; }
        }

        public int ReorderLevel
        {
            get { return (this._reOrder); }
            set { this._reOrder = value; }
        }
        #endregion
    }
}
