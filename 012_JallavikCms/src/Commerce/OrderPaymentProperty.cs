using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for order payments.
    /// </summary>
    public enum OrderPaymentProperty
    {
        Id,
        OrderId,
        PaymentDate,
        CapturedDate,
        PaymentTotal,
        PaymentType,
        PaymentGateway,
        TransactionId,
        RecurringTransactionId,
        AuthReceived,
        Last4Digits,
        CurrencyId,
        SettledDate,
        VoidedDate,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        PaymentId = Id,
        AuthCode = AuthReceived
    }
}
