/*
 * Routes order lifecycle events (received, shipped, cancelled, fraud, captured, completed) and the
 * current order to the configured fulfillment provider. The provider is fetched from
 * FulfillmentProviderManager on first use and then kept, so every event method and the orderData
 * property on one manager act on the same provider instance.
 */
namespace Jallavik.Cms.Commerce
{
    public class FulfillmentManager : IFulfillmentManager
    {
        private FulfillmentProvider _fulfillmentprovider;

        public FulfillmentManager()
        {
        }

        public FulfillmentProvider Provider
        {
            get
            {
                // FulfillmentProviderManager.Provider hands out a newly built instance on each
                // call, so caching it here is what lets a value set through orderData stay visible
                // to later reads on this manager.
                if (_fulfillmentprovider == null)
                {
                    _fulfillmentprovider = FulfillmentProviderManager.Provider;
                }
                return _fulfillmentprovider;
            }
        }

        public FulfillmentProviderCollection Providers
        {
            get
            {
                return FulfillmentProviderManager.Providers;
            }
        }

        public virtual OrderData orderData
        {
            get
            {
                return Provider.orderData;
            }
            set
            {
                Provider.orderData = value;
            }
        }

        /// <summary>
        /// Fulfillment Manager Methods
        /// </summary>
        public void OnOrderReceived(OrderData orderData )
        {
            Provider.OnOrderReceived(orderData);
        }
        public void OnOrderShipped(OrderData orderData)
        {
            Provider.OnOrderShipped(orderData);
        }
        public void OnOrderCancelled(OrderData orderData)
        {
            Provider.OnOrderCancelled(orderData);
        }
        public void OnOrderFraud(OrderData orderData)
        {
            Provider.OnOrderFraud(orderData);
        }
        public void OnOrderCaptured(OrderData orderData)
        {
            Provider.OnOrderCaptured(orderData);
        }
        public void OnOrderCompleted(OrderData orderData)
        {
            Provider.OnOrderCompleted(orderData);
        }
    }
}
