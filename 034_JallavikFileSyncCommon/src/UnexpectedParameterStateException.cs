using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// This exception is thrown whenever there is an unexpected state.
    /// The message indicates what is the exception.
    /// </summary>
    [Serializable]
    public class UnexpectedParameterStateException : Exception, ISerializable
    {
        /// <summary>
        /// Constructor for UnexpectedParameterStateException
        /// </summary>
        public UnexpectedParameterStateException() { }
        /// <summary>
        /// Constructor for UnexpectedParameterStateException
        /// </summary>
        /// <param name="message">Message describes the exception thrown</param>
        public UnexpectedParameterStateException(string message) : base(message) { }
        /// <summary>
        /// Constructor for UnexpectedParameterStateException
        /// </summary>
        /// <param name="message">Message describes the exception thrown</param>
        /// <param name="inner">Exception which generated the current exception</param>
        public UnexpectedParameterStateException(string message, Exception inner) : base(message, inner) { }
        /// <summary>
        /// Represents the constructor of the UnexpectedParameterStateException class.
        /// </summary>
        /// <param name="info">The information needed by the class to serialize and deserialize itself.</param>
        /// <param name="context">The context information needed to serialize the object.</param>
        protected UnexpectedParameterStateException(
            SerializationInfo info,
            StreamingContext context)
            : base(info, context) { }
    }
}
