using System;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;

namespace Jallavik.FileSync.Framework
{
    /// <summary>
    /// Stands for the initiating server on the peer server (classic mode): it hands the change
    /// batches that the initiating server sent, one service call each, to the peer's sync
    /// session as their source. It waits between batches until the next call brings one.
    /// </summary>
    public class ClassicPeerServerRemoteFileSyncProvider : KnowledgeSyncProvider
    {
        private readonly SyncIdFormatGroup _idFormats;
        private readonly PeerServerRemoteFileSyncProviderState _instanceState = new PeerServerRemoteFileSyncProviderState();
        private ChangeBatch _sourceChanges;
        private ClassicCachedChangeDataRetriever _changeDataRetriever;
        private bool _batchHandedOut;

        public ClassicPeerServerRemoteFileSyncProvider(SyncIdFormatGroup idFormats, ChangeBatch sourceChanges, ClassicCachedChangeDataRetriever changeDataRetriever)
        {
            _idFormats = idFormats;
            RefreshSourceChanges(sourceChanges, changeDataRetriever);
        }

        /// <summary>The batch of the next service call, handed out by the next GetChangeBatch.</summary>
        public void RefreshSourceChanges(ChangeBatch sourceChanges, ClassicCachedChangeDataRetriever changeDataRetriever)
        {
            _sourceChanges = sourceChanges;
            _changeDataRetriever = changeDataRetriever;
            _batchHandedOut = false;
        }

        public PeerServerRemoteFileSyncProviderState InstanceState
        {
            get { return _instanceState; }
        }

        public override SyncIdFormatGroup IdFormats
        {
            get { return _idFormats; }
        }

        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
        {
            PeerServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("BeginSession", DateTime.UtcNow, true);
        }

        /// <summary>
        /// Once the initiating server's last batch has been applied the sync is complete, and the
        /// waiting service call is let go.
        /// </summary>
        public override void EndSession(SyncSessionContext syncSessionContext)
        {
            if (!_instanceState.SyncComplete && (_sourceChanges == null || _sourceChanges.IsLastBatch))
            {
                _instanceState.SyncComplete = true;
                _instanceState.ParentThread.Set();
            }
            PeerServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("EndSession", DateTime.UtcNow, false);
        }

        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            batchSize = 100;
            knowledge = _sourceChanges == null ? null : _sourceChanges.DestinationKnowledge;
        }

        /// <summary>
        /// The first call hands out the batch of the current service call; a later call reports
        /// that batch applied to the service call and waits for the next one.
        /// </summary>
        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            if (_batchHandedOut)
            {
                _instanceState.ParentThread.Set();
                _instanceState.SyncProgress.WaitOne();
            }
            _batchHandedOut = true;
            changeDataRetriever = _changeDataRetriever;
            return _sourceChanges;
        }

        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            throw new NotSupportedException("The initiating server sends full enumerations by its own service call.");
        }

        /// <summary>The peer's changes are not sent back in this session: the initiating server asks for them itself.</summary>
        public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
        }

        public override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
        }
    }
}
