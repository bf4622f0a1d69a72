/*
 * Treats an RDS instance identifier as free only when describing it fails with the
 * DBInstanceNotFound error code. Any other RDS error gives an invalid result carrying that error's
 * message. A lookup that succeeds means the identifier is already taken.
 */
namespace Jallavik.Cloud.Amazon.Deployment.RDS
{
    using Jallavik.Cloud.Amazon;
    using global::Amazon.RDS;

    public class DBServerValidator : Validator, IValidator
    {
        private string _accessKey = string.Empty;
        private string _secretKey = string.Empty;
        private string _dbIdentifier = string.Empty;
        private string _location = string.Empty;

        public DBServerValidator(string AccessKey, string SecretKey, string DbIdentifier, string Location)
        {
            this._accessKey = AccessKey;
            this._secretKey = SecretKey;
            this._dbIdentifier = DbIdentifier;
            this._location = Location;
        }

        public ValidationResult Validate()
        {
            ValidationResult validationResult = new ValidationResult();

            try
            {
                Database db = new Database(this._accessKey, this._secretKey, this._location);
                DBInstance dbInstance = db.GetDbInstance(this._dbIdentifier);
                // Reaching this line means the describe call returned without an RDS error.
                validationResult.IsValid = false;
                validationResult.Message = "Db Instance Already Exists";
            }
            catch (AmazonRDSException e)
            {
                // Only this exact error code marks the identifier as available.
                if (e.ErrorCode == "DBInstanceNotFound")
                {
                    validationResult.IsValid = true;
                }
                else
                {
                    validationResult.IsValid = false;
                    validationResult.Message = e.Message;
                }
            }

            return validationResult;
        }
    }
}
