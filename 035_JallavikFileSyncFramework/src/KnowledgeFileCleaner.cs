/*
 * Shrinks large sync metadata store files by purging deleted-item records, at most once per 24
 * hours per path within the process. For each path it checks a static table of last-clean times,
 * then whether the file exists, then whether it is at least 100 MB. If all checks pass, it opens
 * the SQL metadata store and runs the deleted-item cleanup inside a transaction. Only a committed
 * cleanup updates the table. Exceptions are caught per file, so one failing store does not stop
 * the remaining paths. An outer catch logs anything thrown outside the per-file block.
 */
using System;
using System.IO;
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization.MetadataStorage.Extended;

namespace Jallavik.FileSync.Framework
{
    public static class KnowledgeFileCleaner
    {
        /// <summary>
        /// Keys are lower-cased paths, so "C:\A.dat" and "c:\a.dat" share one entry. Values are the
        /// UTC times of the last committed cleanup. The table is static and lives for the whole
        /// process.
        /// </summary>
        private static Dictionary<string, DateTime> _knowledgeFileCleanTimeLookUp = new Dictionary<string, DateTime>();

        // ensuring the individual files do not perform the cleanup task at the same time.
        private static object _knowledgeFileCleanTimeLookUpSyncLock = new object();

        /// <summary>
        /// A null list makes the foreach throw a NullReferenceException, which the outer catch
        /// logs. Duplicate paths in one list are handled in order: the first successful cleanup
        /// records a time, so the later duplicates are skipped.
        /// </summary>
        public static void CleanMetadataFiles(List<string> knowledgeFiles)
        {
            if (LogLevel.Allowed(LogLevel.Diagnostic)) DebugWriter.MarkMethodEntry(DebugCategory.FileSync, knowledgeFiles);

            try
            {
                foreach (string file in knowledgeFiles)
                {
                    DebugWriter.WriteLine(
                        DebugCategory.FileSync,
                        "Processing file: " + file);

                    lock (_knowledgeFileCleanTimeLookUpSyncLock)
                    {
                        // The lock is held only for this lookup. Example: a file cleaned at 10:00
                        // UTC and seen again at 20:00 gives 10 hours, which is below 24, so it is
                        // skipped. At 10:00 the next day it gives exactly 24, which is not below
                        // 24, so it is processed again.
                        if (_knowledgeFileCleanTimeLookUp.ContainsKey(file.ToLower()))
                        {
                            // dont clean again within 24 hours
                            if ((DateTime.UtcNow - _knowledgeFileCleanTimeLookUp[file.ToLower()]).TotalHours < 24)
                            {
                                DebugWriter.WriteLine(
                                    DebugCategory.FileSync,
                                    "Skipping Cleanup as file already cleaned within the last 24 hours.",
                                    LogLevel.Diagnostic);
                                continue;
                            }
                        }
                    }

                    if (!File.Exists(file))
                    {
                        DebugWriter.WriteLine(
                            DebugCategory.FileSync,
                            "Skipping Cleanup as file does not exist.");
                        continue;
                    }


                    FileInfo fileInfo = new FileInfo(file);
                    // The threshold is 1024*1024*100 = 104,857,600 bytes. The logged MB value uses
                    // integer division, so a 150,000,000-byte file logs as 143 MB.
                    if (fileInfo.Length < (1024 * 1024 * 100))
                    {
                        DebugWriter.WriteLine(
                            DebugCategory.FileSync,
                            string.Format("Skipping as file size {0} MB is less than 100 MB.", fileInfo.Length / (1024 * 1024)),
                            LogLevel.Diagnostic);
                        continue;

                    }
                    DebugWriter.WriteLine(
                        DebugCategory.FileSync,
                        string.Format("Processing file: {0}, size: {1} MB", file, fileInfo.Length / (1024 * 1024)));

                    try
                    {
                        using (SqlMetadataStore metadataStore = SqlMetadataStore.OpenStore(file))
                        {
                            ReplicaMetadata replicaMetadata = metadataStore.GetSingleReplicaMetadata();
                            DebugWriter.WriteLine(
                                DebugCategory.FileSync,
                                "Executed: metadataStore.GetSingleReplicaMetadata()");

                            uint totalItemCounter, deletedItemCounter;
                            // The counts taken before cleanup are logged so they can be compared
                            // with the counts taken after it.
                            replicaMetadata.GetItemCount(out totalItemCounter, out deletedItemCounter);

                            DebugWriter.WriteLine(
                                DebugCategory.FileSync,
                                string.Format("Before Cleanup: TotalItems={0}, DeletedItems={1}", totalItemCounter, deletedItemCounter));

                            try
                            {
                                // The cleanup runs inside a transaction so that a failure can be
                                // rolled back instead of leaving a partial purge.
                                metadataStore.BeginTransaction();

                                replicaMetadata.CleanupDeletedItems(new TimeSpan(24, 0, 0));
                                metadataStore.CommitTransaction();
                                DebugWriter.WriteLine(
                                    DebugCategory.FileSync,
                                    "Cleaned up all deleted items older than the last successful cleanup time, if 24 hours have passed since the last successful cleanup time.");

                                // The time is recorded only after the commit succeeds, so a
                                // cleanup that fails is tried again on the next call instead of
                                // waiting 24 hours.
                                lock (_knowledgeFileCleanTimeLookUpSyncLock)
                                {
                                    if (_knowledgeFileCleanTimeLookUp.ContainsKey(file.ToLower()))
                                    {
                                        _knowledgeFileCleanTimeLookUp[file.ToLower()] = DateTime.UtcNow;
                                    }
                                    else
                                    {
                                        _knowledgeFileCleanTimeLookUp.Add(file.ToLower(), DateTime.UtcNow);
                                    }
                                }
                            }
                            catch (Exception e)
                            {
                                ConsoleWriter.WriteLine(e);
                                // If the rollback itself throws, the per-file catch below logs
                                // that exception, and the after-cleanup logging for this file is
                                // skipped.
                                metadataStore.RollbackTransaction();
                            }

                            replicaMetadata.GetItemCount(out totalItemCounter, out deletedItemCounter);
                            DebugWriter.WriteLine(
                                DebugCategory.FileSync,
                                string.Format("After Cleanup: TotalItems={0}, DeletedItems={1}", totalItemCounter, deletedItemCounter));

                            // FileInfo caches the length it read earlier. Without Refresh, the log
                            // would show the size from before the cleanup.
                            fileInfo.Refresh();
                            DebugWriter.WriteLine(
                                DebugCategory.FileSync,
                                string.Format("Processed file: {0}, size: {1} MB", file, fileInfo.Length / (1024 * 1024)));
                        }
                    }
                    catch (Exception e)
                    {
                        // This catch covers failures to open the store, read counts or refresh the
                        // file, and it logs them so the loop moves on to the next path.
                        ConsoleWriter.WriteLine(e);
                    }

                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
            finally
            {
                // Runs even when an exception was caught, so every logged method entry is matched
                // by a completion mark.
                if (LogLevel.Allowed(LogLevel.Diagnostic)) DebugWriter.MarkMethodCompletion(DebugCategory.FileSync, knowledgeFiles);
            }
        }
    }
}
