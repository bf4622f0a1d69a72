/*
 * Checks that a named EC2 security group does not yet exist in the given region, so it can be
 * created, and reports the outcome as a ValidationResult rather than an exception.
 */
namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    public class SecurityGroupValidator : Validator, IValidator
    {
        private string _accessKey = string.Empty;
        private string _secretKey = string.Empty;
        private string _securityGroupName = string.Empty;
        private string _location = string.Empty;
        public SecurityGroupValidator(string AccessKey, string SecretKey, string SecurityGroupName, string Location)
        {
            _accessKey = AccessKey;
            _secretKey = SecretKey;
            _securityGroupName = SecurityGroupName;
            _location = Location;
        }
        public ValidationResult Validate()
        {
            var result = new ValidationResult();
            try
            {
                var compute = new Compute(_accessKey, _secretKey, _location);
                // Returning normally means the group was found, which counts as invalid.
                compute.GetSecurityGroups(new System.Collections.Generic.List<string>() { _securityGroupName });
                result.IsValid = false;
                result.Message = "Security Group Already Exists";
            }
            catch (global::Amazon.EC2.AmazonEC2Exception aex)
            {
                // Only InvalidGroup.NotFound means the name is free; other EC2 errors leave the
                // result as constructed, with no message.
                if (aex.ErrorCode == "InvalidGroup.NotFound")
                    result.IsValid = true;
            }
            return result;
        }
    }
}
