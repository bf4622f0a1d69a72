using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Exceptions
{
    /// <summary>
    /// The exception that is thrown when an application attempts to access a
    /// piece of content that the user does not have permission to access.
    /// </summary>
    [Serializable]
    public class InvalidAccessException : CmsException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidAccessException"/> exception.
        /// </summary>
        public InvalidAccessException()
            : this(string.Empty, new ValidationResults(), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidAccessException"/> exception.
        /// </summary>
        public InvalidAccessException(string message)
            : this(message, new ValidationResults(), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidAccessException"/> exception.
        /// </summary>
        public InvalidAccessException(string message, ValidationResults result)
            : this(message, result, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidAccessException"/> exception.
        /// </summary>
        public InvalidAccessException(string message, ValidationResults result, Exception innerException)
            : base(message, result, innerException)
        {
        }

        /// <summary>
        /// Initializes a new instance from the supplied arguments.
        /// </summary>
        /// <param name="message">the exception message string</param>
        /// <param name="errCode">the error code</param>
        public InvalidAccessException(string message, string errCode) :
            this(message)
        {
            // Only this constructor fills ErrorCode; other constructors leave it null.
            m_err = errCode;
        }

        /// <summary>
        /// A code that callers can test instead of parsing the message; it is null unless supplied.
        /// </summary>
        string m_err;

        /// <summary>
        /// The ErrorCode
        /// </summary>
        public string ErrorCode
        {
            get { return m_err; }
            set { m_err = value; }
        }
    }
}
