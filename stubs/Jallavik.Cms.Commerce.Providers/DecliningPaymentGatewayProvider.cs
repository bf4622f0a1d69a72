// Stand-in for Jallavik.Cms.Commerce.Providers.dll (payment gateway providers over an outside payment
// service); see the README's stand-ins.
namespace Jallavik.Cms.Commerce.Providers
{
    /// <summary>
    /// A payment gateway that reaches no payment service: every authorization, capture and void is
    /// declined, with the reason in SubmissionError, and no transaction id is given.
    /// </summary>
    public class DecliningPaymentGatewayProvider : PaymentGatewayProvider
    {
        private const string Declined = "Declined: no payment service can be reached from this site.";

        public override string Authorize()
        {
            return Decline();
        }

        public override string AuthorizeAndCapture()
        {
            return Decline();
        }

        public override string CapturePreauthorization(string transactionId)
        {
            return Decline();
        }

        public override string VoidPreAuthorization(string transactionId)
        {
            return Decline();
        }

        private string Decline()
        {
            IsSubmissionSuccess = false;
            SubmissionError = Declined;
            return string.Empty;
        }
    }
}
