namespace Jallavik.Cms.Commerce
{
    #region Using

    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Configuration.Provider;
    using System.Data.Common;

    using Jallavik.Cms;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Commerce.Subscriptions;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;

    #endregion Using

    /// <summary>
    /// Implement the basic data structure to be used by all PaymentGatewayProvider 
    /// derivations. This base class can be extended to support existing or new 
    /// payment gateways without changes to Jallavik.
    /// </summary>
    public abstract class PaymentGatewayProvider : ProviderBase
    {
        /// <summary>
        /// A private member to retrieve the OrderManagerService 
        /// </summary>
        private IOrderManager _orderService;

        /// <summary>
        /// Gets the OrderManagerService. 
        /// </summary>
        private IOrderManager OrderManagerService
        {
            // The order manager is resolved on first use rather than in the constructor, so a
            // provider instance created by Activator does not touch the object factory until a
            // recurring payment call needs it.
            get { return this._orderService ?? (this._orderService = ObjectFactory.GetOrderManager()); }
        }

        #region Abstract Methods

        /// <summary>
        /// Authorize a purchase transaction.
        /// </summary>
        /// <returns></returns>
        public abstract string Authorize();

        /// <summary>
        /// Authorize a transaction and capture the authorized funds.
        /// </summary>
        /// <returns></returns>
        public abstract string AuthorizeAndCapture();

        /// <summary>
        /// Capture an existing authorization for a previous transaction.
        /// </summary>
        /// <returns></returns>
        public abstract string CapturePreauthorization(string transactionId);

        /// <summary>
        /// Void a pending authorization for a transaction.
        /// </summary>
        /// <param name="transactionId"></param>
        /// <returns></returns>
        public abstract string VoidPreAuthorization(string transactionId);
        #endregion Abstract Methods

        #region Properties

        /// <summary>
        /// OrderId, CustomerId and PaymentMethod are per-request values set by the caller before
        /// Authorize or AuthorizeAndCapture; GetProviderInstance copies only GatewayData, so each
        /// new instance starts with these at their defaults.
        /// </summary>
        public virtual long OrderId { get { return _orderId; } set { _orderId = value; } }

        public virtual long CustomerId { get { return _customerId; } set { _customerId = value; } }

        public virtual PaymentMethod PaymentMethod { get { return _payment; } set { _payment = value; } }

        /// <summary>
        /// Indicates if the previously submitted authorization and capture was successful for
        /// the current gateway.
        /// </summary>
        public virtual bool IsSubmissionSuccess { get { return _success; } protected set { _success = value; } }

        /// <summary>
        /// Provides a message for any errors occurring from the gateway.
        /// </summary>
        public virtual string SubmissionError { get { return _submissionError; } protected set { _submissionError = value; } }

        /// <summary>
        /// The final amount to charge to the user.
        /// </summary>
        public virtual decimal Amount { get { return _totalCharge; } set { _totalCharge = value; } }

        /// <summary>
        /// The currency ID of the transaction.
        /// </summary>
        public virtual long CurrencyId { get { return _currencyId; } set { _currencyId = value; } }

        /// <summary>
        /// The currency code of the transaction.
        /// </summary>
        public virtual string CurrencyCode { get { return _currencyCode; } set { _currencyCode = value; } }

        /// <summary>
        /// Tracks the return values for the submission of a transaction.
        /// </summary>
        public virtual PaymentAuthorization Authorization { get { return _paymentAuthorization; } set { _paymentAuthorization = value; } }

        /// <summary>
        /// Any additional configuration settings provided in the gateway data.
        /// </summary>
        public NameValueCollection Config { get { return _config; } }

        /// <summary>
        /// Tracks the individual gateway configuration data.
        /// </summary>
        public virtual PaymentGatewayData GatewayData { get { return _gatewayData; } set { _gatewayData = value; } }

        /// <summary>
        /// Indicates if the gateway is in test mode.
        /// </summary>
        public virtual bool InTestMode { get { return _testMode; } set { _testMode = value; } }

        /// <summary>
        /// Indicates if the gateway supports subscription transactions.
        /// </summary>
        public virtual bool SupportsRecurringPayments { get { return _supportsRecurringPayments; } set { _supportsRecurringPayments = value; } }

        /// <summary>
        /// Indicates if the gateway supports credit card transactions.
        /// </summary>
        public virtual bool SupportsCreditCardPayments { get { return _supportsCreditCardPayments; } set { _supportsCreditCardPayments = value; } }

