using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when a search query is empty.
    /// </summary>
    [Serializable]
    public class EmptyQueryException : SearchException
    {
        /// <summary>
        /// The default message for an empty query. Callers can supply their own text through the
        /// overloads that take a message.
        /// </summary>
        private const string DefaultMessage = "No query was specified.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public EmptyQueryException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public EmptyQueryException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public EmptyQueryException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public EmptyQueryException(string message, Exception innerException) : base(message, innerException) { }
    }
}
