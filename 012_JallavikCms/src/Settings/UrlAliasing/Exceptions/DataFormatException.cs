/*
 * Exception for data in the wrong format. Every constructor except the one that takes only a Guid
 * and a message reaches the four-argument form. The two-argument Guid form goes straight to the
 * base with no ValidationResults. Where no code is given, Guid.Empty is passed.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.Exceptions
{
    [Serializable]
    public class DataFormatException : CmsException
    {
        #region Constructors

        /// <summary>
        /// Empty message and an empty, new ValidationResults.
        /// </summary>
        public DataFormatException() : this(string.Empty, new ValidationResults(), null) { }

        /// <summary>
        /// Marked obsolete because it supplies no exception code; the chain passes Guid.Empty.
        /// </summary>
        [Obsolete("Providing a message without a unique exception code is deprectated")]
        public DataFormatException(string message)
            : this(message, new ValidationResults(), null) { }

        public DataFormatException(Guid exceptionCode, string message)
            : base(exceptionCode, message) { }

        public DataFormatException(string message, ValidationResults result)
            : this(message, result, null) { }

        public DataFormatException(string message, ValidationResults result, Exception innerException)
            : this(Guid.Empty, message, result, innerException) { }

        /// <summary>
        /// Every chain except the Guid-and-message form reaches the base through this constructor.
        /// </summary>
        public DataFormatException(Guid exceptionCode, string message, ValidationResults result, Exception innerException)
            : base(exceptionCode, message, result, innerException) { }

        #endregion
    }
}
