using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for payment gateways.
    /// </summary>
    public enum PaymentGatewayProperty
    {
        Id,
        IsDefault,
        Name,
        AllowsCheckPayments,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        UserId,
        Password,
        IsCustom,
        CustomFieldOne,
        CustomFieldTwo,
        AllowsCreditCardPayments
    }
}
