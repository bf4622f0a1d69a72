/*
 * Defines the lower-case category names that log writes are tagged with, plus Join, which combines
 * several into one pipe-separated category string. Many constants are aliases whose values come
 * from another constant, so different spellings produce identical category text.
 */
using System.Text;

namespace Jallavik.FileSync.Common
{
    public static class WriterCategories
    {
        // Misc
        public const string ServerInfo = "serverinfo";
        public const string SyncStatus = "syncstatus";
        public const string LoadBalancer = "loadbalance";
        public const string ESync = "esync";
        public const string Information = "info";
        public const string Error = "error";
        public const string Warning = "warning";
        public const string Startup = "startup";
        public const string FileSync = "filesync";
        public const string RemoteFileSync = "remfilesync";
        /// <summary>
        /// Aliases resolve to the same string at compile time, so FILESYNC, FileSync and
        /// JallavikSync all log as "filesync".
        /// </summary>
        public const string FILESYNC = FileSync;
        public const string REMFILESYNC = RemoteFileSync;
        public const string ESYNC = ESync;
        public const string WARNING = Warning;
        public const string esync = ESync;
        public const string warning = Warning;
        public const string loadbalance = LoadBalancer;
        public const string LoadBalance = LoadBalancer;
        public const string LOAD_BALANCING = LoadBalancer;
        /// <summary>
        /// Const fields may refer to constants declared later in the class, so this is "contentdp".
        /// </summary>
        public const string Content = ContentDependency;
        public const string JallavikSync = FileSync;
        public const string RemoteFileSyncClient = "remfilesyncclient";
        public const string DbSync = "dbsync";
        public const string ContentDependency = "contentdp";
        public const string Database = "database";
        public const string Backup = "backup";
        public const string Schedule = "schedule";
        public const string CEIP = "ceip";
        public const string Config = "config";
        public const string FileTransfer = "filetransfer";
        public const string Security = "security";
        public const string Dynamic = "dynamic";
        public const string GoLive = "golive";
        public const string PackageSync = "pkgsync";
        public const string Timer = "timer";
        public const string Demarcation = "demarc";
        public const string Queuing = "queuing";
        public const string Strategies = "strategies";
        public const string ESyncSearchStrategy = "esyncsearchstrategy";
        public const string Parallelization = "parallel";

        #region Helper methods

        /// <summary>
        /// Joins provided categories with a "|" value. Useful for specifying multiple log masks at once, or for creating category strings programmatically.
        /// Lowercases each category.
        /// </summary>
        public static string Join(params string[] categories)
        {
            // Null or empty input gives an empty string rather than throwing; a null element
            // inside the array does throw, at ToLower.
            if (categories == null || categories.Length == 0)
            {
                return "";
            }

            var categoryString = new StringBuilder();

            // Each category is lower-cased with the current culture and joined by "|":
            // Join("ESync", "Error") gives "esync|error".
            for (int ixCategory = 0; ixCategory < categories.Length; ixCategory++)
            {
                if (ixCategory == 0)
                {
                    // The first entry gets no leading separator, so a single category comes back
                    // unchanged apart from case.
                    categoryString.Append(categories[ixCategory].ToLower());
                }
                else
                {
                    categoryString.Append("|" + categories[ixCategory].ToLower());
                }
            }

            return categoryString.ToString();
        }


        #endregion
    }
}
