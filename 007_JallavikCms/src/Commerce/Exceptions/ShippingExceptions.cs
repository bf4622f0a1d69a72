using System;

namespace Jallavik.Cms.Commerce.Exceptions.Shipping
{
    /// <summary>
    /// Thrown when the carrier offers no shipping rate for the basket (the checkout shows its message).
    /// </summary>
    [Serializable]
    public class NoRatesAvailableException : CommerceException
    {
        public NoRatesAvailableException(string message)
            : base(message)
        {
        }
    }

    /// <summary>
    /// Thrown when the carrier refuses the shipping address (the checkout shows its message).
    /// </summary>
    [Serializable]
    public class InvalidAddressException : CommerceException
    {
        public InvalidAddressException(string message)
            : base(message)
        {
        }
    }
}
