using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Exceptions
{
    /// <summary>
    /// The exception that is thrown when an application attempts to access an
    /// item with a user id that does not exist.  
    /// </summary>
    [Serializable]
    public class UserNotFoundException : CmsException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.UserNotFoundException"/> exception.
        /// </summary>
        public UserNotFoundException()
            : this( string.Empty, new ValidationResults(), null )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.UserNotFoundException"/> exception.
        /// </summary>
        public UserNotFoundException(string message)
            : this(message, new ValidationResults(), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.UserNotFoundException"/> exception.
        /// </summary>
        public UserNotFoundException(string message, ValidationResults result)
            : this(message, result, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.UserNotFoundException"/> exception.
        /// </summary>
        public UserNotFoundException( string message, ValidationResults result, Exception innerException )
            : base( message, result, innerException )
        {
        }

        /// <summary>
        /// Initializes a new instance from the supplied arguments.
        /// </summary>
        /// <param name="message">the exception message string</param>
        /// <param name="errCode">the error code</param>
        public UserNotFoundException(string message, string errCode) :
            this(message)
        {
            // Only this constructor fills ErrorCode; other constructors leave it null.
            m_err = errCode;
        }

        /// <summary>
        /// Null unless supplied by this constructor or the setter.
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
