using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when a duplicate suggested result is specified.
    /// </summary>
    [Serializable]
    public class DuplicateSuggestedResultException : SearchException
    {
        /// <summary>
        /// Used as the message when the caller gives none. Duplicates is never filled by any
        /// constructor, so it stays null until the thrower sets it.
        /// </summary>
        private const string DefaultMessage = "A duplicate suggested result was specified.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public DuplicateSuggestedResultException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public DuplicateSuggestedResultException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public DuplicateSuggestedResultException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public DuplicateSuggestedResultException(string message, Exception innerException) : base(message, innerException) { }

        /// <summary>
        /// The name/value pairs of the duplicated search ids and titles.
        /// </summary>
        public Dictionary<string, string> Duplicates { get; set; }
    }
}
