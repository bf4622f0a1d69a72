using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when the search service determines that the credentials 
    /// sent to it are invalid or do not have permission to perform the intended action..
    /// </summary>
    [Serializable]
    public class SearchAuthorizationException : SearchException
    {
        /// <summary>
        /// Used when no message is given. It covers both credentials that are invalid and
        /// credentials that lack permission.
        /// </summary>
        private const string DefaultMessage = "The search credentials configured for this site are invalid or do not have permission to perform the intended action.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public SearchAuthorizationException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public SearchAuthorizationException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SearchAuthorizationException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SearchAuthorizationException(string message, Exception innerException) : base(message, innerException) { }
    }
}
