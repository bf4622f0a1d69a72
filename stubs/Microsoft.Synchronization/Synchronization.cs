// Stand-in for Microsoft Sync Framework 2.1 (Microsoft.Synchronization; built with EXTENDED, also
// Microsoft.Synchronization.Extended, the same types): a plain stand-in with the
// types and members the project's sync code calls. It runs no sync engine of its own: the
// orchestrator hands the session to the two providers, batch by batch.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

#if EXTENDED
namespace Microsoft.Synchronization.Extended
#else
namespace Microsoft.Synchronization
#endif
{
    public enum SyncProviderPosition { Unknown = 0, Local, Remote }

    public enum ConflictResolutionPolicy { ApplicationDefined = 0, DestinationWins, SourceWins }

    public enum SyncDirectionOrder { Upload = 0, Download, UploadAndDownload, DownloadAndUpload }

    /// <summary>
    /// The orchestrator's states; the peer server's code also names them by session: a session
    /// not yet transferring (NotStarted, Preparing, SessionStarted), one transferring (Executing,
    /// SessionInProgress) and one being stopped (SessionPausing).
    /// </summary>
    public enum SyncOrchestratorState
    {
        Ready = 0, Uploading, Downloading, UploadingAndDownloading, DownloadingAndUploading, Canceling, Canceled,
        NotStarted = Ready, Preparing = Ready, SessionStarted = Ready,
        Executing = DownloadingAndUploading, SessionInProgress = DownloadingAndUploading, SessionPausing = Canceling
    }

    public enum SessionProgressStage { ChangeDetection = 0, ChangeEnumeration, ChangeApplication }

    public enum ChangeKind { Deleted = 0, Update, UnknownItem, Ghost }

    public enum ConflictResolutionAction
    {
        SkipChange = 0, DestinationWins, SourceWins, Merge, SaveConflict,
#if EXTENDED
        BlindOperation, BlindOperationNoSkipOverwriteOnHashCollision
#endif
    }

    public enum ConstraintConflictReason { Other = 0, Collision, NoParent, Identity }

    public enum FullEnumerationAction { Full = 0, Partial, Abort }

    /// <summary>The version of a change: the replica that made it and its tick.</summary>
    [Serializable]
    public class SyncVersion
    {
        public SyncVersion(uint replicaKey, ulong tickCount) { ReplicaKey = replicaKey; TickCount = tickCount; }
        public uint ReplicaKey { get; private set; }
        public ulong TickCount { get; private set; }
        public override string ToString() { return "(" + ReplicaKey + "," + TickCount + ")"; }
    }

    /// <summary>A change to one change unit of an item.</summary>
    [Serializable]
    public class ChangeUnitChange
    {
        public ChangeUnitChange(SyncIdFormatGroup idFormats, SyncId changeUnitId, SyncVersion changeUnitVersion)
        {
            ChangeUnitId = changeUnitId;
            ChangeUnitVersion = changeUnitVersion;
        }

        public SyncId ChangeUnitId { get; private set; }
        public SyncVersion ChangeUnitVersion { get; private set; }
    }

    /// <summary>The error recorded for a change that was skipped and can be retried.</summary>
    public class RecoverableErrorData
    {
        public RecoverableErrorData(Exception exception) { Exception = exception; }
        public Exception Exception { get; private set; }
        public override string ToString() { return Exception == null ? string.Empty : Exception.Message; }
    }

    /// <summary>The format of the ids a provider uses.</summary>
    [Serializable]
    public class SyncIdFormat
    {
        public bool IsVariableLength { get; set; }
        public ushort Length { get; set; }
    }

    [Serializable]
    public class SyncIdFormatGroup
    {
        public SyncIdFormatGroup()
        {
            ItemIdFormat = new SyncIdFormat();
            ReplicaIdFormat = new SyncIdFormat();
            ChangeUnitIdFormat = new SyncIdFormat();
        }

        public SyncIdFormat ItemIdFormat { get; set; }
        public SyncIdFormat ReplicaIdFormat { get; set; }
        public SyncIdFormat ChangeUnitIdFormat { get; set; }
    }

    /// <summary>An id of a replica, item or change unit.</summary>
    [Serializable]
    public class SyncId : IComparable<SyncId>
    {
        private readonly byte[] _raw;

        public SyncId(byte[] rawId) : this(rawId, false) { }
        public SyncId(byte[] rawId, bool isVariableLength) { _raw = (byte[])rawId.Clone(); IsVariableLength = isVariableLength; }
        public SyncId(Guid id) : this(id.ToByteArray()) { }
        public SyncId(string id) : this(System.Text.Encoding.UTF8.GetBytes(id ?? string.Empty), true) { }

        public bool IsVariableLength { get; private set; }
        public byte[] RawId { get { return (byte[])_raw.Clone(); } }

        public int CompareTo(SyncId other)
        {
            if (other == null) return 1;
            for (int i = 0; i < Math.Min(_raw.Length, other._raw.Length); i++)
            {
                int c = _raw[i].CompareTo(other._raw[i]);
                if (c != 0) return c;
            }
            return _raw.Length.CompareTo(other._raw.Length);
        }

        public override bool Equals(object obj) { return obj is SyncId && CompareTo((SyncId)obj) == 0; }
        public override int GetHashCode() { return BitConverter.ToString(_raw).GetHashCode(); }
        public override string ToString() { return BitConverter.ToString(_raw); }
    }

    /// <summary>What a replica knows: kept as a serialisable set of item versions.</summary>
    [Serializable]
    public class SyncKnowledge
    {
        public SyncKnowledge() : this(new SyncIdFormatGroup(), null, 0) { }

        public SyncKnowledge(SyncIdFormatGroup idFormats, SyncId replicaId, ulong tickCount)
        {
            IdFormats = idFormats;
            ReplicaId = replicaId;
            TickCount = tickCount;
        }

        public SyncIdFormatGroup IdFormats { get; private set; }
        public SyncId ReplicaId { get; private set; }
        public ulong TickCount { get; set; }

        public SyncKnowledge Clone() { return Deserialize(IdFormats, Serialize()); }

        public byte[] Serialize() { return Serializer.ToBytes(this); }

        public static SyncKnowledge Deserialize(SyncIdFormatGroup idFormats, byte[] data) { return (SyncKnowledge)Serializer.FromBytes(data); }

        public override string ToString() { return "SyncKnowledge(" + ReplicaId + ", " + TickCount + ")"; }
    }

    [Serializable]
    public class ForgottenKnowledge : SyncKnowledge
    {
        public ForgottenKnowledge() { }
        public ForgottenKnowledge(SyncIdFormatGroup idFormats, SyncKnowledge knowledge) : base(idFormats, knowledge == null ? null : knowledge.ReplicaId, knowledge == null ? 0 : knowledge.TickCount) { }
    }

    /// <summary>A change to one item.</summary>
    [Serializable]
    public class ItemChange
    {
        public ItemChange(SyncIdFormatGroup idFormats, SyncId sourceReplicaId, SyncId itemId, ChangeKind changeKind)
        {
            IdFormats = idFormats;
            SourceReplicaId = sourceReplicaId;
            ItemId = itemId;
            ChangeKind = changeKind;
        }

        public SyncIdFormatGroup IdFormats { get; private set; }
        public SyncId SourceReplicaId { get; private set; }
        public SyncId ItemId { get; private set; }
        public ChangeKind ChangeKind { get; private set; }
        public SyncId ReplicaId { get { return SourceReplicaId; } }
        public SyncVersion ChangeVersion { get; set; }
        public SyncVersion CreationVersion { get; set; }
        public bool IsMergeTombstone { get; set; }
        public SyncId MergeTombstoneWinnerId { get; set; }
        public uint WorkEstimate { get; set; }
        public IList<ChangeUnitChange> ChangeUnitChanges { get; } = new List<ChangeUnitChange>();
        public bool AllChangeUnitsPresent { get { return ChangeUnitChanges.Count == 0; } }
        public SyncKnowledge LearnedKnowledge { get; set; }
        public SyncKnowledge MadeWithKnowledge { get; set; }
    }

    /// <summary>A batch of changes a source sends to a destination.</summary>
    [Serializable]
    public abstract class ChangeBatchBase : IEnumerable<ItemChange>
    {
        private readonly List<ItemChange> _changes = new List<ItemChange>();

        protected ChangeBatchBase(SyncIdFormatGroup idFormats, SyncKnowledge destinationKnowledge, ForgottenKnowledge sourceForgottenKnowledge)
        {
            IdFormats = idFormats;
            DestinationKnowledge = destinationKnowledge;
            SourceForgottenKnowledge = sourceForgottenKnowledge;
        }

        public SyncIdFormatGroup IdFormats { get; private set; }
        public SyncKnowledge DestinationKnowledge { get; private set; }
        public ForgottenKnowledge SourceForgottenKnowledge { get; private set; }
        public bool IsLastBatch { get; private set; }
        public bool IsEmpty { get { return _changes.Count == 0; } }

        public void AddChange(ItemChange change) { _changes.Add(change); }
        public void SetLastBatch() { IsLastBatch = true; }

        public byte[] Serialize() { return Serializer.ToBytes(this); }

        public IEnumerator<ItemChange> GetEnumerator() { return _changes.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    [Serializable]
    public class ChangeBatch : ChangeBatchBase
    {
        public ChangeBatch(SyncIdFormatGroup idFormats, SyncKnowledge destinationKnowledge, ForgottenKnowledge sourceForgottenKnowledge)
            : base(idFormats, destinationKnowledge, sourceForgottenKnowledge) { }

        public static ChangeBatch Deserialize(SyncIdFormatGroup idFormats, byte[] data) { return (ChangeBatch)Serializer.FromBytes(data); }
    }

    [Serializable]
    public class FullEnumerationChangeBatch : ChangeBatchBase
    {
        public FullEnumerationChangeBatch(SyncIdFormatGroup idFormats, SyncKnowledge destinationKnowledge, ForgottenKnowledge sourceForgottenKnowledge)
            : base(idFormats, destinationKnowledge, sourceForgottenKnowledge) { }
    }

    /// <summary>Counts of one side of a session.</summary>
    [Serializable]
    public class SyncSessionStatistics
    {
        public uint ChangesApplied { get; set; }
        public uint ChangesFailed { get; set; }
    }

    /// <summary>Counts and times of a whole synchronisation.</summary>
    [Serializable]
    public class SyncOperationStatistics
    {
        public DateTime SyncStartTime { get; set; }
        public DateTime SyncEndTime { get; set; }
        public int UploadChangesTotal { get; set; }
        public int UploadChangesApplied { get; set; }
        public int UploadChangesFailed { get; set; }
        public int DownloadChangesTotal { get; set; }
        public int DownloadChangesApplied { get; set; }
        public int DownloadChangesFailed { get; set; }
    }

    public class SyncSessionContext
    {
        public SyncSessionContext(SyncIdFormatGroup idFormats, SyncCallbacks callbacks)
        {
            IdFormats = idFormats;
            Callbacks = callbacks;
        }

        public SyncIdFormatGroup IdFormats { get; private set; }
        public SyncCallbacks Callbacks { get; private set; }

        /// <summary>What the change applier of the session keeps between batches; the providers pass it across.</summary>
        public byte[] ChangeApplierInfo { get; set; } = new byte[0];

        /// <summary>A readable state of the session, when there is one to report.</summary>
        public string SyncSessionStatus { get; set; }

        public SyncId ForgottenKnowledgeRecoveryRangeLowerBound { get; set; }
        public SyncId ForgottenKnowledgeRecoveryRangeUpperBound { get; set; }
    }

    /// <summary>A source change that conflicts with a change the destination holds.</summary>
    public class ItemConflictingEventArgs : EventArgs
    {
        public ItemConflictingEventArgs(ItemChange sourceChange, object sourceChangeData, ItemChange destinationChange, object destinationChangeData)
        {
            SourceChange = sourceChange;
            SourceChangeData = sourceChangeData;
            DestinationChange = destinationChange;
            DestinationChangeData = destinationChangeData;
        }

        public ItemChange SourceChange { get; private set; }
        public object SourceChangeData { get; private set; }
        public ItemChange DestinationChange { get; private set; }
        public object DestinationChangeData { get; private set; }
        public ConflictResolutionAction ResolutionAction { get; private set; }

        public void SetResolutionAction(ConflictResolutionAction action) { ResolutionAction = action; }
    }

    public class ItemChangingEventArgs : EventArgs
    {
        public ItemChangingEventArgs(ItemChange item) { Item = item; }
        public ItemChange Item { get; private set; }
    }

    public class ItemChangeSkippedEventArgs : EventArgs
    {
        public ItemChangeSkippedEventArgs(ItemChange itemChange, SessionProgressStage stage) : this(itemChange, stage, null) { }
        public ItemChangeSkippedEventArgs(ItemChange itemChange, SessionProgressStage stage, RecoverableErrorData errorData) { ItemChange = itemChange; Stage = stage; ItemRecoverableErrorData = errorData; }
        public ItemChange ItemChange { get; private set; }
        public SessionProgressStage Stage { get; private set; }
        public RecoverableErrorData ItemRecoverableErrorData { get; private set; }
    }

    public class ItemConstraintEventArgs : EventArgs
    {
        public ItemConstraintEventArgs(ItemChange sourceChange, ItemChange destinationChange) { SourceChange = sourceChange; DestinationChange = destinationChange; }
        public ItemChange SourceChange { get; private set; }
        public ItemChange DestinationChange { get; private set; }
        public object SourceChangeData { get; set; }
        public object DestinationChangeData { get; set; }
        public ItemChange OriginalDestinationChange { get; set; }
        public object DestinationOriginalChangeData { get; set; }
        public ConstraintConflictReason ConstraintConflictReason { get; set; }
        public bool IsTemporary { get; set; }
    }

    /// <summary>Raised when the destination needs a full enumeration; Action says what to do.</summary>
    public class FullEnumerationNeededEventArgs : EventArgs
    {
        public FullEnumerationAction Action { get; set; }
    }

    public class SyncStagedProgressEventArgs : EventArgs
    {
        public SyncStagedProgressEventArgs(SyncProviderPosition reportingProvider, SessionProgressStage stage, uint completedWork, uint totalWork)
        {
            ReportingProvider = reportingProvider;
            Stage = stage;
            CompletedWork = completedWork;
            TotalWork = totalWork;
        }

        public SyncProviderPosition ReportingProvider { get; private set; }
        public SessionProgressStage Stage { get; private set; }
        public uint CompletedWork { get; private set; }
        public uint TotalWork { get; private set; }
    }

    public class SyncOrchestratorStateChangedEventArgs : EventArgs
    {
        public SyncOrchestratorStateChangedEventArgs(SyncOrchestratorState oldState, SyncOrchestratorState newState)
        {
            OldState = oldState;
            NewState = newState;
        }

        public SyncOrchestratorState OldState { get; private set; }
        public SyncOrchestratorState NewState { get; private set; }
    }

    /// <summary>The callbacks a destination provider raises while it applies changes.</summary>
    public class SyncCallbacks
    {
        public event EventHandler<ItemConflictingEventArgs> ItemConflicting;
        public event EventHandler<ItemChangingEventArgs> ItemChanging;
        public event EventHandler<ItemChangeSkippedEventArgs> ItemChangeSkipped;
        public event EventHandler<ItemConstraintEventArgs> ItemConstraint;
        public event EventHandler<FullEnumerationNeededEventArgs> FullEnumerationNeeded;
        public event EventHandler<SyncStagedProgressEventArgs> ProgressChanged;

        public void OnItemConflicting(ItemConflictingEventArgs args) { var h = ItemConflicting; if (h != null) h(this, args); }
        public void OnProgressChanged(SyncStagedProgressEventArgs args) { var h = ProgressChanged; if (h != null) h(this, args); }
    }

    public abstract class SyncProvider
    {
        public SyncProviderConfiguration Configuration { get; private set; } = new SyncProviderConfiguration();
    }

    public class SyncProviderConfiguration
    {
        public ConflictResolutionPolicy ConflictResolutionPolicy { get; set; }
    }

    /// <summary>A provider that synchronises through knowledge and change batches.</summary>
    public abstract class KnowledgeSyncProvider : SyncProvider
    {
        private readonly SyncCallbacks _destinationCallbacks = new SyncCallbacks();

        /// <summary>The callbacks this provider raises when it is the destination.</summary>
        public SyncCallbacks DestinationCallbacks { get { return _destinationCallbacks; } }

        public abstract SyncIdFormatGroup IdFormats { get; }
        public abstract void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext);
        public abstract void EndSession(SyncSessionContext syncSessionContext);
        public abstract void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge);
        public abstract ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever);
        public abstract FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever);
        public abstract void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics);
        public abstract void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics);
    }

    /// <summary>
    /// Runs a synchronisation between a local and a remote provider: each source hands its change
    /// batches to the destination until the last batch.
    /// </summary>
    public class SyncOrchestrator
    {
        private SyncOrchestratorState _state = SyncOrchestratorState.Ready;

        public SyncProvider LocalProvider { get; set; }
        public SyncProvider RemoteProvider { get; set; }
        public SyncDirectionOrder Direction { get; set; }
        public SyncOrchestratorState State { get { return _state; } }

        public event EventHandler<SyncStagedProgressEventArgs> SessionProgress;
        public event EventHandler<SyncOrchestratorStateChangedEventArgs> StateChanged;

        public void Cancel() { SetState(SyncOrchestratorState.Canceling); }

        public SyncOperationStatistics Synchronize()
        {
            var stats = new SyncOperationStatistics { SyncStartTime = DateTime.Now };
            var local = LocalProvider as KnowledgeSyncProvider;
            var remote = RemoteProvider as KnowledgeSyncProvider;
            if (local == null || remote == null)
            {
                throw new InvalidOperationException("Both providers must be knowledge sync providers.");
            }

            switch (Direction)
            {
                case SyncDirectionOrder.Upload:
                    SetState(SyncOrchestratorState.Uploading);
                    Run(local, remote, stats, true);
                    break;
                case SyncDirectionOrder.Download:
                    SetState(SyncOrchestratorState.Downloading);
                    Run(remote, local, stats, false);
                    break;
                case SyncDirectionOrder.UploadAndDownload:
                    SetState(SyncOrchestratorState.UploadingAndDownloading);
                    Run(local, remote, stats, true);
                    Run(remote, local, stats, false);
                    break;
                case SyncDirectionOrder.DownloadAndUpload:
                    SetState(SyncOrchestratorState.DownloadingAndUploading);
                    Run(remote, local, stats, false);
                    Run(local, remote, stats, true);
                    break;
            }

            SetState(_state == SyncOrchestratorState.Canceling ? SyncOrchestratorState.Canceled : SyncOrchestratorState.Ready);
            stats.SyncEndTime = DateTime.Now;
            return stats;
        }

        private void Run(KnowledgeSyncProvider source, KnowledgeSyncProvider destination, SyncOperationStatistics stats, bool upload)
        {
            var callbacks = destination.DestinationCallbacks;
            EventHandler<SyncStagedProgressEventArgs> progress = (s, e) => { var h = SessionProgress; if (h != null) h(this, e); };
            callbacks.ProgressChanged += progress;
            var sourceContext = new SyncSessionContext(source.IdFormats, callbacks);
            var destinationContext = new SyncSessionContext(destination.IdFormats, callbacks);
            source.BeginSession(upload ? SyncProviderPosition.Local : SyncProviderPosition.Remote, sourceContext);
            destination.BeginSession(upload ? SyncProviderPosition.Remote : SyncProviderPosition.Local, destinationContext);
            try
            {
                while (_state != SyncOrchestratorState.Canceling)
                {
                    uint batchSize;
                    SyncKnowledge knowledge;
                    destination.GetSyncBatchParameters(out batchSize, out knowledge);
                    object retriever;
                    ChangeBatch batch = source.GetChangeBatch(batchSize, knowledge, out retriever);
                    if (batch == null) break;
                    var sessionStats = new SyncSessionStatistics();
                    destination.ProcessChangeBatch(destination.Configuration.ConflictResolutionPolicy, batch, retriever, callbacks, sessionStats);
                    if (upload)
                    {
                        stats.UploadChangesApplied += (int)sessionStats.ChangesApplied;
                        stats.UploadChangesFailed += (int)sessionStats.ChangesFailed;
                        stats.UploadChangesTotal += (int)(sessionStats.ChangesApplied + sessionStats.ChangesFailed);
                    }
                    else
                    {
                        stats.DownloadChangesApplied += (int)sessionStats.ChangesApplied;
                        stats.DownloadChangesFailed += (int)sessionStats.ChangesFailed;
                        stats.DownloadChangesTotal += (int)(sessionStats.ChangesApplied + sessionStats.ChangesFailed);
                    }
                    if (batch.IsLastBatch) break;
                }
            }
            finally
            {
                callbacks.ProgressChanged -= progress;
                destination.EndSession(destinationContext);
                source.EndSession(sourceContext);
            }
        }

        private void SetState(SyncOrchestratorState newState)
        {
            var old = _state;
            _state = newState;
            var h = StateChanged;
            if (h != null && old != newState) h(this, new SyncOrchestratorStateChangedEventArgs(old, newState));
        }
    }

    /// <summary>What a destination asks a change data retriever for: one change.</summary>
    public class LoadChangeContext
    {
        public LoadChangeContext(ItemChange itemChange) { ItemChange = itemChange; }
        public ItemChange ItemChange { get; private set; }
    }

    /// <summary>Hands the data of the changes of a batch to the destination provider.</summary>
    public interface IChangeDataRetriever
    {
        SyncIdFormatGroup IdFormats { get; }
        object LoadChangeData(LoadChangeContext loadChangeContext);
    }

    internal static class Serializer
    {
        public static byte[] ToBytes(object value)
        {
            using (var ms = new MemoryStream())
            {
                new BinaryFormatter().Serialize(ms, value);
                return ms.ToArray();
            }
        }

        public static object FromBytes(byte[] data)
        {
            using (var ms = new MemoryStream(data))
            {
                return new BinaryFormatter().Deserialize(ms);
            }
        }
    }
}
