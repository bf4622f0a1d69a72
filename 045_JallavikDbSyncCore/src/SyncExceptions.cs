using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core
{
    /// <summary>A table the database sync of an entity does not handle.</summary>
    [Serializable]
    public class TableNotHandledForSyncException : ApplicationException
    {
        public TableNotHandledForSyncException(string message) : base(message) { }
        protected TableNotHandledForSyncException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }

    /// <summary>A sync filter template that could not be made from its filter.</summary>
    [Serializable]
    public class SyncFilterTemplateNotCreatedException : ApplicationException
    {
        public SyncFilterTemplateNotCreatedException() { }
        protected SyncFilterTemplateNotCreatedException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }

    /// <summary>A sync command whose text came out empty.</summary>
    [Serializable]
    public class SyncCommandTextInvalidException : ApplicationException
    {
        public SyncCommandTextInvalidException(string message) : base(message) { }
        protected SyncCommandTextInvalidException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }

    /// <summary>Filter data of an entity whose parts do not match (as many ids as languages, say).</summary>
    [Serializable]
    public class DataForEntityFilterNotConsistentException : ApplicationException
    {
        public DataForEntityFilterNotConsistentException(string message) : base(message) { }
        protected DataForEntityFilterNotConsistentException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }
}
