using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when the scope specfied in a search criteria is invalid.
    /// </summary>
    [Serializable]
    public class InvalidScopeException : SearchException
    {
        /// <summary>
        /// The default text for a bad scope. Each constructor forwards its arguments directly to
        /// SearchException.
        /// </summary>
        private const string DefaultMessage = "The specified scope is invalid.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public InvalidScopeException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public InvalidScopeException(string message) : base( message ) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public InvalidScopeException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public InvalidScopeException(string message, Exception innerException) : base(message, innerException) { }
    }
}
