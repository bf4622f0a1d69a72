using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when no results are returned by a search query.
    /// </summary>
    [Serializable]
    public class NoResultsException : SearchException
    {
        /// <summary>
        /// Used when no message is given. It reports a query that returned nothing, as an error.
        /// </summary>
        private const string DefaultMessage = "The specified query yielded no results.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public NoResultsException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public NoResultsException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public NoResultsException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public NoResultsException(string message, Exception innerException) : base(message, innerException) { }
    }
}
