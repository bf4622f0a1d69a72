/*
 * Keeps two lock-guarded lists of the hash codes and file attributes that the site watchers have
 * already applied, so each is applied at most once until a removal by file name clears it. The
 * watcher handlers call AlreadySetOnce before applying and the Note methods after, and
 * TempFileState removal events drive the Remove methods.
 */
using System.Collections.Generic;
using Jallavik.FileSync.Common;

/*
    Summary:
        This classes acts as shared state for site file watchers.
*/
namespace Jallavik.WindowsServices.Core
{
    internal static class SiteFileWatcherManagerState
    {
        /// <summary>
        /// Membership uses List.Contains, so a record counts as used by its Equals, while removals
        /// match by FullFileName ignoring case.
        /// </summary>
        private static List<FileHashCode> _alreadyUsedHashCodes = new List<FileHashCode>();
        /// <summary>
        /// Each list has its own lock, so hash calls and attribute calls do not block each other.
        /// </summary>
        private static object _alreadyUsedHashCodesSyncLock = new object();
        private static List<SyncedFileAttributes> _alreadyUsedFileAttributes = new List<SyncedFileAttributes>();
        private static object _alreadyUsedFileAttributesSyncLock = new object();

        internal static bool AlreadySetOnce(FileHashCode hashCode)
        {
            lock (_alreadyUsedHashCodesSyncLock)
            {
                if (_alreadyUsedHashCodes.Contains(hashCode)) return true;
                return false;
            }
        }
        internal static bool AlreadySetOnce(SyncedFileAttributes fileAttribute)
        {
            lock (_alreadyUsedFileAttributesSyncLock)
            {
                if (_alreadyUsedFileAttributes.Contains(fileAttribute)) return true;
                return false;
            }
        }
        internal static void NoteHashUsage(FileHashCode hashCode)
        {
            lock (_alreadyUsedHashCodesSyncLock)
            {
                // Adds with no duplicate check; RemoveAll later drops every copy for a matching
                // name.
                _alreadyUsedHashCodes.Add(hashCode);
            }
        }
        internal static void NoteAttributeUsage(SyncedFileAttributes fileAttribute)
        {
            lock (_alreadyUsedFileAttributesSyncLock)
            {
                _alreadyUsedFileAttributes.Add(fileAttribute);
            }
        }
        internal static void RemoveMatchingFileAttributes(string fullFileName)
        {
            lock (_alreadyUsedFileAttributesSyncLock)
            {
                if (_alreadyUsedFileAttributes.Count == 0) return;
                // The empty check skips the scan; string.Compare with true ignores case, so a path
                // that differs only in case still matches.
                _alreadyUsedFileAttributes.RemoveAll(p => string.Compare(p.FullFileName, fullFileName, true) == 0);
            }
        }
        internal static void RemoveMatchingHashCodes(string fullFileName)
        {
            lock (_alreadyUsedHashCodesSyncLock)
            {
                if (_alreadyUsedHashCodes.Count == 0) return;
                _alreadyUsedHashCodes.RemoveAll(p => string.Compare(p.FullFileName, fullFileName, true) == 0);
            }
        }
    }
}
