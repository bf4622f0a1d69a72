/*
 * Carries a message and an inner exception as a data contract rather than as an Exception
 * subclass; only the two properties marked DataMember are serialized, while the public fields
 * behind them are not.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    public class FileSyncFaultException
    {
        public string message;
        public Exception innerException;

        public FileSyncFaultException(string message, Exception innerException)
        {
            this.message = message;
            this.innerException = innerException;
        }

        [DataMember]
        public string Message
        {
            get { return this.message; }
            set { this.message = value; }
        }
        [DataMember]
        public Exception InnerException
        {
            get { return this.innerException; }
            set { this.innerException = value; }
        }

    }
    
}
