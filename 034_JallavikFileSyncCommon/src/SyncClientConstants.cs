/*
 * Holds the fixed string and char values the file sync client compares against, grouped into
 * nested classes for sync direction, conflict policy, sync items, name filters and schedule
 * intervals.
 */
namespace Jallavik.FileSync.Common
{
    public class SyncClientConstants
    {
        public class SyncDirection
        {
            public const string Bidirectional = "bidirectional";
            public const string Upload = "upload";
            public const string Download = "download";
        }

        public class ConflictPolicy
        {
            public const string Destination = "destination";
            public const string Source = "source";
        }

        /// <summary>
        /// Uses the same two values as ConflictPolicy, so a stored policy string reads the same
        /// under either class.
        /// </summary>
        public class LoadBalanceConflictPolicy
        {
            public const string Destination = "destination";
            public const string Source = "source";
        }


        public class SyncItem
		{
            public const string Database = "database";
            public const string Templates = "templates";
            public const string WorkArea = "workarea";
            public const string Assets = "assets";
            public const string PrivateAssets = "privateassets";
            public const string UploadedImages = "uploadedimages";
            public const string UploadedFiles = "uploadedfiles";
        }

        public class Filters
        {
            public const string Files = "files";
            public const string Directories = "directories";
            public const string Include = "include";
            public const string Exclude = "exclude";

            /// <summary>
            /// Characters placed into the {0} slot of BlacklistPatternFormat, inside a negated
            /// character class.
            /// </summary>
            public const string FilenameBlacklist = "\\/:?<>|";
            public const string DirectoryBlacklist = "/:?*<>|\"";
            /// <summary>
            /// Format for invalid characters array. Note the $ at the end to signify the end
            /// of the string otherwise will allow to save after there is just one valid character
            /// </summary>
            public const string BlacklistPatternFormat = @"^[^{0}]+$";
            public const char FilterDelimiter = ',';
        }

        /// <summary>
        /// Each code is a distinct single character, so one stored char maps to exactly one
        /// interval.
        /// </summary>
        public class ScheduleIntervalCodes
        {
            public const char None = 'N';
            public const char OneTime = 'O';
            public const char Hourly = 'H';
            public const char Daily = 'D';
            public const char Weekly = 'W';
            public const char Monthly = 'M';
        }
    }
}
