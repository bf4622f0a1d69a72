using System;
using System.Xml.Serialization;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Represents the exception thrown by FileSync engines.
    /// </summary>
    [Serializable]
    public class InvalidDatabaseSyncConfigurationException : Exception, ISerializable
    {
        /// <summary>
        /// Represents the default constructor of the InvalidDatabaseSyncConfigurationException.
        /// </summary>
        public InvalidDatabaseSyncConfigurationException()
        {
        }

        /// <summary>
        /// Represents the constructor of the InvalidDatabaseSyncConfigurationException class.
        /// </summary>
        /// <param name="message">the message that this exception's message property is to contain.</param>
        public InvalidDatabaseSyncConfigurationException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Represents the constructor of the InvalidDatabaseSyncConfigurationException class.
        /// </summary>
        /// <param name="message">the message that this exception's message property is to contain.</param>
        /// <param name="inner">the Exception instance that is the cause of this exception.</param>
        public InvalidDatabaseSyncConfigurationException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Represents the constructor of the InvalidDatabaseSyncConfigurationException class.
        /// </summary>
        /// <param name="info">The information needed by the class to serialize and deserialize itself.</param>
        /// <param name="context">The context information needed to serialize the object.</param>
        protected InvalidDatabaseSyncConfigurationException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
