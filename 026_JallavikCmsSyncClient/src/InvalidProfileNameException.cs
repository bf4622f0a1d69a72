/*
 * Exception that carries only a message, derived from ApplicationException.
 */
using System;

namespace Jallavik.Cms.Sync.Client
{
    public class InvalidProfileNameException : ApplicationException
    {
        public InvalidProfileNameException(string message)
            : base(message)
        { }
    }
}
