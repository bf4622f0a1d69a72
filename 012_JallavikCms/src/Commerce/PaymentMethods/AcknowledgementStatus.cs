/*
 * Lists four acknowledgement outcomes: success or failure, each with or without warnings.
 */
namespace Jallavik.Cms.Commerce.PaymentMethods
{
    public enum AcknowledgementStatus
    {
        Success,
        SuccessWithWarning,
        Failure,
        FailureWithWarning
    }
}
