/*
 * Defines the exceptions for stored actions: a general StorableActionException deriving from
 * CmsException, and two subclasses for an action that cannot be found and for failed serialization
 * or deserialization. Each subclass passes its own default message to the base whenever a
 * constructor is called without one. Callers can catch the general type or the specific one.
 */
using System;

namespace Jallavik.Cms.StorableActions.Exceptions
{
    [Serializable()]
    public class StorableActionException : Jallavik.Cms.Common.CmsException
    {
        public StorableActionException() : base() { }
        public StorableActionException(string message) : base(message) { }
        /// <summary>
        /// With only an inner exception, the message passed to the base is empty. The subclasses
        /// use their default text instead.
        /// </summary>
        public StorableActionException(Exception innerException) : base(string.Empty, innerException) { }
        public StorableActionException(string message, Exception innerException) : base(message, innerException) { }
    }

    [Serializable()]
    public class StorableActionNotFoundException : StorableActionException
    {
        /// <summary>
        /// Used by the parameterless and inner-exception-only constructors. A message passed in
        /// explicitly replaces it.
        /// </summary>
        private const string DefaultMessage = "The specified StorableAction could not be found.";
        public StorableActionNotFoundException() : base(DefaultMessage) { }
        public StorableActionNotFoundException(string message) : base(message) { }
        public StorableActionNotFoundException(Exception innerException) : base(DefaultMessage, innerException) { }
        public StorableActionNotFoundException(string message, Exception innerException) : base(message, innerException) { }
    }

    [Serializable()]
    public class StorableActionSerializationException : StorableActionException
    {
        private const string DefaultMessage = "Serialization or deserialization of the StorableAction failed.";
        public StorableActionSerializationException() : base(DefaultMessage) { }
        public StorableActionSerializationException(string message) : base(message) { }
        public StorableActionSerializationException(Exception innerException) : base(DefaultMessage, innerException) { }
        public StorableActionSerializationException(string message, Exception innerException) : base(message, innerException) { }
    }
}
