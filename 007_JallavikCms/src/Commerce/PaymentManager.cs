/*
 * Fronts one payment gateway provider for a single payment. The provider is resolved on first use,
 * either from the database default gateway or from the configured default name, and paired with
 * its gateway data row. The order, amount, currency, addresses and other payment fields are plain
 * pass-throughs to that provider, as are the authorize, capture, void and recurring-payment calls.
 * SetProvider replaces the provider, and GetProvider and the recurring callbacks look a gateway up
 * by name.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Linq;
    using Jallavik.Cms.Common;

    public class PaymentManager : IPaymentManager
    {
        private PaymentGatewayProvider _provider;

        public PaymentManager()
        {
        }

        public PaymentGatewayProvider Provider
        {
            get
            {
                // Resolved once per manager; later accesses return the same provider until
                // SetProvider replaces it.
                if (_provider == null)
                {
                    PaymentGatewayData data = null;

                    // If database-based default provider is being used, read from db and override configuration-based default provider.
                    IPaymentGateway gateway = ObjectFactory.GetPaymentGateway();
                    // When the database default is enabled, a stored default gateway's name is
                    // written into the static PaymentProviderManager.DefaultProviderName. With no
                    // stored default, the configured name stays and GatewayData is left null.
                    if (PaymentProviderManager.UseDatabaseDefault)
                    {
                        data = gateway.GetDefaultGateway();
                        if (data != null)
                        {
                            PaymentProviderManager.DefaultProviderName = data.Name;
                        }
                    }
                    else
                    {
                        // With the configuration default, a missing gateway row for that name is
                        // an error rather than a null GatewayData.
                        data = GetGatewayData(PaymentProviderManager.DefaultProviderName);
                        if (data == null)
                        {
                            EkException.ThrowException(new Exception("Cannot find gateway data for " + PaymentProviderManager.DefaultProviderName));
                        }
                    }

                    // Fetched after any name override above, so the provider matches the gateway
                    // data chosen.
                    _provider = PaymentProviderManager.Provider;
                    _provider.GatewayData = data;
                }
                return (PaymentGatewayProvider)_provider;
            }
        }

        public PaymentGatewayProviderCollection Providers
        {
            get
            {
                PaymentGatewayData data = null;

                // If database-based default provider is being used, read from db and override configuration-based default provider.
                IPaymentGateway gateway = ObjectFactory.GetPaymentGateway();
                // Applies the same database-default override as Provider before returning the
                // collection, so reading Providers alone also updates the default name.
                if (PaymentProviderManager.UseDatabaseDefault)
                {
                    data = gateway.GetDefaultGateway();
                    if (data != null)
                    {
                        PaymentProviderManager.DefaultProviderName = data.Name;
                    }
                }
                return PaymentProviderManager.Providers;
            }
        }

        /// <summary>
        /// Each property below reads or writes the resolved provider, so the first access to any of
        /// them triggers the resolution above. SetProvider copies none of these values to the
        /// provider it installs, so set them after choosing the provider.
        /// </summary>
        public virtual long OrderId
        {
            get
            {
                return Provider.OrderId;
            }
            set
            {
                Provider.OrderId = value;
            }
        }
        public virtual long CustomerId
        {
            get
            {
                return Provider.CustomerId;
            }
            set
            {
                Provider.CustomerId = value;
            }
        }
        public virtual PaymentMethod PaymentMethod
        {
            get
            {
                return Provider.PaymentMethod;
            }
            set
            {
                Provider.PaymentMethod = value;
            }
        }
        public virtual bool IsSubmissionSuccess
        {
            get
            {
                return Provider.IsSubmissionSuccess;
            }
        }

        public virtual string SubmissionError
        {
            get
            {
                return Provider.SubmissionError;
            }
        }

        public virtual decimal Amount
        {
            get
            {
                return Provider.Amount;
            }
            set
            {
                Provider.Amount = value;
            }
        }
        public virtual long CurrencyId
        {
            get
            {
                return Provider.CurrencyId;
            }
            set
            {
                Provider.CurrencyId = value;
            }
        }

        public virtual string CurrencyCode
        {
            get
            {
                return Provider.CurrencyCode;
            }
            set
            {
                Provider.CurrencyCode = value;
            }
        }
        public virtual PaymentAuthorization Authorization
        {
            get
            {
                return Provider.Authorization;
            }
            set
            {
                Provider.Authorization = value;
            }
        }
        public virtual PaymentGatewayData GatewayData
        {
            get
            {
                return Provider.GatewayData;
            }
            set
            {
                Provider.GatewayData = value;
            }
        }
        public virtual bool InTestMode
        {
            get
            {
                return Provider.InTestMode;
            }
            set
            {
                Provider.InTestMode = value;
            }
        }

        public virtual BasketData Basket
        {
            get
            {
                return Provider.Basket;
            }
            set
            {
                Provider.Basket = value;
            }
        }

        public virtual OrderData Order
        {
            get
            {
                return Provider.Order;
            }
            set
            {
                Provider.Order = value;
            }
        }

        /// <summary>
        /// Passes a database transaction through to the provider; this manager neither opens nor
        /// commits it.
        /// </summary>
        public virtual DbTransaction Transaction
        {
            get
            {
                return Provider.Transaction;
            }
            set
            {
                Provider.Transaction = value;
            }
        }

        public virtual AddressData BillingAddress
        {
            get
            {
                return Provider.BillingAddress;
            }
            set
            {
                Provider.BillingAddress = value;
            }
        }

        public virtual List<AddressData> ShippingAddressList
        {
            get
            {
                return Provider.ShippingAddressList;
            }
            set
            {
                Provider.ShippingAddressList = value;
            }
        }

        /// <summary>
        /// Request information is held by the provider, not by this manager.
        /// </summary>
        public virtual EkRequestInformation RequestInfo
        {
            get
            {
                return Provider.RequestInfo;
            }
            set
            {
                Provider.RequestInfo = value;
            }
        }


        public void SetProvider(string name)
        {
            // Reading Providers first also applies the database-default override; this lookup only
            // confirms that the name exists.
            _provider = Providers[name];
            if (_provider == null)
            {
                EkException.ThrowException(new CmsException("Cannot find payment gateway provider " + name));
            }
            // Each manager takes its own instance, so one request's amount and order never reach another's.
            _provider = PaymentProviderManager.GetProvider(name);
            // Get gateway data
            PaymentGatewayData gatewayData = GetGatewayData(name);
            // Attached even when no row has this name, in which case GatewayData becomes null.
            _provider.GatewayData = gatewayData;
        }

        public string Authorize()
        {
            return Provider.Authorize();
        }

        public string AuthorizeAndCapture()
        {
            return Provider.AuthorizeAndCapture();
        }

        public string CapturePreauthorization(string transactionId)
        {
            return Provider.CapturePreauthorization(transactionId);
        }

        /// <summary>
        /// Void maps to the provider's VoidPreAuthorization, so transactionId is expected to refer
        /// to a preauthorization.
        /// </summary>
        public string Void(string transactionId)
        {
            return Provider.VoidPreAuthorization(transactionId);
        }

        public string AuthorizeRecurringPayment(RecurrenceData recurrence)
        {
            return Provider.AuthorizeRecurringPayment(recurrence);
        }

        public void CancelRecurringPayment(string recurringTransactionId)
        {
            Provider.CancelRecurringPayment(recurringTransactionId);
        }

        public PaymentGatewayProvider GetProvider(string name)
        {
            // Reading Provider first resolves the default provider. If its name matches, the
            // cached instance is returned with whatever payment state it already holds.
            if (Provider.Name == name)
            {
                return _provider;
            }
            // Otherwise the provider for name comes from PaymentProviderManager and gets the first
            // gateway row with an exact name match from the full gateway list. With no match,
            // GatewayData is not assigned here.
            PaymentGatewayProvider provider = PaymentProviderManager.GetProvider(name);
            IEnumerable<PaymentGatewayData> gatewayDataList = ObjectFactory.GetPaymentGateway().GetList();
            foreach (PaymentGatewayData gatewayData in gatewayDataList)
            {
                if (gatewayData.Name == name)
                {
                    provider.GatewayData = gatewayData;
                    break;
                }
            }
            return provider;
        }

        /// <summary>
        /// Resolves the provider for the gateway that reported the event, which may differ from
        /// this manager's current one, and forwards both transaction ids to it.
        /// </summary>
        public virtual void RecurringPaymentProcessed(string recurringTransactionId, string paymentTransactionId, string gatewayName)
        {
            PaymentGatewayProvider provider = GetProvider(gatewayName);
            if (provider == null)
            {
                EkException.LogException(new ArgumentException("No gateway found with the specified gateway name.", "gatewayName"));
            }
            provider.RecurringPaymentProcessed(recurringTransactionId, paymentTransactionId);
        }

        /// <summary>
        /// Uses the same lookup as RecurringPaymentProcessed but forwards only the recurring
        /// transaction id.
        /// </summary>
        public virtual void RecurringPaymentFailed(string recurringTransactionId, string gatewayName)
        {
            PaymentGatewayProvider provider = GetProvider(gatewayName);
            if (provider == null)
            {
                EkException.LogException(new ArgumentException("No gateway found with the specified gateway name.", "gatewayName"));
            }
            provider.RecurringPaymentFailed(recurringTransactionId);
        }

       

        /// <summary>
        /// Filters the gateway list by exact name and returns the first row, or null when none
        /// match; callers decide whether null is an error.
        /// </summary>
        private PaymentGatewayData GetGatewayData(string name)
        {
            PaymentGatewayData data = null;
            Criteria<PaymentGatewayProperty> criteria = new Criteria<PaymentGatewayProperty>();
            criteria.AddFilter(PaymentGatewayProperty.Name, CriteriaFilterOperator.EqualTo, name);
            List<PaymentGatewayData> list = ObjectFactory.GetPaymentGateway().GetList(criteria);
            if (list.Count > 0)
            {
                data = list[0];
            }
            return data;
        }
    }
}
