using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when an attempt to save a Synonym Set fails.
    /// </summary>
    [Serializable]
    public class SynonymSetNotSavedException : SearchException
    {
        /// <summary>
        /// The default message used when a synonym set cannot be saved.
        /// </summary>
        private const string DefaultMessage = "Synonym Set could not be saved.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public SynonymSetNotSavedException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public SynonymSetNotSavedException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SynonymSetNotSavedException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SynonymSetNotSavedException(string message, Exception innerException) : base(message, innerException) { }
    }
}
