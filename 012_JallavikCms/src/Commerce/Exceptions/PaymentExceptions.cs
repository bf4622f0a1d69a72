namespace Jallavik.Cms.Commerce.Exceptions
{
    using System;

    /// <summary>
    /// The payment was not authorized: the order cannot be paid as it stands (missing data, a gateway
    /// refusal). The message is what the buyer is shown.
    /// </summary>
    [Serializable]
    public class AuthorizationException : CommerceException
    {
        public AuthorizationException(string message) : base(message) { }

        /// <summary>A gateway refusal: <paramref name="message"/> says why, <paramref name="gatewayMessage"/> is the gateway's own text.</summary>
        public AuthorizationException(string message, string gatewayMessage)
            : base(message)
        {
            this.GatewayMessage = gatewayMessage;
        }

        /// <summary>The payment gateway's response text, when a gateway refused the payment.</summary>
        public string GatewayMessage { get; private set; }

    }
}

namespace Jallavik.Cms.Commerce.Exceptions.Payment.CreditCard
{
    using System;

    /// <summary>The payment data is refused: the card has expired or is not yet valid.</summary>
    [Serializable]
    public class CardExpiredException : CommerceException
    {
        public CardExpiredException(string message) : base(message) { }
    }

    /// <summary>The payment data is refused: the card security code is missing or wrong.</summary>
    [Serializable]
    public class InvalidCCIDException : CommerceException
    {
        public InvalidCCIDException(string message) : base(message) { }
    }

    /// <summary>The payment data is refused: the card number is missing or wrong.</summary>
    [Serializable]
    public class InvalidNumberException : CommerceException
    {
        public InvalidNumberException(string message) : base(message) { }
    }
}

namespace Jallavik.Cms.Commerce.Exceptions.Payment.Check
{
    using System;

    /// <summary>The payment data is refused: the bank routing code is missing or wrong.</summary>
    [Serializable]
    public class InvalidABARoutingException : CommerceException
    {
        public InvalidABARoutingException(string message) : base(message) { }
    }

    /// <summary>The payment data is refused: the bank account number is missing or wrong.</summary>
    [Serializable]
    public class InvalidAccountNumberException : CommerceException
    {
        public InvalidAccountNumberException(string message) : base(message) { }
    }

    /// <summary>The payment data is refused: the bank name is missing.</summary>
    [Serializable]
    public class InvalidBankNameException : CommerceException
    {
        public InvalidBankNameException(string message) : base(message) { }
    }
}

namespace Jallavik.Cms.Commerce.Exceptions.Payment.PayPal
{
    using System;

    /// <summary>The payment data is refused: the PayPal payer id is missing.</summary>
    [Serializable]
    public class InvalidPayerIdException : CommerceException
    {
        public InvalidPayerIdException(string message) : base(message) { }
    }

    /// <summary>The payment data is refused: the PayPal token is missing.</summary>
    [Serializable]
    public class InvalidTokenException : CommerceException
    {
        public InvalidTokenException(string message) : base(message) { }
    }
}
