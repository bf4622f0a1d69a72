namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Defines internal file sync exception thrown by eksyncservice
    /// </summary>
    [Serializable]
    public class InternalFileSyncException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InternalFileSyncException"/> class.
        /// </summary>
        public InternalFileSyncException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InternalFileSyncException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public InternalFileSyncException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InternalFileSyncException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="inner">The inner.</param>
        public InternalFileSyncException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InternalFileSyncException"/> class.
        /// </summary>
        /// <param name="info">Serialization information, contains all the information needed to serialize or de-serialize an object.</param>
        /// <param name="context">Streaming context, describes the source  or destination of the given serialized stream.</param>
        protected InternalFileSyncException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
