namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Signifies computer security exception or violation.
    /// </summary>
    [Serializable]
    public class SecurityViolationException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SecurityViolationException"/> class.
        /// </summary>
        public SecurityViolationException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SecurityViolationException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public SecurityViolationException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SecurityViolationException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="inner">The inner.</param>
        public SecurityViolationException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SecurityViolationException"/> class.
        /// </summary>
        /// <param name="info">Serialization information, contains all the information needed to serialize or de-serialize an object.</param>
        /// <param name="context">Streaming context, describes the source  or destination of the given serialized stream.</param>
        protected SecurityViolationException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
