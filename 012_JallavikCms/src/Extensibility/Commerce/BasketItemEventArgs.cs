/*
 * Carries the identity of one basket line to commerce event handlers: the basket item id, product
 * id, variant id and an optional kit configuration. Each shorter constructor chains to the
 * four-argument one, filling 0 for a missing variant and null for a missing kit.
 */
using System;
using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Extensibility.Commerce
{
    [Serializable]
    public class BasketItemEventArgs : CmsEventArgs
    {
        private long _productId;
        private long _variantId;
        private KitConfigData _kitConfig;
        private long _basketItemId;

        /// <summary>
        /// Leaves every id at 0 and the kit configuration null, for callers that set the properties
        /// afterwards.
        /// </summary>
        public BasketItemEventArgs()
        {
        }

        public BasketItemEventArgs(long basketItemId, long productId)
            : this(basketItemId, productId, 0, null)
        {
        }

        public BasketItemEventArgs(long basketItemId, long productId, long variantId)
            : this(basketItemId, productId, variantId, null)
        {
        }

        public BasketItemEventArgs(long basketItemId, long productId, KitConfigData kitConfiguration)
            : this(basketItemId, productId, 0, kitConfiguration)
        {
        }

        /// <summary>
        /// The basket item id comes before the product id, and both are long, so swapped arguments
        /// compile without error.
        /// </summary>
        public BasketItemEventArgs(long basketItemId, long productId, long variantId,
            KitConfigData kitConfiguration)
        {
            _productId = productId;
            _variantId = variantId;
            _kitConfig = kitConfiguration;
            _basketItemId = basketItemId;
        }

        public long ProductId
        {
            get { return _productId; }
            set { _productId = value; }
        }

        public long VariantId
        {
            get { return _variantId; }
            set { _variantId = value; }
        }

        public KitConfigData KitConfiguration
        {
            get { return _kitConfig; }
            set { _kitConfig = value; }
        }

        public long BasketItemId
        {
            get { return _basketItemId; }
            set { _basketItemId = value; }
        }
    }
}
