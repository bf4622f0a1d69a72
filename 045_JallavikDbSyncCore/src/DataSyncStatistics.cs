using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Microsoft.Synchronization.Data;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// What the sync of one scope did: the row versions each database was at, the counts of
    /// changes uploaded and downloaded, and for a preview the changes each side would send.
    /// </summary>
    [Serializable]
    public class DataSyncStatistics
    {
        public DataSyncStatistics(string scopeName, long localMinActiveRowVersion, long remoteMinActiveRowVersion)
        {
            this.ScopeName = scopeName;
            this.LocalMinActiveRowVersion = localMinActiveRowVersion;
            this.RemoteMinActiveRowVersion = remoteMinActiveRowVersion;
        }

        public DataSyncStatistics(string scopeName, long localMinActiveRowVersion, long remoteMinActiveRowVersion,
            int uploadChangesApplied, int uploadChangesFailed, int uploadChangesTotal,
            int downloadChangesApplied, int downloadChangesFailed, int downloadChangesTotal)
            : this(scopeName, localMinActiveRowVersion, remoteMinActiveRowVersion)
        {
            this.UploadChangesApplied = uploadChangesApplied;
            this.UploadChangesFailed = uploadChangesFailed;
            this.UploadChangesTotal = uploadChangesTotal;
            this.DownloadChangesApplied = downloadChangesApplied;
            this.DownloadChangesFailed = downloadChangesFailed;
            this.DownloadChangesTotal = downloadChangesTotal;
        }

        /// <summary>A preview: the changes the local side would send, then the ones the remote side would send.</summary>
        public DataSyncStatistics(string scopeName, long localMinActiveRowVersion, long remoteMinActiveRowVersion,
            DataSet localChanges, DataSet remoteChanges,
            int uploadChangesApplied, int uploadChangesFailed, int uploadChangesTotal,
            int downloadChangesApplied, int downloadChangesFailed, int downloadChangesTotal)
            : this(scopeName, localMinActiveRowVersion, remoteMinActiveRowVersion, uploadChangesApplied, uploadChangesFailed, uploadChangesTotal,
                downloadChangesApplied, downloadChangesFailed, downloadChangesTotal)
        {
            this.LocalChanges = localChanges;
            this.RemoteChanges = remoteChanges;
        }

        public string ScopeName { get; private set; }
        public long LocalMinActiveRowVersion { get; private set; }
        public long RemoteMinActiveRowVersion { get; private set; }
        public int UploadChangesApplied { get; private set; }
        public int UploadChangesFailed { get; private set; }
        public int UploadChangesTotal { get; private set; }
        public int DownloadChangesApplied { get; private set; }
        public int DownloadChangesFailed { get; private set; }
        public int DownloadChangesTotal { get; private set; }
        public DataSet LocalChanges { get; private set; }
        public DataSet RemoteChanges { get; private set; }
    }

    /// <summary>The statistics of the scopes of one sync request, in the order they ran.</summary>
    [Serializable]
    public class DataSyncStatisticsList : List<DataSyncStatistics>
    {
    }

    /// <summary>
    /// The progress of a database sync: the work done out of the total, the latest log line, and the
    /// latest event argument of each kind the sync raised.
    /// </summary>
    public class DataSyncProgressEventArgs : EventArgs
    {
        private readonly Dictionary<ProgressEventArgType, object> _eventArguments = new Dictionary<ProgressEventArgType, object>();

        public DataSyncProgressEventArgs(DataSyncRequest syncRequest)
        {
            this.SyncRequest = syncRequest;
        }

        public DataSyncRequest SyncRequest { get; private set; }
        public long TotalWork { get; set; }
        public long CompletedWork { get; set; }
        public string Log { get; set; }

        public IDictionary<ProgressEventArgType, object> EventArguments
        {
            get { return _eventArguments; }
        }

        /// <summary>Keeps the argument as the latest of its kind.</summary>
        public void AddEventArgument(ProgressEventArgType type, object eventArgument)
        {
            lock (_eventArguments)
            {
                _eventArguments[type] = eventArgument;
            }
        }

        /// <summary>Writes the tables and row counts of the change sets the kept arguments carry.</summary>
        public void LogDbSyncContextDetails()
        {
            lock (_eventArguments)
            {
                foreach (KeyValuePair<ProgressEventArgType, object> argument in _eventArguments)
                {
                    DbSyncContext context = null;
                    if (argument.Value is DbChangesSelectedEventArgs)
                        context = ((DbChangesSelectedEventArgs)argument.Value).Context;
                    else if (argument.Value is DbChangesAppliedEventArgs)
                        context = ((DbChangesAppliedEventArgs)argument.Value).Context;
                    if (context == null || context.DataSet == null)
                        continue;
                    StringBuilder tables = new StringBuilder();
                    foreach (DataTable table in context.DataSet.Tables)
                        tables.AppendFormat(" [{0}: {1} rows]", table.TableName, table.Rows.Count);
                    DebugWriter.WriteLine(WriterCategories.DbSync, string.Format("{0} scope '{1}':{2}", argument.Key, context.ScopeName, tables));
                }
            }
        }
    }
}
