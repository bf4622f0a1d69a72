using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Exceptions
{
    /// <summary>
    /// The exception that is thrown when the data to be saved to the database 
    /// as some validation problem.
    /// </summary>
    [Serializable]
    public class CmsValidationException : CmsException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.CmsValidationException"/> exception.
        /// </summary>
        public CmsValidationException()
            : this( string.Empty, new ValidationResults(), null )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.CmsValidationException"/> exception.
        /// </summary>
        public CmsValidationException(string message)
            : this(message, new ValidationResults(), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.CmsValidationException"/> exception.
        /// </summary>
        public CmsValidationException(string message, ValidationResults result)
            : this(message, result, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.CmsValidationException"/> exception.
        /// </summary>
        public CmsValidationException( string message, ValidationResults result, Exception innerException )
            : base( message, result, innerException )
        {
        }
        
        /// <summary>
        /// Initializes a new instance from the supplied arguments.
        /// </summary>
        /// <param name="message">the exception message string</param>
        /// <param name="errCode">the error code</param>
        public CmsValidationException(string message, string errCode) :
            this(message)
        {
            // ErrorCode is set only by this constructor or the setter; every other constructor
            // leaves it null.
            m_err = errCode;
        }

        /// <summary>
        /// Not carried across serialization unless the CmsException base writes it out itself.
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
