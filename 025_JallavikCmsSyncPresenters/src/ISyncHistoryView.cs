/*
 * Callbacks a history presenter uses to show the log list, a single log, or a count of resolved
 * conflicts.
 */
using Jallavik.Cms.Sync.Client;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncHistoryView
    {
        void DisplayList(List<SyncHistoryData> logs);

        void DisplayLog(SyncHistoryData log);

        void DisplayResolved(long resultCount);
    }
}