        /// <summary>
        /// Indicates if the gateway supports check transactions.
        /// </summary>
        public virtual bool SupportsCheckPayments { get { return _supportsCheckPayments; } set { _supportsCheckPayments = value; } }

        /// <summary>
        /// The basket of items to use when validating submitted prices.  Not all gateways
        /// can or should utilize this being provided. 
        /// </summary>
        public virtual BasketData Basket { get { return _basket; } set { _basket = value; } }

        /// <summary>
        /// The order to use to generate a submission for the gateway if the gateway is ment to process orders.
        /// </summary>
        public virtual OrderData Order { get { return _order; } set { _order = value; } }

        /// <summary>
        /// Transaction to use.
        /// </summary>
        public virtual DbTransaction Transaction { get { return _txn; } set { _txn = value; } }

        /// <summary>
        /// Billing address for the request.
        /// </summary>
        public virtual AddressData BillingAddress { get { return _billingAddress; } set { _billingAddress = value; } }

        /// <summary>
        /// Shipping addresses for the request.
        /// </summary>
        public virtual List<AddressData> ShippingAddressList { get { return _shippingAddressList; } set { _shippingAddressList = value; } }

        /// <summary>
        /// The user information that identifies the current user.
        /// </summary>
        public virtual EkRequestInformation RequestInfo { get { return _requestInfo; } set { _requestInfo = value; } }

        // Property members
        private string _submissionError = string.Empty;
        /// <summary>
        /// Defaults for a fresh instance: no success, an empty error message, a zero amount, test
        /// mode off, and only credit card payments marked as supported.
        /// </summary>
        private long _orderId;
        private long _customerId;
        private PaymentMethod _payment;
        /// <summary>
        /// Authorization and GatewayData start as empty objects rather than null, so reading them
        /// on a fresh instance does not throw.
        /// </summary>
        private PaymentAuthorization _paymentAuthorization = new PaymentAuthorization();
        private PaymentGatewayData _gatewayData = new PaymentGatewayData();
        private bool _success = false;
        private decimal _totalCharge = 0.00M;
        private long _currencyId;
        private string _currencyCode;
        private bool _testMode = false;
        private bool _supportsRecurringPayments = false;
        private bool _supportsCreditCardPayments = true;
        private bool _supportsCheckPayments = false;
        private BasketData _basket;
        private OrderData _order;
        private DbTransaction _txn;
        private AddressData _billingAddress;
        private List<AddressData> _shippingAddressList;
        private EkRequestInformation _requestInfo;

        #endregion Properties

        /// <summary>
        /// Initializes a new instance of the <see cref="PaymentGatewayProvider"/> class.
        /// </summary>
        public PaymentGatewayProvider()
        {
        }

        /// <summary>
        /// Any additional configuration settings provided in the gateway data.
        /// </summary>
        protected NameValueCollection _config = new NameValueCollection();

        /// <summary>
        /// Alert the gateway of the next step in a recurring payment transaction processed using the gateway.
        /// </summary>
        /// <param name="recurrence">The recurrence to be processed.</param>
        /// <returns></returns>
        public virtual string AuthorizeRecurringPayment(RecurrenceData recurrence)
        {
            // Gateways that set SupportsRecurringPayments to true are expected to override this;
            // callers should check that flag before calling, since the base always throws.
            throw new NotImplementedException("The current provider does not support recurring payments.");
        }

        /// <summary>
        /// Cancels a recurring payment.
        /// </summary>
        /// <param name="recurringTransactionId">The transaction Id of the recurring payment to cancel.</param>
        public virtual void CancelRecurringPayment(string recurringTransactionId)
        {
            // Like AuthorizeRecurringPayment, this always throws unless a derived gateway
            // overrides it.
            throw new NotImplementedException("The current provider does not support recurring payments.");
        }

