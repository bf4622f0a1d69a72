namespace Jallavik.Sync.SyncServices
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Exception for when the server sync is in progress.
    /// </summary>
    [Serializable]
    public class ServerSyncAlreadyInProgressException : Exception, ISerializable
    {
        /// <summary>
        /// Exception for when the server sync is in progress.
        /// </summary>
        public ServerSyncAlreadyInProgressException()
        {

        }

        /// <summary>
        /// Exception for when the server sync is in progress.
        /// </summary>
        /// <param name="message">Message of the exception</param>
        public ServerSyncAlreadyInProgressException(string message)
            : base(message)
        {

        }

        /// <summary>
        /// Exception for when the server sync is in progress.
        /// </summary>
        /// <param name="message">Message of the exception</param>
        /// <param name="inner">inner exception</param>
        public ServerSyncAlreadyInProgressException(string message, Exception inner)
            : base(message, inner)
        {

        }

        /// <summary>
        /// Serialization function.
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">streaming context</param>
        protected ServerSyncAlreadyInProgressException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {

        }
    }
}
