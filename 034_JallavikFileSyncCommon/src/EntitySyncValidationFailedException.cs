/*
 * Serializable exception type with the standard constructor set; the protected SerializationInfo
 * overload passes the stored data to Exception so a deserialized instance keeps its message and
 * inner exception.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class EntitySyncValidationFailedException : Exception, ISerializable
    {
        public EntitySyncValidationFailedException() { }
        public EntitySyncValidationFailedException(string message) : base(message) { }
        public EntitySyncValidationFailedException(string message, Exception inner) : base(message, inner) { }
        protected EntitySyncValidationFailedException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }
}
