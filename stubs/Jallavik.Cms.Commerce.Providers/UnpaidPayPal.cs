// Stand-in for Jallavik.Cms.Commerce.Providers.dll's PayPal express checkout (PayPal's NVP service is a
// billing service that cannot be reached from here); see the README's stand-ins.
using System.Collections.Specialized;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce.PaymentMethods;

namespace Jallavik.Cms.Commerce.Providers
{
    /// <summary>
    /// PayPal's express checkout with no PayPal behind it: every call to PayPal answers that nothing
    /// is paid (a failed response whose Message gives the reason, and no fields), and no buyer is sent
    /// to PayPal. The payer and address are read from a response's fields (PayPal's names), each
    /// empty where the response has none.
    /// </summary>
    public class UnpaidPayPal : IPayPal
    {
        private const string Unpaid = "Not paid: PayPal cannot be reached from this site.";

        public EkRequestInformation RequestInformation { get; set; }
        public string User { get; set; }
        public string Pwd { get; set; }
        public string Signature { get; set; }
        public string Version { get; set; }
        public string CheckoutUrl { get; set; }
        public string CheckoutTestUrl { get; set; }
        public string NVPUrl { get; set; }
        public string NVPTestUrl { get; set; }
        public string ReturnUrl { get; set; }
        public string CancelUrl { get; set; }
        public NameValueCollection CustomApiFields { get; set; }
        public IntegrationPoint IntegrationPoint { get; set; }

        /// <summary>No PayPal account is kept for this site: the settings stay as they are.</summary>
        public void InitializeFromGateway()
        {
        }

        public PayPalResponse SetExpressCheckout(Basket basket) { return NotPaid(); }

        public PayPalResponse SetExpressCheckoutEnd(BasketCalculatorData basketCalc) { return NotPaid(); }

        public PayPalResponse GetExpressCheckoutDetails(string token, string payerId) { return NotPaid(); }

        public PayPalResponse DoExpressCheckoutPayment(decimal amount, string currencyCode, string token, string payerId) { return NotPaid(); }

        public PayPalResponse CaptureExpressCheckoutPayment(OrderPaymentData payment) { return NotPaid(); }

        public PayPalResponse VoidExpressCheckoutPayment(OrderPaymentData payment) { return NotPaid(); }

        public PayPalResponse GetTransactionDetails(string transactionId) { return NotPaid(); }

        public PayPalResponse CreateRecurringPaymentsProfile(Basket basket, decimal amount, string currencyCode, string token, string payerId, RecurrenceData recurrence) { return NotPaid(); }

        public string GetExpressCheckoutUrl(string token, decimal amount) { return string.Empty; }

        public string GetExpressCheckoutUrl(string token, decimal amount, string currencycode) { return string.Empty; }

        public AddressData GetAddressFromResponse(long userId, PayPalResponse paypalResponse)
        {
            return new AddressData
            {
                Name = Field(paypalResponse, "SHIPTONAME"),
                AddressLine1 = Field(paypalResponse, "SHIPTOSTREET"),
                AddressLine2 = Field(paypalResponse, "SHIPTOSTREET2"),
                City = Field(paypalResponse, "SHIPTOCITY"),
                Region = new RegionData { Code = Field(paypalResponse, "SHIPTOSTATE") },
                PostalCode = Field(paypalResponse, "SHIPTOZIP"),
                Country = new CountryData { ShortIsoCode = Field(paypalResponse, "SHIPTOCOUNTRYCODE") },
                Phone = Field(paypalResponse, "PHONENUM"),
            };
        }

        public string GetEmailFromResponse(PayPalResponse paypalResponse) { return Field(paypalResponse, "EMAIL"); }

        public string GetFirstNameFromResponse(PayPalResponse paypalResponse) { return Field(paypalResponse, "FIRSTNAME"); }

        public string GetLastNameFromResponse(PayPalResponse paypalResponse) { return Field(paypalResponse, "LASTNAME"); }

        private static string Field(PayPalResponse response, string name)
        {
            return response == null || response.ResponseFields == null ? string.Empty : response.ResponseFields[name] ?? string.Empty;
        }

        private static PayPalResponse NotPaid()
        {
            return new PayPalResponse { Ack = AcknowledgementStatus.Failure, Message = Unpaid };
        }
    }
}
