using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when the OrderBy of a set of search criteria is invalid.
    /// </summary>
    [Serializable]
    public class InvalidOrderByException : SearchException
    {
        /// <summary>
        /// Used when no message is given. It reports an OrderBy that the search provider cannot
        /// carry out.
        /// </summary>
        private const string DefaultMessage = "OrderBy property has been applied in a manner that is not supported by the search provider.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public InvalidOrderByException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public InvalidOrderByException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public InvalidOrderByException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public InvalidOrderByException(string message, Exception innerException) : base(message, innerException) { }
    }
}
