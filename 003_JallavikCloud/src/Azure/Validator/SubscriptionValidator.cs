/*
 * Checks a subscription by format and then by fetching it: the id must parse as a Guid and the
 * fetched subscription must have a non-empty name. Running out of cores does not fail the check;
 * it passes with a warning message instead.
 */
using Jallavik.Cloud.Azure.ServiceManagement;
using Jallavik.Cloud.Common;
using System;

namespace Jallavik.Cloud.Azure.Validator
{
    public class SubscriptionValidator : Validator, IValidator
    {
        private string _subscriptionId = string.Empty;

        public SubscriptionValidator(string subscriptionId)
        {
            _subscriptionId = subscriptionId;
        }

        #region IValidator

        public ValidationResult Validate()
        {
            ValidationResult result = new ValidationResult();

            if (!IsValidSubscription(_subscriptionId))
            {
                result.IsValid = false;
                result.Message = "Invalid subscription";

                return result;
            }

            try
            {
                CloudServiceRequest req = new CloudServiceRequest();
                req.SubscriptionID = _subscriptionId;

                SubscriptionManager subManager = new SubscriptionManager(req);

                Subscription subscription = subManager.GetSubscription();

                if (subscription != null && subscription.SubscriptionName != null && !string.IsNullOrEmpty(subscription.SubscriptionName))
                {
                    // Free cores are MaxCoreCount minus CurrentCoreCount; with 20 and 20 the
                    // difference is 0, so the result stays valid but Message asks for more cores,
                    // and callers must read Message even when IsValid is true.
                    if (subscription.MaxCoreCount - subscription.CurrentCoreCount > 0)
                    {
                        result.IsValid = true;
                        result.Message = "";
                    }
                    else
                    {
                        result.IsValid = true;
                        result.Message = string.Format("Increase your subscription core.  MaxCore:{0}, Current core:{1}", subscription.MaxCoreCount, subscription.CurrentCoreCount);
                    } 
                }
                else
                {
                    result.IsValid = false;
                    result.Message = "Invalid subscription";
                }
            }
            catch (Exception ex)
            {
                // Any exception from building the request or fetching the subscription gives an
                // invalid result with its message.
                result.IsValid = false;
                result.Message = ex.Message;
            }

            return result;
        }

        #endregion
    }
}
