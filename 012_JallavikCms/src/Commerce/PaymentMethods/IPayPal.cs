/*
 * Declares an express checkout payment method. Credentials, API version, checkout and NVP URLs
 * with test variants, and return and cancel URLs are held as properties that InitializeFromGateway
 * can fill. Each call answers with a PayPalResponse; the later checkout calls take a token and
 * payer id, and helper methods read address, email and names out of a response.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.PaymentMethods
{
    public interface IPayPal : ICmsObject
    {
        // *********************************
        // Properties
        // *********************************
        string User { get; set; }
        string Pwd { get; set; }
        string Signature { get; set; }
        string Version { get; set; }
        string CheckoutUrl { get; set; }
        string CheckoutTestUrl { get; set; }
        string NVPUrl { get; set; }
        string NVPTestUrl { get; set; }
        string ReturnUrl { get; set; }
        string CancelUrl { get; set; }
        System.Collections.Specialized.NameValueCollection CustomApiFields { get; set; }
        /// <summary>
        /// IntegrationPoint chooses between the Cart and Checkout values.
        /// </summary>
        IntegrationPoint IntegrationPoint { get; set; }

        // *********************************
        // Methods
        // *********************************

        void InitializeFromGateway();

        PayPalResponse SetExpressCheckout(Basket basket);

        /// <summary>
        /// The end step takes a BasketCalculatorData rather than the Basket the start step takes.
        /// </summary>
        PayPalResponse SetExpressCheckoutEnd(BasketCalculatorData basketCalc);

        PayPalResponse GetExpressCheckoutDetails(string token, string payerId);

        /// <summary>
        /// The payment amount and currency code are passed in directly here rather than read from a
        /// basket.
        /// </summary>
        PayPalResponse DoExpressCheckoutPayment(decimal amount, string currencyCode, string token, string payerId);

        PayPalResponse CaptureExpressCheckoutPayment(OrderPaymentData payment);

        PayPalResponse VoidExpressCheckoutPayment(OrderPaymentData payment);

        PayPalResponse GetTransactionDetails(string transactionId);

        /// <summary>
        /// The recurring profile needs the basket, amount, currency, token, payer id and a
        /// RecurrenceData together.
        /// </summary>
        PayPalResponse CreateRecurringPaymentsProfile(Basket basket, decimal amount, string currencyCode,
            string token, string payerId, RecurrenceData recurrence);

        /// <summary>
        /// This overload takes no currency code; the next one adds it.
        /// </summary>
        string GetExpressCheckoutUrl(string token, decimal amount);

        string GetExpressCheckoutUrl(string token, decimal amount, string currencycode);

        /// <summary>
        /// A user id is needed because the address built from the response is tied to that user.
        /// </summary>
        AddressData GetAddressFromResponse(long userId, PayPalResponse paypalResponse);

        string GetEmailFromResponse(PayPalResponse paypalResponse);

        string GetFirstNameFromResponse(PayPalResponse paypalResponse);

        string GetLastNameFromResponse(PayPalResponse paypalResponse);
    }
}
