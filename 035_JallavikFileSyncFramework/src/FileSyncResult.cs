/*
 * Collects the outcome of file sync runs: skipped changes plus local and remote session
 * statistics, with classic and hash-mode (Extended) statistics kept in separate lists. Each Update
 * overload appends one controller's results to the matching lists. The static GetAll methods
 * flatten a list of results into one list, skipping any instance whose list is null. The class
 * carries DataContract and Serializable attributes so instances can be serialized.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;
using SyncSessionStatistics = Microsoft.Synchronization.SyncSessionStatistics;

namespace Jallavik.FileSync.Framework
{
    [DataContract()]
    [Serializable]
    public class FileSyncResult
    {
        /// <summary>
        /// Creates all five lists empty so that Update can append with AddRange without checking
        /// for null first.
        /// </summary>
        public FileSyncResult()
        {
            SkippedChangeList = new FileSyncStatusInfoList();
            ClassicLocalSessionStatistics = new List<SyncSessionStatistics>();
            ClassicRemoteSessionStatistics = new List<SyncSessionStatistics>();
            HashModeLocalSessionStatistics = new List<Microsoft.Synchronization.Extended.SyncSessionStatistics>();
            HashModeRemoteSessionStatistics = new List<Microsoft.Synchronization.Extended.SyncSessionStatistics>();
        }

        [DataMember()]
        public FileSyncStatusInfoList SkippedChangeList { get; set; }

        [DataMember()]
        public List<SyncSessionStatistics> ClassicLocalSessionStatistics { get; set; }

        [DataMember()]
        public List<Microsoft.Synchronization.Extended.SyncSessionStatistics> HashModeLocalSessionStatistics { get; set; }

        [DataMember()]
        public List<SyncSessionStatistics> ClassicRemoteSessionStatistics { get; set; }

        [DataMember()]
        public List<Microsoft.Synchronization.Extended.SyncSessionStatistics> HashModeRemoteSessionStatistics { get; set; }

        /// <summary>
        /// Appends rather than replaces, so calling this twice with the same controller duplicates
        /// its entries. Only the classic statistics lists change; the hash-mode lists are left as
        /// they are.
        /// </summary>
        public void Update(ClassicInitiatingServerFileSyncController controller)
        {
            SkippedChangeList.AddRange(controller.SkippedChangeList);
            ClassicLocalSessionStatistics.AddRange(controller.LocalSessionStatistics);
            ClassicRemoteSessionStatistics.AddRange(controller.RemoteSessionStatistics);
        }

        /// <summary>
        /// Appends the hash-mode controller's skipped changes and statistics; the classic
        /// statistics lists are left as they are.
        /// </summary>
        public void Update(HashModeInitiatingServerFileSyncController controller)
        {
            SkippedChangeList.AddRange(controller.SkippedChangeList);
            HashModeLocalSessionStatistics.AddRange(controller.LocalSessionStatistics);
            HashModeRemoteSessionStatistics.AddRange(controller.RemoteSessionStatistics);
        }

        /// <summary>
        /// Returns an empty list for a null or empty input. Entries keep the order of instances and
        /// of each instance's list; for example, results with 2 and 3 skipped changes give 5
        /// entries, the first instance's 2 coming first.
        /// </summary>
        public static FileSyncStatusInfoList GetAllSkippedChanges(List<FileSyncResult> instances)
        {
            FileSyncStatusInfoList list = new FileSyncStatusInfoList();

            if (instances != null && instances.Count > 0)
            {
                for (int i = 0; i < instances.Count; i++)
                {
                    if (instances[i].SkippedChangeList != null)
                    {
                        list.AddRange(instances[i].SkippedChangeList);
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Unlike GetAllSkippedChanges, this does not check instances for null, so a null list
        /// throws at instances.Count; an empty list returns an empty result. A null element also
        /// throws when its property is read.
        /// </summary>
        public static List<SyncSessionStatistics> GetAllClassicLocalSessionStats(List<FileSyncResult> instances)
        {
            List<SyncSessionStatistics> list = new List<SyncSessionStatistics>();

            for (int i = 0; i < instances.Count; i++)
            {
                if (instances[i].ClassicLocalSessionStatistics != null)
                {
                    list.AddRange(instances[i].ClassicLocalSessionStatistics);
                }
            }

            return list;
        }

        /// <summary>
        /// Same flattening for hash-mode local statistics, with the same null behaviour as the
        /// classic version.
        /// </summary>
        public static List<Microsoft.Synchronization.Extended.SyncSessionStatistics> GetAllHashModeLocalSessionStats(List<FileSyncResult> instances)
        {
            List<Microsoft.Synchronization.Extended.SyncSessionStatistics> list = new List<Microsoft.Synchronization.Extended.SyncSessionStatistics>();

            for (int i = 0; i < instances.Count; i++)
            {
                if (instances[i].HashModeLocalSessionStatistics != null)
                {
                    list.AddRange(instances[i].HashModeLocalSessionStatistics);
                }
            }

            return list;
        }

        /// <summary>
        /// Flattens classic remote statistics in instance order; instances whose list is null are
        /// skipped.
        /// </summary>
        public static List<SyncSessionStatistics> GetAllClassicRemoteSessionStats(List<FileSyncResult> instances)
        {
            List<SyncSessionStatistics> list = new List<SyncSessionStatistics>();

            for (int i = 0; i < instances.Count; i++)
            {
                if (instances[i].ClassicRemoteSessionStatistics != null)
                {
                    list.AddRange(instances[i].ClassicRemoteSessionStatistics);
                }
            }

            return list;
        }

        /// <summary>
        /// Flattens hash-mode remote statistics in instance order, skipping instances whose list is
        /// null.
        /// </summary>
        public static List<Microsoft.Synchronization.Extended.SyncSessionStatistics> GetAllHashModeRemoteSessionStats(List<FileSyncResult> instances)
        {
            List<Microsoft.Synchronization.Extended.SyncSessionStatistics> list = new List<Microsoft.Synchronization.Extended.SyncSessionStatistics>();

            for (int i = 0; i < instances.Count; i++)
            {
                if (instances[i].HashModeRemoteSessionStatistics != null)
                {
                    list.AddRange(instances[i].HashModeRemoteSessionStatistics);
                }
            }

            return list;
        }
    }
}
