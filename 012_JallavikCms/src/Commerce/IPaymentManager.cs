using System.Collections.Generic;
using System.Data.Common;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Provides all interaction between Commerce API and the online payment gateway.
    /// </summary>
    public interface IPaymentManager
    {
        /// <summary>
        /// Order total, which includes grand total, shipping, handling, and tax.
        /// </summary>
        decimal Amount { get; set; }

        /// <summary>
        /// Currency Id for the transaction
        /// </summary>
        long CurrencyId { get; set; }

        /// <summary>
        /// Expects a 3-letter ISO code, e.g. USD.
        /// </summary>
        string CurrencyCode { get; set; }

        /// <summary>
        /// Authorization to be used for the transaction.
        /// </summary>
        PaymentAuthorization Authorization { get; set; }

        /// <summary>
        /// Contains information related to the settings of the gateway.
        /// </summary>
        PaymentGatewayData GatewayData { get; set; }

        /// <summary>
        /// Indicates if transaction is a test.
        /// </summary>
        bool InTestMode { get; set; }

        /// <summary>
        /// Order Id for which the pament needs to be done.
        /// </summary>
        long OrderId { get; set; }

        /// <summary>
        /// buyer's customer id.
        /// </summary>
        long CustomerId { get; set; }

        /// <summary>
        /// Payment Informatioon
        /// </summary>
        PaymentMethod PaymentMethod { get; set; }

        /// <summary>
        /// An error message from the gateway in case of failure to submit transaction.
        /// </summary>
        string SubmissionError { get; }

        /// <summary>
        /// Transaction success/failure .
        /// </summary>
        bool IsSubmissionSuccess { get; }

        /// <summary>
        /// Current user's basket info
        /// </summary>
        BasketData Basket { get; set; }

        /// <summary>
        /// Order data populated with the latest info.
        /// </summary>
        OrderData Order { get; set; }

        /// <summary>
        /// DbTransaction
        /// </summary>
        DbTransaction Transaction { get; set; }

        /// <summary>
        /// Billing address for the buyer
        /// </summary>
        AddressData BillingAddress { get; set; }

        /// <summary>
        /// Shipping address for the buyer.
        /// </summary>
        List<AddressData> ShippingAddressList { get; set; }

        /// <summary>
        /// Request Informatioon
        /// </summary>
        EkRequestInformation RequestInfo { get; set; }

        /// <summary>
        /// Set the payment provider.
        /// </summary>
        void SetProvider(string name);

        /// <summary>
        /// Performs an authorization for the transaction.
        /// </summary>
        /// <returns></returns>
        string Authorize();

        /// <summary>
        /// Performs an Authorization and Capture for the transaction.
        /// </summary>
        /// <returns>Gateway transaction Id</returns>
        string AuthorizeAndCapture();

        /// <summary>
        /// Performes the actualy charge againt a previous authorization
        /// </summary>
        /// <param name="transactionId"></param>
        /// <returns>Gateway transaction Id</returns>
        string CapturePreauthorization(string transactionId);

        /// <summary>
        /// Voids the charge or required a full refund via the gateway
        /// </summary>
        /// <param name="transactionId"></param>
        /// <returns>Gateway transaction Id</returns>
        string Void(string transactionId);

        /// <summary>
        /// Sets up a recurring payment with the gateway and returns its recurring transaction id.
        /// This is the id that CancelRecurringPayment and the other recurring calls expect.
        /// </summary>
        string AuthorizeRecurringPayment(RecurrenceData recurrence);

        /// <summary>
        /// Cancels, at the gateway, the recurring payment with this id.
        /// </summary>
        void CancelRecurringPayment(string recurringTransactionId);

        /// <summary>
        /// Called when a recurring charge has gone through; it ties the new payment transaction to
        /// its recurring transaction at the named gateway.
        /// </summary>
        void RecurringPaymentProcessed(string recurringTransactionId, string paymentTransactionId, string gatewayName);

        /// <summary>
        /// Called when a recurring charge fails at the named gateway.
        /// </summary>
        void RecurringPaymentFailed(string recurringTransactionId, string gatewayName);

    } // End Public Interface

} // End Namespace
