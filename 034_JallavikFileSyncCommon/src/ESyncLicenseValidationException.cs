using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Represents the license error thrown by FileSync.
    /// </summary>
    [Serializable]
    public class ESyncLicenseValidationException : Exception, ISerializable
    {
        /// <summary>
        /// Represents the default constructor of the ESyncLicenseValidationException.
        /// </summary>
        public ESyncLicenseValidationException()
        {
        }

        /// <summary>
        /// Represents the constructor of the ESyncLicenseValidationException class.
        /// </summary>
        /// <param name="message">the message that this exception's message property is to contain.</param>
        public ESyncLicenseValidationException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Represents the constructor of the ESyncLicenseValidationException class.
        /// </summary>
        /// <param name="message">the message that this exception's message property is to contain.</param>
        /// <param name="inner">the Exception instance that is the cause of this exception.</param>
        public ESyncLicenseValidationException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Represents the constructor of the ESyncLicenseValidationException class.
        /// </summary>
        /// <param name="info">The information needed by the class to serialize and deserialize itself.</param>
        /// <param name="context">The context information needed to serialize the object.</param>
        protected ESyncLicenseValidationException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
