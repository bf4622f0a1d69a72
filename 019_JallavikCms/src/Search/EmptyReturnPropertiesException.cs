using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when a set of search criteria has no return properties.
    /// </summary>
    [Serializable]
    public class EmptyReturnPropertiesException : SearchException
    {
        /// <summary>
        /// Used when no message is given. It reports a criteria object whose return property list
        /// is empty.
        /// </summary>
        private const string DefaultMessage = "The list of return properties contains no items.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public EmptyReturnPropertiesException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public EmptyReturnPropertiesException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public EmptyReturnPropertiesException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public EmptyReturnPropertiesException(string message, Exception innerException) : base(message, innerException) { }
    }
}