        /// <summary>
        /// Record the details of any recurring payments that have processed
        /// </summary>
        /// <param name="recurringTransactionId"></param>
        /// <param name="paymentTransactionId"></param>
        public virtual void RecurringPaymentProcessed(string recurringTransactionId, string paymentTransactionId)
        {
            // GatewayData.Name is used both in the log and as part of the order lookup key, so
            // GatewayData must be populated before a recurring notification is handled.
            Log.WriteInfo($"Processing payment for recurring transaction Id {recurringTransactionId} and gateway {GatewayData.Name}");
            var cm = ObjectFactory.GetCatalogEntry();

            // A failure to record the payment is logged and swallowed so the subscription
            // providers below are still told about the payment.
            try
            {
                OrderManagerService.ProcessRecurringPayment(recurringTransactionId, paymentTransactionId, GatewayData.Name);
            }
            catch (Exception e)
            {
                Log.WriteMessage("PaymentProvider.RecurringPaymentProcessed:Error occurred trying to process recurring payment.", "Commerce");
                Log.WriteError(e);
            }

            // The order is looked up by recurring transaction id together with the gateway name,
            // so the same transaction id from two gateways maps to different orders.
            var order = OrderManagerService.GetItemByRecurringTransactionId(recurringTransactionId, GatewayData.Name);

            // With no matching order there are no subscription lines to notify, so the method logs
            // and stops without throwing.
            if (order == null) 
            {
                Log.WriteError($"Order could not be found for recurring transaction Id {recurringTransactionId} and gateway {GatewayData.Name}");
                return;
            }

            // Any exception from the subscription loop is logged and not rethrown; a failure on
            // one line stops the remaining lines from being processed.
            try
            {
                foreach (OrderPartData part in order.Parts)
                {
                    foreach (OrderLineData line in part.Lines)
                    {
                        // Only subscription lines are passed to a subscription provider; every
                        // other item type is skipped.
                        if (line.ItemType != EkEnumeration.CatalogEntryType.Subscription) continue;                       

                        // If the catalog entry is not a SubscriptionProductData the line is
                        // skipped without notifying any provider.
                        var sub = cm.GetItem(line.ProductId) as SubscriptionProductData;
                        if (sub != null)
                        {
                            // The subscription provider is chosen by the name stored on the
                            // product type, so each subscription line is routed to its own
                            // configured provider.
                            SubscriptionTypeProviderManager.Providers[sub.ProductType.SubscriptionProvider].ProcessSubscriptionPayment(order.Id, recurringTransactionId, paymentTransactionId);                
                        }                    
                    }
                }
            }
            catch (Exception e)
            {
                Log.WriteMessage("PaymentProvider.RecurringPaymentProcessed: Error occurred trying to process subscriptions.", "Commerce");
                Log.WriteError(e);
            }
        }

        /// <summary>
        /// Record the details of any recurring payments that have failed.
        /// </summary>
        /// <param name="recurringTransactionId"></param>
        public virtual void RecurringPaymentFailed(string recurringTransactionId)
        {
            // Unlike RecurringPaymentProcessed, nothing in this method catches exceptions, so a
            // failing lookup or provider call propagates to the caller.
            Log.WriteInfo($"Recurring payment failed. Processing the payment failure for recurring transaction Id {recurringTransactionId} and gateway {GatewayData.Name}");
            var cm = ObjectFactory.GetCatalogEntry();
            var order = OrderManagerService.GetItemByRecurringTransactionId(recurringTransactionId, GatewayData.Name);

            if (order == null)
            {
                Log.WriteError($"Order could not be found for recurring transaction Id {recurringTransactionId} and gateway {GatewayData.Name}");
                return;
            }

            // Logged as a warning once the order is known, so a failed payment for an existing
            // order stands apart from the missing-order error above.
            Log.WriteWarning($"Recurring payment failed. Processing the payment failure for order {order.Id}.");

            foreach (var part in order.Parts)
            {
                foreach (var line in part.Lines)
                {
                    // Non-subscription lines on the order are left untouched by a payment failure.
                    if (line.ItemType != EkEnumeration.CatalogEntryType.Subscription) continue;                           

                    var sub = cm.GetItem(line.ProductId) as SubscriptionProductData;
                    if (sub != null)
                    {
                        // Each subscription provider decides for itself how to handle the failed
                        // payment for this order.
                        SubscriptionTypeProviderManager.Providers[sub.ProductType.SubscriptionProvider].ProcessPaymentError(order.Id, recurringTransactionId);
                    }    
                }
            }

        }
    }

    /// <summary>
    /// This class holds the individual provider classes
    /// </summary>
    public class PaymentGatewayProviderCollection : ProviderCollection
    {
        /// <summary>
        /// Gets the provider from the collection with the specified name.
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public new PaymentGatewayProvider this[string name]
        {
            // Reading by name returns null when no provider of that name was added, because the
            // base collection does.
            get { return (PaymentGatewayProvider)base[name]; }
        }

        /// <summary>
        /// Add a provider to the provider collection.  This will be maintained in the context.
        /// </summary>
        /// <param name="provider"></param>
        public override void Add(ProviderBase provider)
        {
            // Rejecting null and other provider types here keeps the cast in the indexer from
            // failing later.
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }

            if (!(provider is PaymentGatewayProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }

            base.Add(provider);
        }
    }
}
