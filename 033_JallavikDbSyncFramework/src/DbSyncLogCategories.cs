using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Framework
{
    /// <summary>Log categories, as named by the database sync event code.</summary>
    internal static class DbSyncLogCategories
    {
        public const string DBSYNC = WriterCategories.DbSync;
    }

    /// <summary>Log categories, as named by the scope and server index code.</summary>
    internal static class DebugCategories
    {
        public const string dbsync = WriterCategories.DbSync;
    }

    /// <summary>Log levels, as named by the data transform code.</summary>
    internal static class WriterMask
    {
        public const int Default = LogLevel.Normal;
    }
}
