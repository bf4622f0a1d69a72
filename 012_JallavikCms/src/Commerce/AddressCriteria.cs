namespace Jallavik.Cms.Commerce
{
    #region Using

    using System;
    using System.Runtime.Serialization;

    #endregion

    /// <summary>
    /// Search criteria for Address.
    /// </summary>
    [Serializable]
    [DataContract]
    public class AddressCriteria : Common.Criteria<AddressProperty>
    {
        #region Constructors

        #region public AddressCriteria()
        /// <summary>
        /// Initializes a new instance of the <see cref="AddressCriteria"/> class.
        /// </summary>
        public AddressCriteria()
            : this(AddressProperty.Id, Common.EkEnumeration.OrderByDirection.Ascending)
        {
        }
        #endregion

        #region public AddressCriteria(AddressProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
        /// <summary>
        /// Initializes a new instance of the <see cref="AddressCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">Order by field.</param>
        /// <param name="orderByDirection">Ascending or descending.</param>
        public AddressCriteria(AddressProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
        #endregion

        #endregion
    }
}
