/*
 * Abstract base for shipping carrier providers loaded through the .NET provider model. Subclasses
 * supply the carrier's service types, rate quotes and tracking links. The base keeps the carrier
 * connection settings as overridable string properties that start empty, and a tracking flag that
 * starts false. Request information is fetched lazily from ObjectFactory and then kept for the
 * life of the instance.
 */
using System.Collections.Generic;
using System.Configuration.Provider;

namespace Jallavik.Cms.Commerce.Shipment.Provider
{
    public abstract class ShipmentProvider : ProviderBase
    {
		#region Private Members

        string _serviceUrl = string.Empty;
        string _meterNumber = string.Empty;
        string _accountNumber = string.Empty;
        string _key = string.Empty;
        string _password = string.Empty;
		string _transactionId = string.Empty;
        string _trackingUrl = string.Empty;
        bool _trackingSupported = false;

		#endregion Private Members

        /// <summary>
        /// Filled on the first read of RequestInformation; later reads on the same instance return
        /// this object rather than asking the factory again.
        /// </summary>
        private Jallavik.Cms.Common.EkRequestInformation _requestInfo;

        protected Jallavik.Cms.Common.EkRequestInformation RequestInformation
        {
            get
            {
                if (null == _requestInfo)
                {
                    _requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return _requestInfo;
            }
        }

        public abstract List<string> GetServiceTypes();
        /// <summary>
        /// Quotes shipping options for a parcel of the given weight and dimensions between two
        /// addresses. ShipmentProviderManager.GetRates passes its arguments here unchanged on the
        /// default provider.
        /// </summary>
        public abstract List<ShippingOptionData> GetRates(IEnumerable<ShippingMethodData> expectedOptions,
                                                 AddressData  origin,
                                                 AddressData destination,
                                                 Weight weight,
                                                 Dimensions dimensions);
        public abstract string GetTrackingUrl(string trackingId);

        #region Public Properties

		/// <summary>
		/// Plain field-backed settings, virtual so that a carrier subclass can compute or check
		/// them.
		/// </summary>
		public virtual string ServiceUrl
        {
            get { return _serviceUrl; }
            set { _serviceUrl = value; }
        }

		public virtual string Key
        {
            get { return _key; }
            set { _key = value; }
        }

		public virtual string Password
        {
            get { return _password; }
            set { _password = value; }
        }

		public virtual string AccountNumber
        {
            get { return _accountNumber; }
            set { _accountNumber = value; }
        }

        public virtual string MeterNumber
        {
            get { return _meterNumber; }
            set { _meterNumber = value; }
        }

		public virtual string TransactionId
        {
            get { return _transactionId; }
            set { _transactionId = value; }
        }

        /// <summary>
        /// False unless set or overridden.
        /// </summary>
        public virtual bool IsTrackingSupported
        {
            get { return _trackingSupported; }
            set { _trackingSupported = value; }
        }

		#endregion Public Properties
    }

}
