/*
 * Plain data holder for one sync history entry: profile and user ids, change counts, start and end
 * times, scope details, a direction stored as an int, and a ConflictRowList.
 */
using Jallavik.DbSync.Core;
using System;

namespace Jallavik.Cms.Sync.Client
{
    public class SyncHistoryData
    {
        public int LogId { get; set; }
        public long ProfileId { get; set; }
        public string ProfileName { get; set; }
        public string SyncType { get; set; }
        public int TotalChanges { get; set; }
        public int AppliedChanges { get; set; }
        public int SkippedChanges { get; set; }
        public DateTime SyncDate { get; set; }
        public long UserId { get; set; }
        public DateTime SyncStartTime { get; set; }
        public DateTime SyncEndTime { get; set; }
        public int SyncScopePosition { get; set; }
        public string SyncScopeId { get; set; }
        public string SyncScopeConflict { get; set; }
        public int SyncDirection { get; set; }
        public ConflictRowList ConflictData { get; set; }

        /// <summary>
        /// Leaves every property at its default: zero for numbers, null for strings and
        /// ConflictData, and DateTime.MinValue for the dates.
        /// </summary>
        public SyncHistoryData()
        {
        }
    }
}
