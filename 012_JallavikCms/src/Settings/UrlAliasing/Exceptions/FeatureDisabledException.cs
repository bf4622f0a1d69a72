/*
 * Exception for a disabled feature. Its constructors chain down to the three-argument base call,
 * filling in an empty message, an empty ValidationResults or a null inner exception as needed. It
 * adds an ErrorCode string that only the message-and-code constructor sets.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.Exceptions
{
    [Serializable]
    public class FeatureDisabledException : CmsException
    {
        #region Constructors

        /// <summary>
        /// Empty message and an empty, new ValidationResults, with no inner exception.
        /// </summary>
        public FeatureDisabledException() : this(string.Empty, new ValidationResults(), null) { }

        public FeatureDisabledException(string message)
            : this(message, new ValidationResults(), null) { }

        public FeatureDisabledException(string message, ValidationResults result)
            : this(message, result, null) { }

        public FeatureDisabledException(string message, ValidationResults result, Exception innerException)
            : base(message, result, innerException) { }

        /// <summary>
        /// Builds through the message-only constructor first, then stores the code. Every other
        /// constructor leaves ErrorCode null.
        /// </summary>
        public FeatureDisabledException(string message, string errCode)
            : this(message) { _err = errCode; }

        #endregion

        #region Error Code
        /// <summary>
        /// Backing field for ErrorCode. It is held apart from any code the base exception keeps.
        /// </summary>
        private string _err;
        public string ErrorCode
        {
            get
            {
                return _err;
            }
            set
            {
                _err = value;
            }
        }
        #endregion
    }
}
