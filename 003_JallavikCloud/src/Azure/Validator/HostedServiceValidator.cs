/*
 * Checks that a hosted service can be deployed to a slot: after local checks of the subscription
 * and service name, it fetches the service's properties and fails only when a deployment already
 * sits in the requested slot. A missing service or a CommunicationException counts as valid, while
 * any other exception becomes an invalid result carrying its message.
 */
using Jallavik.Cloud.Azure.ServiceManagement;
using Jallavik.Cloud.Common;
using System;
using System.Linq;
using System.ServiceModel;

namespace Jallavik.Cloud.Azure.Validator
{
    public class HostedServiceValidator : Validator, IValidator
    {
        private DeploymentSlot _slot;
        private string _subscriptionId = string.Empty;
        private string _serviceName = string.Empty;

        public HostedServiceValidator(string subscriptionId, string serviceName, DeploymentSlot slot)
        {
            _subscriptionId = subscriptionId;
            _serviceName = serviceName;
            _slot = slot;
        }

        public ValidationResult Validate()
        {
            ValidationResult result = new ValidationResult();

            // When both inputs are bad, the service name message wins, so subscription "x" with an
            // empty name reports "Invalid Service name.".
            if (!IsValidSubscription(_subscriptionId) || string.IsNullOrEmpty(_serviceName))
            {
                result.IsValid = false;

                if (string.IsNullOrEmpty(_serviceName))
                {
                    result.Message = "Invalid Service name.";
                }
                else 
                {
                    result.Message = "Invalid subscription.";                            
                }

                return result;
            }

            try
            {
                 
                CloudServiceRequest req = new CloudServiceRequest();
                req.SubscriptionID = _subscriptionId;
                req.CloudServiceName = _serviceName;

                HostedServiceManager hsm = new HostedServiceManager(req);
                
                // A null result means the service does not exist yet, so no slot can clash.
                HostedService hs = hsm.GetProperties();
                
                // no need to validate further.
                if (hs == null)
                {
                    result.IsValid = true;
                    result.Message = "";
                }
                else
                {
                    // Slot names are compared case-insensitively against the enum name, so a slot
                    // value named Staging matches a deployment whose slot reads "staging" or
                    // "STAGING".
                    Deployment deployment = hs.Deployments.Where(p => p.DeploymentSlot.ToLower() == _slot.ToString().ToLower()).FirstOrDefault();

                    if (deployment == null)
                    {
                        result.IsValid = true;
                        result.Message = "";
                    }
                    else
                    {
                        result.IsValid = false;
                        result.Message = string.Format("The hosted service already exists on the {0} environment.", deployment.DeploymentSlot.ToLower());
                    }
                }
            }
            catch (CommunicationException)
            {
                //assume no response back from endpoint.. thus service doesn't exists
                result.IsValid = true;
                result.Message = "";
            }
            catch (Exception ex)
            {
                // Every other exception is reported as invalid with its own message and is not
                // rethrown.
                result.IsValid = false;
                result.Message = ex.Message;
            }

            return result;
        }        
    }
}
