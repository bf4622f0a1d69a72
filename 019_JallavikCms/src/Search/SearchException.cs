using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception raised by search.
    /// </summary>
    [Serializable]
    public class SearchException : CmsException
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public SearchException() { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public SearchException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SearchException(Exception innerException) : base(string.Empty, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SearchException(string message, Exception innerException) : base(message, innerException) { }

        /// <summary>
        /// Details of the exception.
        /// </summary>
        public string Details { get; set; }
    }
}
