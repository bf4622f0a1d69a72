namespace Jallavik.Cms
{
    using System;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// Class for InvalidPermissionException
    /// </summary>
    [Serializable]
    public class InvalidPermissionException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the InvalidPermissionException class.
        /// This is the default constructor.
        /// </summary>
        public InvalidPermissionException() : this(string.Empty, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the InvalidPermissionException class.
        /// </summary>
        /// <param name="message">The exception message to be associated with this InvalidPermissionException object.</param>
        public InvalidPermissionException(string message) : this(message, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the InvalidPermissionException class.
        /// </summary>
        /// <param name="message">The exception message to be associated with this InvalidPermissionException object.</param>
        /// <param name="innerException">The exception to be associated with this InvalidPermissionException object.</param>
        public InvalidPermissionException(string message, Exception innerException) : base(message, innerException)
        {
        }

        /// <summary>
        /// Initializes a new instance of the InvalidPermissionException class.
        /// </summary>
        /// <param name="info">The SerializationInfo to be associated with this InvalidPermissionException object.</param>
        /// <param name="context">The StreamingContext to be associated with this InvalidPermissionException object.</param>
        public InvalidPermissionException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        /// <summary>
        /// Sets the SerializationInfo with information about the exception.
        /// </summary>
        /// <param name="info">The SerializationInfo that holds the serialized object data.</param>
        /// <param name="context">The StreamingContext that contains contextual information.</param>
        [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
    }
}
