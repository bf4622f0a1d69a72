namespace Jallavik.Cms.Common
{
    using System;

    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// Exception thrown when a folder is invalid.
    /// </summary>
    [Serializable]
    public class InvalidFolderException : InvalidObjectException
    {
        #region Constructors
        /// <summary>
        /// Default constructor.
        /// </summary>
        public InvalidFolderException() : this(string.Empty, new ValidationResults(), null) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">Exception message.</param>
        public InvalidFolderException(string message) : this(message, new ValidationResults(), null) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="result">Validation results.</param>
        public InvalidFolderException(string message, ValidationResults result) : this(message, result, null) { }
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="result">Validation results.</param>
        /// <param name="innerException">Inner exception that triggered this one.</param>
        public InvalidFolderException(string message, ValidationResults result, Exception innerException) : base(message, result, innerException) { }

        #endregion Constructors
    }
}
