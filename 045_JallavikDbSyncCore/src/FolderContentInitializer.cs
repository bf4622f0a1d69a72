using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// Kept only for the attribute marker. The method body is empty and does nothing when called.
    /// </summary>
    [ImplementedFor("8.6+_Packages_ForJalvavia")]
    static class FolderContentInitializer
    {

        /// <summary>
        /// This method includes the list of tables which needs to be included in Content & Folder Sync.
        /// </summary>
        [System.Obsolete("Not used anymore.", false)]
        internal static void IncludeSharedContentSyncDependentTables<T>(BaseSyncEntityQueryBuilder<T> entityBuilder) where T : class, IQueryBuilder
        {
        }
    }
}
