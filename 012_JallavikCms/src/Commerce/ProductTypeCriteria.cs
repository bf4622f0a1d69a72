namespace Jallavik.Cms.Commerce
{
    #region Using

    using System;

    #endregion

    /// <summary>
    /// Search criteria for product types.
    /// </summary>
    [Serializable]
    public class ProductTypeCriteria : Common.Criteria<ProductTypeProperty>
    {
        //Constructors
        #region public ProductTypeCriteria()
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductTypeCriteria"/> class.
        /// </summary>
        public ProductTypeCriteria()
        {
        }
        #endregion

        #region public ProductTypeCriteria(ProductTypeProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductTypeCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">Order by field.</param>
        /// <param name="orderByDirection">Ascending or descending.</param>
        public ProductTypeCriteria(ProductTypeProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
        #endregion
    }
}
