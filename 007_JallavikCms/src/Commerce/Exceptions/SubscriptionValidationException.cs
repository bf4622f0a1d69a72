using System;

namespace Jallavik.Cms.Commerce.Exceptions
{
    /// <summary>
    /// Thrown when the subscription provider finds a subscription product's information not valid.
    /// </summary>
    [Serializable]
    public class SubscriptionValidationException : CommerceException
    {
        public SubscriptionValidationException(string message)
            : base(message)
        {
        }
    }
}
