/*
 * Base for validators, sharing a subscription check that accepts any non-empty string
 * Guid.TryParse can read, such as hyphenated or braced forms.
 */
using System;

namespace Jallavik.Cloud.Azure.Validator
{
    public abstract class Validator
    {
        internal virtual bool IsValidSubscription(String subscriptionId)
        {
            Guid subIdGuid;

            if (String.IsNullOrEmpty(subscriptionId) || !Guid.TryParse(subscriptionId, out subIdGuid))
            {
                return false;
            }

            return true;
        }
    }
}
