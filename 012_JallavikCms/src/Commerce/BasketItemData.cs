namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Client Data Transfer Class to hold Basket Item Information.
    /// </summary>
    public class BasketItemData : BasketItem
    {
        #region Members

        /// <summary>
        /// Adds basket and variant ids to a basket item for client transfer.
        /// </summary>
        public long BasketId { get { return this.basketId; } set { this.basketId = value; } }
        public long VariantId { get { return this.variantId; } set { this.variantId = value; } }

        private long basketId;
        private long variantId;

        #endregion


    }
}
