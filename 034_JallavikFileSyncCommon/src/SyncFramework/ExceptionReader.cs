using System;

namespace Jallavik.Sync.Framework
{
    /// <summary>Reads the cause out of wrapped exceptions.</summary>
    public static class ExceptionReader
    {
        /// <summary>The innermost exception of the chain (the exception itself when it wraps none).</summary>
        public static Exception GetInnerMostError(Exception exception)
        {
            if (exception == null)
            {
                return null;
            }

            while (exception.InnerException != null)
            {
                exception = exception.InnerException;
            }

            return exception;
        }
    }
}
