/*
 * Decides whether a stack name can be used for a new site by asking the EC2 wrapper whether a
 * stack of that name already exists in the region.
 */
namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    public class StackNameValidator : Validator, IValidator
    {
        private string _accessKey = string.Empty;
        private string _secretKey = string.Empty;
        private string _stackName = string.Empty;
        private string _location = string.Empty;
        /// <summary>
        /// Location comes before StackName in this parameter list, unlike the key pair and security
        /// group validators, so callers must order arguments accordingly.
        /// </summary>
        public StackNameValidator(string AccessKey, string SecretKey, string Location, string StackName)
        {
            _accessKey = AccessKey;
            _secretKey = SecretKey;
            _stackName = StackName;
            _location = Location;
        }
        public ValidationResult Validate()
        {
            var result = new ValidationResult();
            try
            {
                var compute = new Compute(_accessKey, _secretKey, _location);
                if (compute.IsStackExisting(_stackName))
                {
                    result.IsValid = false;
                    result.Message = "Site Already Exists";
                }
                else
                {
                    result.IsValid = true;
                }
            }
            catch (global::Amazon.EC2.AmazonEC2Exception)
            {
                // Any EC2 error is reported the same way as an existing stack, so the name is
                // refused rather than left undecided.
                result.IsValid = false;
                result.Message = "Site Already Exists";
            }
            return result;
        }
    }
}
