/*
 * Loads the synchronization history into a list and drives an ISyncHistoryView. Initialize fetches
 * the list and shows it, ShowLog picks one entry from that same list by id, and GetConflictMessage
 * turns a log's raw conflict text into a friendly message. ResolveConflictData runs RunDCC on a
 * profile and reports the count. Initialize must run before ShowLogs or ShowLog, since both read
 * _logs.
 */
using Jallavik.Cms.Sync.Client;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncHistoryPresenter
    {
        private readonly ISyncHistoryView _view;
        private List<SyncHistoryData> _logs;

        public SyncHistoryPresenter(ISyncHistoryView view)
        {
            _view = view;
        }

        public void Initialize()
        {
            _logs = ServerInformation.GetSynchronizationHistory();
            ShowLogs();
        }

        public void ShowLogs()
        {
            _view.DisplayList(_logs);
        }

        public void ShowLog(int logId)
        {
            // Returns null when no loaded entry has this id, and that null is passed to the view
            // unchanged.
            var log = FindLog(logId);
            _view.DisplayLog(log);
        }

        public string GetConflictMessage(SyncHistoryData log)
        {
            string retVal = null;
            // Returns null for a null log or for a log with no conflict text.
            if (null != log)
            {
                string conflicts = log.SyncScopeConflict;
                if (null != conflicts)
                {
                    retVal = ServerInformation.GetFriendlyConflictsMessage(conflicts);
                }
            }

            return retVal;
        }

        public void ResolveConflictData(long profileID)
        {
            // Stays 0 when the profile is not found, so the view is still given a count, just
            // zero.
            long resolvedCount = 0;
            var profile = Profile.GetProfile(profileID);
            if (null != profile)
            {
                resolvedCount = profile.RunDCC();
            }
            _view.DisplayResolved(resolvedCount);
        }

        private SyncHistoryData FindLog(int logId)
        {
            SyncHistoryData retVal = null;

            // Linear scan that stops at the first match; with ids 3, 7, 7 and a logId of 7, the
            // entry at index 1 is returned.
            for (int i = 0; i < _logs.Count && retVal == null; i++)
            {
                if (_logs[i].LogId == logId)
                {
                    retVal = _logs[i];
                }
            }

            return retVal;
        }
    }
}
