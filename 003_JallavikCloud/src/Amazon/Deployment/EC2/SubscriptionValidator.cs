/*
 * Tests whether an access key pair is accepted by EC2 by making an address listing call with no
 * region given.
 */
using System.Net;

namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    public class SubscriptionValidator : Validator, IValidator
    {
        private string _accessKey = string.Empty;
        private string _secretKey = string.Empty;
        public SubscriptionValidator(string AccessKey, string SecretKey)
        {
            _accessKey = AccessKey;
            _secretKey = SecretKey;
        }
        public ValidationResult Validate()
        {
            var result = new ValidationResult();
            try
            {
                var compute = new Compute(_accessKey, _secretKey, string.Empty);
                compute.GetAddresses();
                // A call that completes without throwing is taken as proof that the keys work.
                result.IsValid = true;
            }
            catch (global::Amazon.EC2.AmazonEC2Exception aex)
            {
                // Only 401 or 403 responses mark the keys invalid; other EC2 failures leave the
                // result as constructed, and non-EC2 exceptions propagate.
                if (aex.StatusCode == HttpStatusCode.Unauthorized || aex.StatusCode == HttpStatusCode.Forbidden)
                {
                    result.IsValid = false;
                    result.Message = "Invalid Subscription Keys";
                }
            }
            return result;
        }
    }
}
