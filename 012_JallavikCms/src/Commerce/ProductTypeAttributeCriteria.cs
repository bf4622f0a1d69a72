namespace Jallavik.Cms.Commerce
{
    #region Using

    using System;

    #endregion

    /// <summary>
    /// Search criteria for product type attributes.
    /// </summary>
    [Serializable]
    public class ProductTypeAttributeCriteria : Common.Criteria<ProductTypeAttributeProperty>
    {
        //Constructors
        #region public ProductTypeAttributeCriteria()
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductTypeAttributeCriteria"/> class.
        /// </summary>
        public ProductTypeAttributeCriteria()
        {
        }
        #endregion

        #region public ProductTypeAttributeCriteria(ProductTypeAttributeProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductTypeAttributeCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">Order by field.</param>
        /// <param name="orderByDirection">Ascending or descending.</param>
        public ProductTypeAttributeCriteria(ProductTypeAttributeProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
        #endregion
    }
}
