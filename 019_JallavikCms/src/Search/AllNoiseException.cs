using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when a search query consists of noise words.
    /// </summary>
    [Serializable]
    public class AllNoiseException : SearchException
    {
        /// <summary>
        /// Used when no message is given, including by the constructor that takes only an inner
        /// exception.
        /// </summary>
        private const string DefaultMessage = "The query consisted entirely of noise words.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public AllNoiseException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public AllNoiseException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public AllNoiseException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public AllNoiseException(string message, Exception innerException) : base(message, innerException) { }
    }
}
