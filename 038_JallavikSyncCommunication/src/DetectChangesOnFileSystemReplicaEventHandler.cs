/*
 * Collects change-detection events from both the classic and the extended (hash mode) file sync
 * providers into one status list supplied by the caller. Each provider-specific handler reads the
 * root path, the counts or the skip details from its own event argument type. It then passes them
 * to a shared method that builds one status entry stamped with this host's name. Errors while
 * building or adding an entry are written to the console and rethrown to the provider that raised
 * the event.
 */
using System;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization.Files;
namespace Jallavik.Sync.Communication
{
    [Serializable]
    internal class DetectChangesOnFileSystemReplicaEventHandler
    {
        /// <summary>
        /// Owned by the caller, which saves it after detection; this class only appends to it.
        /// </summary>
        FileSyncStatusInfoList _detectingChangeList;
        internal DetectChangesOnFileSystemReplicaEventHandler(FileSyncStatusInfoList list)
        {
            _detectingChangeList = list;
        }
        internal void OnClassicSkippedFileDetect(object sender, SkippedFileDetectEventArgs args)
        {
            // The skip reason enum is turned into text, so both provider flavours share one
            // string-based path.
            OnSkippedFileDetect(args.FilePath, args.SkipReason.ToString());
        }
        internal void OnHashModeSkippedFileDetect(object sender, Microsoft.Synchronization.Files.Extended.SkippedFileDetectEventArgs args)
        {
            OnSkippedFileDetect(args.FilePath, args.SkipReason.ToString());
        }
        internal void OnSkippedFileDetect(string filePath, string skipReason)
        {
            try
            {
                var info = new FileSyncStatusInfo()
                {
                    ChangeData = "File path skipped " + filePath,
                    ChangeType = "Skip Reason" + skipReason,
                    EWSServerName = Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName(),
                };
                _detectingChangeList.Add(info);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
        }

        internal void OnClassicDetectedChanges(object sender, DetectedChangesEventArgs args)
        {
            // Sender must be the classic provider to read its root path; any other sender type
            // throws InvalidCastException.
            FileSyncProvider provider = (FileSyncProvider)sender;
            string rootDirectoryPath = provider.RootDirectoryPath;
            long totalDirectoriesFound = args.TotalDirectoriesFound;
            long totalFilesFound = args.TotalFilesFound;

            OnDetectedChanges(rootDirectoryPath, totalDirectoriesFound, totalFilesFound);
        }

        internal void OnHashModeDetectedChanges(object sender, Microsoft.Synchronization.Files.Extended.DetectedChangesEventArgs args)
        {
            // Same as the classic handler, but the cast is to the extended provider type used in
            // hash mode.
            Microsoft.Synchronization.Files.Extended.FileSyncProvider provider = (Microsoft.Synchronization.Files.Extended.FileSyncProvider)sender;
            string rootDirectoryPath = provider.RootDirectoryPath;
            long totalDirectoriesFound = args.TotalDirectoriesFound;
            long totalFilesFound = args.TotalFilesFound;

            OnDetectedChanges(rootDirectoryPath, totalDirectoriesFound, totalFilesFound);
        }

        internal void OnDetectedChanges(string rootDirectoryPath, long totalDirectoriesFound, long totalFilesFound)
        {
            try
            {
                var info = new FileSyncStatusInfo()
                {
                    ChangeData = "Total directories scanned for path " + rootDirectoryPath + " " + totalDirectoriesFound.ToString() + "Total files scanned " + totalFilesFound.ToString(),
                    ChangeType = " Total scanned = " + (totalDirectoriesFound + totalFilesFound).ToString(),
                    EWSServerName = Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName(),
                };
                _detectingChangeList.Add(info);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }

        }
    }
}
