namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Represents certificate specific exception.
    /// </summary>
    [Serializable]
    public class CertificateNotFoundException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CertificateNotFoundException"/> class.
        /// </summary>
        public CertificateNotFoundException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CertificateNotFoundException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public CertificateNotFoundException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CertificateNotFoundException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="inner">The inner.</param>
        public CertificateNotFoundException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CertificateNotFoundException"/> class.
        /// </summary>
        /// <param name="info">Serialization information, contains all the information needed to serialize or de-serialize an object.</param>
        /// <param name="context">Streaming context, describes the source  or destination of the given serialized stream.</param>
        protected CertificateNotFoundException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
