/*
 * Serializable exception type offering empty, message and message-plus-inner constructors, plus
 * the protected SerializationInfo constructor that lets serialization recreate it on the other
 * side.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class EntitySyncHandlerNotFoundException : Exception, ISerializable
    {
        public EntitySyncHandlerNotFoundException() { }
        public EntitySyncHandlerNotFoundException(string message) : base(message) { }
        public EntitySyncHandlerNotFoundException(string message, Exception inner) : base(message, inner) { }
        protected EntitySyncHandlerNotFoundException(SerializationInfo info, StreamingContext context): base(info, context) { }
    }
}
