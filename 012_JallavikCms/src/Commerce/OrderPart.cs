/*
 * Models one part of an order and the line items within it. OrderPartData carries the part's ids,
 * shipping details, monetary totals, status and a list of OrderLineData entries. Each line carries
 * product, quantity, pricing, configuration and item-type values. Apart from PriceSubTotal, every
 * amount is a stored value that callers set. Part-level totals are therefore not recalculated from
 * the lines, and whoever fills them must keep them consistent.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    [Serializable]
    public class OrderLineData
    {
        private long _id;
        private long _partid;
        private long _productid;
        /// <summary>
        /// Line items start with a product language of 1033 unless the caller sets another value.
        /// </summary>
        private long _productlang = 1033;
        private int _qnty;
        private decimal _each = 0.00m;
        private decimal _total = 0.00m;
        private string _productname = "";
        /// <summary>
        /// Created eagerly so Configuration is non-null on a new line; the setter still accepts
        /// null.
        /// </summary>
        private OrderKitConfigData _Config = new OrderKitConfigData();
        private string _fileName = string.Empty;

        private Jallavik.Cms.Common.EkEnumeration.CatalogEntryType _itemType;
        private long _variantId;
        private bool _isTangibleItem;

        #region accessors

        /// <summary>
        /// Gets or sets the id of the line item.
        /// </summary>
        public long LineItemId
        {
            get { return (this._id); }
            set { this._id = value; }
        }

        public long OrderPartId
        {
            get { return (this._partid); }
            set { this._partid = value; }
        }

        public long ProductId
        {
            get { return (this._productid); }
            set { this._productid = value; }
        }

        public long ProductLanguage
        {
            get { return (this._productlang); }
            set { this._productlang = value; }
        }

        public int Quantity
        {
            get { return (this._qnty); }
            set { this._qnty = value; }
        }

        public decimal PriceEach
        {
            get { return (this._each); }
            set { this._each = value; }
        }

        public decimal PriceSubTotal
        {
            // Computed on every read from PriceEach times Quantity, for example 2.50m × 4 =
            // 10.00m; it has no setter and no backing field.
            get { return (this.PriceEach * (decimal)this.Quantity); }
        }
        
        /// <summary>
        /// Stored separately from PriceSubTotal and not derived from it, so it holds whatever the
        /// caller assigned, 0.00m by default.
        /// </summary>
        public decimal PriceTotal
        {
            get { return (this._total); }
            set { this._total = value; }
        }

        public string ProductTitle
        {
            get { return (this._productname); }
            set { this._productname = value; }
        }

        public bool IsTangibleProduct
        {
            get { return _isTangibleItem; }
            set { _isTangibleItem = value; }
        }

        public OrderKitConfigData Configuration
        {
            get { return (this._Config); }
            set { this._Config = value; }
        }

        /// <summary>
        /// VariantId and ItemType stay at 0 and the enum's zero value until set.
        /// </summary>
        public long VariantId
        {
            get { return (this._variantId); }
            set { this._variantId = value; }
        }

        public Jallavik.Cms.Common.EkEnumeration.CatalogEntryType ItemType
        {
            get { return (this._itemType); }
            set { this._itemType = value; }
        }

        public string FileName
        {
            get { return (this._fileName); }
            set { this._fileName = value; }
        }


        #endregion
    }

    [Serializable]
    public class OrderPartData
    {
        #region internals

        private long _id;
        private long _orderid;
        private long _supplierid;
        private string _shippingMethod = "";
        private long _shipAddressId;
        private decimal _subtotal = 0.00m;
        private decimal _shipcharge = 0.00m;
        private decimal _handlingcharge = 0.00m;
        private decimal _taxcharge = 0.00m;
        private decimal _parttotal = 0.00m;
        /// <summary>
        /// ShippingTaxTotal reads this field, which is kept apart from the _taxcharge behind
        /// TaxTotal.
        /// </summary>
        private decimal _totalshippingtaxes = 0.00m;
        private int _partstatus;
        /// <summary>
        /// Created once per part; Lines returns this same list and has no setter, so callers add or
        /// remove lines through the returned reference.
        /// </summary>
        private List<OrderLineData> _lines = new List<OrderLineData>();
        /// <summary>
        /// DateShipped reads as DateTime.MinValue until a date is assigned.
        /// </summary>
        private DateTime _dateshipped = DateTime.MinValue;
        private string _trackingNumber = "";

        #endregion

        #region accessors

        public long PartId
        {
            get { return (this._id); }
            set { this._id = value; }
        }

        public long OrderId
        {
            get { return (this._orderid); }
            set { this._orderid = value; }
        }

        public long SupplierId
        {
            get { return (this._supplierid); }
            set { this._supplierid = value; }
        }

        public string ShippingMethod
        {
            get { return (this._shippingMethod); }
            set { this._shippingMethod = value; }
        }

        public long ShippingAddressId
        {
            get { return (this._shipAddressId); }
            set { this._shipAddressId = value; }
        }

        public decimal Subtotal
        {
            get { return (this._subtotal); }
            set { this._subtotal = value; }
        }
		
        public decimal ShippingTotal
        {
            get { return (this._shipcharge); }
            set { this._shipcharge = value; }
        }

        public decimal ShippingTaxTotal
        {
            get { return (this._totalshippingtaxes); }
            set { this._totalshippingtaxes = value; }
        }

        public decimal TaxTotal
        {
            get { return (this._taxcharge); }
            set { this._taxcharge = value; }

        }

        public decimal HandlingTotal
        {
            get { return (this._handlingcharge); }
            set { this._handlingcharge = value; }
        }

        /// <summary>
        /// Not computed from Subtotal, ShippingTotal, TaxTotal or HandlingTotal; it is a stored
        /// value set by the caller.
        /// </summary>
        public decimal PartTotal
        {
            get { return (this._parttotal); }
            set { this._parttotal = value; }
        }

        /// <summary>
        /// A plain integer with no range check; the class attaches no meaning to particular values.
        /// </summary>
        public int Status
        {
            get { return (this._partstatus); }
            set { this._partstatus = value; }
        }

        /// <summary>		
        /// Gets the line data associated with a particular order part.
        /// </summary>
        public List<OrderLineData> Lines
        {
            get { return (this._lines); }
        }

        public DateTime DateShipped
        {
            get { return(this._dateshipped); }
            set { this._dateshipped = value; }
        }

        public string TrackingNumber
        {
            get { return (this._trackingNumber); }
            set { this._trackingNumber = value; }
        }
        #endregion
    }
}
