using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when a property used in a search expression is invalid, does 
    /// not exist or is used in a manner that is unsupported by  the search service.
    /// </summary>
    [Serializable]
    public class InvalidPropertyException : SearchException
    {
        /// <summary>
        /// One message covers three cases: an invalid property, a missing property, or one used in
        /// a way that is not supported. Pass a message to tell them apart.
        /// </summary>
        private const string DefaultMessage = "A property used in the expression is invalid or does not exist or is used in a manner that is unsupported.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public InvalidPropertyException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public InvalidPropertyException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public InvalidPropertyException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public InvalidPropertyException(string message, Exception innerException) : base(message, innerException) { }
    }
}
