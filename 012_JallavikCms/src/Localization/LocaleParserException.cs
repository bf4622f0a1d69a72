/*
 * Exception for locale parsing errors that carries a message, a ValidationResults set and
 * optionally an error code string. Every constructor funnels into the three-argument form that
 * hands the message, results and inner exception to CmsException.
 */
using System;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Localization
{
    public class LocaleParserException : CmsException
    {
        /// <summary>
        /// An empty ValidationResults is passed rather than null, so the results object is never
        /// null from these constructors.
        /// </summary>
        public LocaleParserException()
            : this(String.Empty, new ValidationResults(), null)
        {
        }
        public LocaleParserException(String message)
            : this(message, new ValidationResults(), null)
        {
        }
        public LocaleParserException(String message, ValidationResults result)
            : this(message, result, null)
        {
        }
        public LocaleParserException(String message, ValidationResults result, Exception innerException)
            : base(message, result, innerException)
        {
        }
        /// <summary>
        /// The code is stored after the message-only chain runs, so the results are empty; other
        /// constructors leave ErrorCode null.
        /// </summary>
        public LocaleParserException(String message, String errCode)
            : this(message)
        {
            _err = errCode;
        }

        string _err;

        public String ErrorCode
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
    }
}
