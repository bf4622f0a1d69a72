using System;
using System.Data;
using System.IO;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Framework.DataSyncService;

namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// The remote database's provider, reached through the data sync service: each step of the
    /// sync session is a service call, batch files travel with the changes, and the events the
    /// service's provider raised are raised here once the service reports them.
    /// </summary>
    public class DbSyncProviderProxy : KnowledgeSyncProvider, IDisposable
    {
        private readonly DataSyncServiceClient _serviceProxy;
        private readonly DataSyncRequest _syncRequest;
        private readonly bool _isPreviewSync;
        private readonly SyncIdFormatGroup _idFormats = new SyncIdFormatGroup();
        private readonly string _peerId = Guid.NewGuid().ToString("N");

        public DbSyncProviderProxy(DataSyncServiceClient serviceProxy, DataSyncRequest syncRequest, bool isPreviewSync)
        {
            _serviceProxy = serviceProxy;
            _syncRequest = syncRequest;
            _isPreviewSync = isPreviewSync;
        }

        /// <summary>Raised for each error the service reports, before the pass is stopped.</summary>
        public static event Action<Exception> ExceptionThrownEvent;

        public event EventHandler<DbChangesSelectedEventArgs> ChangesSelected;
        public event EventHandler<DbChangesAppliedEventArgs> ChangesApplied;
        // The service reports no batch events: its provider batches nothing.
        public event EventHandler<DbBatchSpooledEventArgs> BatchSpooled;
        public event EventHandler<DbBatchAppliedEventArgs> BatchApplied;

        /// <summary>In a preview, the changes that would have been sent: the session stops once they are known.</summary>
        public DataSet PreviewData { get; private set; }

        public override SyncIdFormatGroup IdFormats { get { return _idFormats; } }

        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
        {
            _serviceProxy.BeginSession(position);
        }

        public override void EndSession(SyncSessionContext syncSessionContext)
        {
            _serviceProxy.EndSession();
        }

        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            SyncBatchParameters parameters = _serviceProxy.GetKnowledge();
            batchSize = parameters.BatchSize;
            knowledge = parameters.DestinationKnowledge;
        }

        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            GetChangesParameters changes = _serviceProxy.GetChanges(batchSize, destinationKnowledge);
            changeDataRetriever = changes.DataRetriever;
            DbSyncContext context = changeDataRetriever as DbSyncContext;
            if (context != null && context.IsDataBatched)
            {
                // The batch file is on the service's machine: fetch it into the local batching folder.
                string localFile = Path.Combine(Runtime.BatchingDirectory, _peerId, Path.GetFileName(context.BatchFileName));
                Directory.CreateDirectory(Path.GetDirectoryName(localFile));
                File.WriteAllBytes(localFile, _serviceProxy.DownloadBatchFile(context.BatchFileName));
                context.BatchFileName = localFile;
            }
            ReportSession(null);
            StopForPreview(context);
            return changes.ChangeBatch;
        }

        public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            DbSyncContext context = changeDataRetriever as DbSyncContext;
            StopForPreview(context);
            if (context != null && context.IsDataBatched)
            {
                string batchFileId = Path.GetFileName(context.BatchFileName);
                if (!_serviceProxy.HasUploadedBatchFile(batchFileId, _peerId))
                {
                    _serviceProxy.UploadBatchFile(batchFileId, File.ReadAllBytes(context.BatchFileName), _peerId);
                }
                context.BatchFileName = batchFileId;
            }
            _serviceProxy.ApplyChanges(resolutionPolicy, sourceChanges, changeDataRetriever);
            ReportSession(sessionStatistics);
        }

        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            throw new NotSupportedException("A database scope is never enumerated in full.");
        }

        public override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            throw new NotSupportedException("A database scope is never enumerated in full.");
        }

        public void Dispose()
        {
            string folder = Path.Combine(Runtime.BatchingDirectory, _peerId);
            if (Runtime.CleanupBatchingDirectory && Directory.Exists(folder))
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// Stops the session once a preview knows its changes; the preview ignores the plain
        /// exception this throws.
        /// </summary>
        private void StopForPreview(DbSyncContext context)
        {
            if (_isPreviewSync)
            {
                PreviewData = context == null ? null : context.DataSet;
                throw new Exception();
            }
        }

        /// <summary>
        /// Raises the events the service recorded, copies its counts, and stops the pass with the
        /// error that ended its last call.
        /// </summary>
        private void ReportSession(SyncSessionStatistics sessionStatistics)
        {
            DataSyncSessionStatistics statistics = _serviceProxy.GetSessionStatistics();
            if (sessionStatistics != null)
            {
                sessionStatistics.ChangesApplied = statistics.ChangesApplied;
                sessionStatistics.ChangesFailed = statistics.ChangesFailed;
            }
            foreach (SessionEventMessage message in statistics.Events)
            {
                if (message.Event == SessionEvents.ChangeSelected && ChangesSelected != null)
                    ChangesSelected(this, new DbChangesSelectedEventArgs(message.Context));
                else if (message.Event == SessionEvents.ChangeApplied && ChangesApplied != null)
                    ChangesApplied(this, new DbChangesAppliedEventArgs(message.Context));
            }
            if (!string.IsNullOrEmpty(statistics.Error))
            {
                Exception error = new Exception(statistics.Error);
                if (ExceptionThrownEvent != null)
                    ExceptionThrownEvent(error);
                throw error;
            }
        }
    }
}
