/*
 * Serializable exception type with the three usual constructors plus the protected
 * SerializationInfo constructor, so an instance can be serialized and rebuilt with its message and
 * inner exception.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class AnotherESyncAlreadyInProgressException : Exception, ISerializable
    {
        public AnotherESyncAlreadyInProgressException() { }
        public AnotherESyncAlreadyInProgressException(string message) : base(message) { }
        public AnotherESyncAlreadyInProgressException(string message, Exception inner) : base(message, inner) { }
        protected AnotherESyncAlreadyInProgressException(SerializationInfo info, StreamingContext context): base(info, context) { }
    }
}
