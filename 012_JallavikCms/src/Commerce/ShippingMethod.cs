using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Shipping method search criteria
    /// </summary>
    [Serializable]
    [DataContract]
    public class ShippingMethodCriteria : Criteria<ShippingMethodProperty>
    {
        /// <summary>
        /// The default sort is by id ascending.
        /// </summary>
        public ShippingMethodCriteria()
            : this(ShippingMethodProperty.Id, EkEnumeration.OrderByDirection.Ascending) { }

        /// <summary>
        /// Passes the sort field and direction on to the base criteria.
        /// </summary>
        public ShippingMethodCriteria(ShippingMethodProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
    }

    /// <summary>
    /// Shipping Method information - used to create shipping methods
    /// </summary>
    [Serializable]
    public class ShippingMethodData : ShippingBaseData
    {
        /// <summary>
        /// New methods start inactive.
        /// </summary>
        protected bool _isActive;
        /// <summary>
        /// The display order starts at 1, not 0.
        /// </summary>
        protected int _displayOrder = 1;

        /// <summary>
        /// Initializes a new instance of the ShippingMethodData class
        /// </summary>
        public ShippingMethodData() { }
        
        /// <summary>
        /// Gets or sets the indicator of whether the shipping method is marked as active
        /// </summary>
        public bool IsActive { get { return this._isActive; } set { this._isActive = value; } }

        /// <summary>
        /// Gets or sets the display order of the shipping method
        /// </summary>
        public int DisplayOrder { get { return this._displayOrder; } set { this._displayOrder = value; } }
    }
}
