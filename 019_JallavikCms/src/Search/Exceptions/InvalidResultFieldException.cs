/*
 * Search exception for invalid result fields. Its four constructors forward a message and an
 * optional inner exception to SearchException, using string.Empty when no message is given.
 */
using System;

namespace Jallavik.Cms.Search.Exceptions
{
    [Serializable]
    public class InvalidResultFieldException : SearchException
    {
        public InvalidResultFieldException()
            : base(string.Empty)
        {
        }

        public InvalidResultFieldException(String message)
            : base(message)
        {
        }

        public InvalidResultFieldException(Exception innerException)
            : base(string.Empty, innerException)
        {
        }

        public InvalidResultFieldException(String message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
