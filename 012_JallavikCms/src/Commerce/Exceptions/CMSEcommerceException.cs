/*
 * Defines two serializable exception types that both derive from CmsException and carry a message,
 * a ValidationResults collection and an optional inner exception. In each type the shorter
 * constructors chain into the three-argument one, filling in an empty message, a new empty
 * ValidationResults and a null inner exception, so only the full constructor calls the base.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce.Exceptions
{

    [Serializable()]
    public class CommerceException : Jallavik.Cms.Common.CmsException
    {
        #region Ctor
        /// <summary>
        /// Passes a new empty ValidationResults rather than null, so the base always receives a
        /// result set from this overload.
        /// </summary>
        public CommerceException()
            : this(string.Empty, new ValidationResults(), null)
        {
        }

        public CommerceException(string message)
            : this(message, new ValidationResults(), null)
        {
        }

        public CommerceException(string message, ValidationResults result)
            : this(message, result, null)
        {
        }

        public CommerceException(string message, ValidationResults result, Exception innerException)
            : base(message, result, innerException)
        { }
        #endregion

    }

    [Serializable()]
    public class DataServiceException : Jallavik.Cms.Common.CmsException
    {
        #region Ctor
        public DataServiceException()
            : this(string.Empty, new ValidationResults(), null)
        {
        }

        public DataServiceException(string message)
            : this(message, new ValidationResults(), null)
        {
        }

        public DataServiceException(string message, ValidationResults result)
            : this(message, result, null)
        {
        }

        public DataServiceException(string message, ValidationResults result, Exception innerException)
            : base(message, result, innerException)
        { }
        #endregion
    }
}
