namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.ObjectModel;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// Class for InvalidInvitationException
    /// </summary>
    [Serializable]
    public class InvalidInvitationException : Jallavik.Cms.Community.InvalidItemException
    {
        /// <summary>
        /// Initializes a new instance of the InvalidInvitationException class.
        /// This is the default constructor.
        /// </summary>
        public InvalidInvitationException() : this(string.Empty, new Collection<string>(), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the InvalidInvitationException class.
        /// </summary>
        /// <param name="message">The exception message to be associated with this InvalidInvitationException object.</param>
        public InvalidInvitationException(string message) : this(message, new Collection<string>(), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the InvalidInvitationException class.
        /// </summary>
        /// <param name="message">The exception message to be associated with this InvalidInvitationException object.</param>
        /// <param name="errors">The exception error to be associated with this InvalidInvitationException object.</param>
        public InvalidInvitationException(string message, Collection<string> errors) : this(message, errors, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the InvalidInvitationException class.
        /// </summary>
        /// <param name="message">The exception message to be associated with this InvalidInvitationException object.</param>
        /// <param name="errors">The exception error to be associated with this InvalidInvitationException object.</param>
        /// <param name="innerException">The exception to be associated with this InvalidInvitationException object.</param>
        public InvalidInvitationException(string message, Collection<string> errors, Exception innerException) : base(message, errors, innerException)
        {
        }

        /// <summary>
        /// Initializes a new instance of the InvalidInvitationException class.
        /// </summary>
        /// <param name="info">The SerializationInfo to be associated with this InvalidInvitationException object.</param>
        /// <param name="context">The StreamingContext to be associated with this InvalidInvitationException object.</param>
        public InvalidInvitationException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
