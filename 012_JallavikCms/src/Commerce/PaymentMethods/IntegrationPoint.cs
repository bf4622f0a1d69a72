/*
 * Distinguishes the two places a payment flow can be entered from: the cart or the checkout.
 */
namespace Jallavik.Cms.Commerce.PaymentMethods
{
    public enum IntegrationPoint
    {
        Cart,
        Checkout
    }
}
