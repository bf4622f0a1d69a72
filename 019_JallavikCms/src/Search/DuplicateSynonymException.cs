using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when one or more synonyms in a set are duplicated.
    /// </summary>
    [Serializable]
    public class DuplicateSynonymException : SearchException
    {
        /// <summary>
        /// The default message for this error. The constructor that takes only an inner exception
        /// keeps this text and does not adopt the inner message.
        /// </summary>
        private const string DefaultMessage = "One or more synonyms in the set are duplicated.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public DuplicateSynonymException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public DuplicateSynonymException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public DuplicateSynonymException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public DuplicateSynonymException(string message, Exception innerException) : base(message, innerException) { }
    }
}
