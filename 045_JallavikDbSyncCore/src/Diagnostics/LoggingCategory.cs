using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Diagnostics
{
    /// <summary>Log categories, as named by the database sync code.</summary>
    public static class LoggingCategory
    {
        public const string DbSync = WriterCategories.DbSync;
    }
}
