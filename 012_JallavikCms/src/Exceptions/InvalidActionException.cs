using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Exceptions
{
	/// <summary>
	/// The exception that is thrown when an application attempts to perform an 
	/// an action that is considered invalid. 
	/// </summary>
	[Serializable]
    public class InvalidActionException : CmsException
	{
		/// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidActionException"/> exception.
		/// </summary>
		public InvalidActionException()
            : this(string.Empty, new ValidationResults(), null)
		{
		}

		/// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidActionException"/> exception.
		/// </summary>
        public InvalidActionException(string message)
            : this(message, new ValidationResults(), null)
		{
		}

		/// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidActionException"/> exception.
		/// </summary>
        public InvalidActionException(string message, ValidationResults result)
            : this(message, result, null)
		{
		}

		/// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Exceptions.InvalidActionException"/> exception.
		/// </summary>
        public InvalidActionException(string message, ValidationResults result, Exception innerException)
            : base(message, result, innerException)
		{
		}

		/// <summary>
		/// Initializes a new instance from the supplied arguments.
		/// </summary>
		/// <param name="message">the exception message string</param>
        /// <param name="errCode">the error code</param>
        public InvalidActionException(string message, string errCode) :
			this(message)
		{
			// Only this constructor fills ErrorCode; the message-only chain leaves it null.
			m_err = errCode;
		}

		/// <summary>
		/// Null unless set here or through the property.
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
