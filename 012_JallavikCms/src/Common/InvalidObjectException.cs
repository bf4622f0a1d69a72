namespace Jallavik.Cms.Common
{
    using System;
    using System.Runtime.Serialization;

    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// Exception thrown when an object is invalid.
    /// </summary>
    [Serializable]
    public class InvalidObjectException : CmsException
    {
        #region Constructors
        /// <summary>
        /// Default constructor.
        /// </summary>
        public InvalidObjectException() : this(string.Empty, new ValidationResults(), null) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">Exception message.</param>
        public InvalidObjectException(string message) : this(message, new ValidationResults(), null) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="result">Validation results.</param>
        public InvalidObjectException(string message, ValidationResults result) : this(message, result, null) { }
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="result">Validation results.</param>
        /// <param name="innerException">Inner exception that triggered this one.</param>
        public InvalidObjectException(string message, ValidationResults result, Exception innerException) : base(message, result, innerException) { }

        /// <summary>
        /// Initializes a new instance of the InvalidObjectException class with serialized data.
        /// </summary>
        /// <param name="info">The serialization info that holds the serialized object data.</param>
        /// <param name="context">The streaming context with information about the source or destination.</param>
        public InvalidObjectException(SerializationInfo info, StreamingContext context) : base(info, context) { }

        #endregion Constructors
    }
}
