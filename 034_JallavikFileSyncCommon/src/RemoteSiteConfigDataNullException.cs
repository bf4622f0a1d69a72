using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Represents the exception thrown by FileSync.
    /// </summary>
    [Serializable]
    public class RemoteSiteConfigDataNullException : Exception, ISerializable
    {
        /// <summary>
        /// Represents the default constructor of the RemoteSiteConfigDataNullException.
        /// </summary>
        public RemoteSiteConfigDataNullException()
        {
        }

        /// <summary>
        /// Represents the constructor of the RemoteSiteConfigDataNullException class.
        /// </summary>
        /// <param name="message">the message that this exception's message property is to contain.</param>
        public RemoteSiteConfigDataNullException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Represents the constructor of the RemoteSiteConfigDataNullException class.
        /// </summary>
        /// <param name="message">the message that this exception's message property is to contain.</param>
        /// <param name="inner">the Exception instance that is the cause of this exception.</param>
        public RemoteSiteConfigDataNullException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Represents the constructor of the RemoteSiteConfigDataNullException class.
        /// </summary>
        /// <param name="info">The information needed by the class to serialize and deserialize itself.</param>
        /// <param name="context">The context information needed to serialize the object.</param>
        protected RemoteSiteConfigDataNullException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
