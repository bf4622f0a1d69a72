namespace Jallavik.Cms.Messaging.MessageFormatting
{
    using System.Linq;

    /// <summary>
    /// Formats replacement tokens in a message by the properties of the intended
    /// recipient in order to deliver user-specific messages.
    /// </summary>
    public interface IRecipientMessageFormatter
    {
        /// <summary>
        /// Creates a user-specific message from the recipient's profile and a 
        /// template with replacement tokens for data fields.
        /// </summary>
        /// <param name="recipientUserData">The user profile for the recipient of the message</param>
        /// <param name="messageTemplate">Template with replacement tokens for user data.</param>
        string Format( UserData recipientUserData, string messageTemplate );
    }
}
