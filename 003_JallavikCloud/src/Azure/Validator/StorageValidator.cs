/*
 * Checks that a storage account is reachable by asking for its keys: the subscription must parse
 * as a Guid and the storage name must be non-empty, then the check passes only when a primary key
 * comes back. Every exception from the call becomes an invalid result holding the exception's
 * message.
 */
using Jallavik.Cloud.Azure.ServiceManagement;
using Jallavik.Cloud.Common;
using System;

namespace Jallavik.Cloud.Azure.Validator
{
    public class StorageValidator : Validator, IValidator
    {
        private string _storageServiceName = string.Empty;

        private string _subscriptionId = string.Empty;

        public StorageValidator(string subscriptionId, string storageServiceName)
        {
            _subscriptionId = subscriptionId;
            _storageServiceName = storageServiceName;
        }

        #region IValidator

        public ValidationResult Validate()
        {
            ValidationResult result = new ValidationResult();

            // If both inputs are bad, the storage name message is the one reported.
            if (!IsValidSubscription(_subscriptionId) ||
                string.IsNullOrEmpty(_storageServiceName))
            {
                result.IsValid = false;

                if (string.IsNullOrEmpty(_storageServiceName))
                {
                    result.Message = "Invalid Storage.";
                }
                else
                {
                    result.Message = "Invalid Subscription.";
                }

                return result;
            }

            try
            {
                CloudServiceRequest req = new CloudServiceRequest();
                req.SubscriptionID = _subscriptionId;
                // The storage name travels as StorageAccountID on the request handed to the
                // manager.
                req.StorageAccountID = _storageServiceName;

                StorageServiceManager ssm = new StorageServiceManager(req);

                StorageService storageService = ssm.GetStorageKeys();
                // A null reply, or one whose primary key is null or empty, is treated as a missing
                // account; a reply with no StorageServiceKeys throws here and is caught below.
                if (storageService == null || string.IsNullOrEmpty(storageService.StorageServiceKeys.Primary))
                {
                    result.IsValid = false;
                    result.Message = "Unable to obtain the storage key.  Please check if the storage account created and exists.";
                }
                else
                {
                    result.IsValid = true;
                    result.Message = "";
                }
            }
            catch (Exception ex)
            {
                result.IsValid = false;
                result.Message = ex.Message;
            }

            return result;
        }

        #endregion
    }
}
