using System;

namespace Jallavik.DbSync.Framework
{
    /// <summary>The two databases of a sync do not fit together (versions, settings, indexes, scope).</summary>
    [Serializable]
    public class DatabaseSyncValidationException : Exception
    {
        public DatabaseSyncValidationException(string message) : base(message) { }
    }

    /// <summary>The two databases record different maximum server indexes.</summary>
    [Serializable]
    public class ServerMaxIndexesDoNotMatchException : Exception
    {
        public ServerMaxIndexesDoNotMatchException(string message) : base(message) { }
    }

    /// <summary>Several exceptions were thrown during one database sync pass; the message joins them.</summary>
    [Serializable]
    public class MultipleDatabaseSyncException : Exception
    {
        public MultipleDatabaseSyncException(string message) : base(message) { }
    }
}
