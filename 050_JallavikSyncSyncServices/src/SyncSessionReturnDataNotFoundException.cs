namespace Jallavik.Sync.SyncServices
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Exception for when the session data is not found.
    /// </summary>
    [Serializable]
    public class SyncSessionReturnDataNotFoundException : Exception, ISerializable
    {
        /// <summary>
        /// Exception for when the session data is not found.
        /// </summary>
        public SyncSessionReturnDataNotFoundException()
        {

        }

        /// <summary>
        /// Exception for when the session data is not found.
        /// </summary>
        /// <param name="message">Message of the exception</param>
        public SyncSessionReturnDataNotFoundException(string message)
            : base(message)
        {

        }

        /// <summary>
        /// Exception for when the session data is not found.
        /// </summary>
        /// <param name="message">Message of the exception</param>
        /// <param name="inner">inner exception</param>
        public SyncSessionReturnDataNotFoundException(string message, Exception inner)
            : base(message, inner)
        {

        }

        /// <summary>
        /// Serialization function.
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">streaming context</param>
        protected SyncSessionReturnDataNotFoundException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {

        }
    }
}
