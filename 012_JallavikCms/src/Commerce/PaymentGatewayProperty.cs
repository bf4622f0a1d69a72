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
        AllowsCheckPayments
    }
}
