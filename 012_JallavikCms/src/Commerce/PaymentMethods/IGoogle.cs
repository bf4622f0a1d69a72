/*
 * Declares a checkout payment method that holds a merchant id and key and the checkout, test,
 * cart-editing, continue-shopping and calculation URLs. It can load those settings from the
 * gateway, build a checkout URL for a basket, process a new-order notification passed as a string,
 * and capture a preauthorized transaction by id.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.PaymentMethods
{
    public interface IGoogle : ICmsObject
    {
        // *********************************
        // Properties
        // *********************************
        string MerchantId { get; set; }

        string MerchantKey { get; set; }

        string CheckoutUrl { get; set; }

        string CheckoutTestUrl { get; set; }

        string EditCartUrl { get; set; }

        string ContinueShoppingUrl { get; set; }

        string MerchantCalculationsUrl { get; set; }

        // *********************************
        // Methods
        // *********************************
        void InitializeFromGateway();
        string GetGoogleCheckoutUrl(BasketData basket);
        void ProcessGoogleOrder(string newOrderNotification);
        string CapturePreauthorization(string transactionId);
    }
}
