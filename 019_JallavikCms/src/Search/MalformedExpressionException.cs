using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when a search expression is malformed.
    /// </summary>
    [Serializable]
    public class MalformedExpressionException : SearchException
    {
        /// <summary>
        /// Only the constructor that takes details fills Details. The parameterless constructor
        /// chains to the message constructor with this text.
        /// </summary>
        private const string DefaultMessage = "The specified search expression is malformed.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public MalformedExpressionException() : this(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        /// <param name="details">
        /// Details of the exception.
        /// </param>
        public MalformedExpressionException(Exception innerException, string details) : base(DefaultMessage, innerException)
        {
            // Details comes from SearchException and stays null under every other constructor.
            Details = details;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public MalformedExpressionException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public MalformedExpressionException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public MalformedExpressionException(string message, Exception innerException) : base(message, innerException) { }
    }
}
