/*
 * Base type for fulfillment providers loaded through the .NET provider model. Subclasses implement
 * one handler per order lifecycle event, while the base holds a current order, a provider name and
 * the request information.
 */
namespace Jallavik.Cms.Commerce
{
    using System.Configuration.Provider;
    using Jallavik.Cms.Common;

    public abstract class FulfillmentProvider : ProviderBase
    {
        /// <summary>
        /// Starts as an empty OrderData rather than null, so reading orderData before any
        /// assignment returns an object.
        /// </summary>
        private OrderData _orderdata = new OrderData();
        private string _defaultprovidername = string.Empty;
        private EkRequestInformation _requestInformation;

        public abstract void OnOrderReceived(OrderData orderData);
        public abstract void OnOrderShipped(OrderData orderData);
        public abstract void OnOrderCancelled(OrderData orderData);
        public abstract void OnOrderFraud(OrderData orderData);
        public abstract void OnOrderCaptured(OrderData orderData);
        public abstract void OnOrderCompleted(OrderData orderData);
        public virtual string ProviderName
        {
            get
            {
                return _defaultprovidername;
            }
            set
            {
                _defaultprovidername = value;
            }
        }

        public virtual OrderData orderData
        {
            get
            {
                return _orderdata;
            }
            set
            {
                _orderdata = value;
            }
        }
        protected EkRequestInformation RequestInformation
        {
            get
            {
                // Fetched from the object factory on first access and then cached for this
                // provider instance's lifetime.
                if (_requestInformation == null)
                {
                    _requestInformation = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return _requestInformation;
            }
        }
    }
}
