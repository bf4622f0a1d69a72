/*
 * Checks that a named EC2 key pair is free to create by looking it up with the given credentials
 * and region, and turns the outcome into a ValidationResult.
 */
namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    public class KeyPairValidator : Validator, IValidator
    {
        private string _accessKey = string.Empty;
        private string _secretKey = string.Empty;
        private string _keyPairName = string.Empty;
        private string _location = string.Empty;
        public KeyPairValidator(string AccessKey, string SecretKey, string KeyPairName, string Location)
        {
            _accessKey = AccessKey;
            _secretKey = SecretKey;
            _keyPairName = KeyPairName;
            _location = Location;
        }
        public ValidationResult Validate()
        {
            var result = new ValidationResult();
            try
            {
                var compute = new Compute(_accessKey, _secretKey, _location);
                // If the lookup returns normally, the pair exists, so the name is rejected; only
                // the InvalidKeyPair.NotFound error marks it valid.
                compute.GetKeyPair(new System.Collections.Generic.List<string>() { _keyPairName });
                result.IsValid = false;
                result.Message = "Keypair Already Exists";
            }
            catch (global::Amazon.EC2.AmazonEC2Exception aex)
            {
                // Any other EC2 error code leaves the result as constructed, with no message, and
                // other exception types propagate to the caller.
                if (aex.ErrorCode == "InvalidKeyPair.NotFound")
                    result.IsValid = true;
            }
            return result;
        }
    }
}
