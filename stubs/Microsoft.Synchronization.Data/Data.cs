// Stand-in for Microsoft Sync Framework 2.1 (Microsoft.Synchronization.Data): a plain stand-in with
// the types and members the project's database sync code calls. The provider holds the commands the
// code configures (a peer database provider over ADO.NET commands); it enumerates and applies no
// changes of its own.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using Microsoft.Synchronization;

namespace Microsoft.Synchronization.Data
{
    public enum DbConflictType
    {
        ErrorsOccurred = 0,
        LocalUpdateRemoteUpdate,
        LocalUpdateRemoteDelete,
        LocalDeleteRemoteUpdate,
        LocalInsertRemoteInsert,
        LocalDeleteRemoteDelete,
        LocalCleanedupDeleteRemoteUpdate
    }

    public enum ApplyAction { Continue = 0, RetryApplyingRow, RetryWithForceWrite, RetryNextSync }

    public enum DbSyncStage { ReadingScope = 0, WritingScope, ReadingSchema, ReadingMetadata, WritingMetadata, CleaningUpMetadata, SelectingChanges, ApplyingInserts, ApplyingUpdates, ApplyingDeletes }

    /// <summary>The rows in conflict while changes were applied.</summary>
    public class DbSyncConflict
    {
        public DbSyncConflict(DbConflictType type, DbSyncStage stage, DataTable localChange, DataTable remoteChange, string errorMessage)
        {
            Type = type;
            Stage = stage;
            LocalChange = localChange;
            RemoteChange = remoteChange;
            ErrorMessage = errorMessage;
        }

        public DbConflictType Type { get; private set; }
        public DbSyncStage Stage { get; private set; }
        public DataTable LocalChange { get; private set; }
        public DataTable RemoteChange { get; private set; }
        public string ErrorMessage { get; private set; }
    }

    /// <summary>The changes of a session in a data set, with the scope's progress.</summary>
    [Serializable]
    public class DbSyncContext
    {
        public DataSet DataSet { get; set; }
        public string ScopeName { get; set; }
        public bool IsDataBatched { get; set; }
        public string BatchFileName { get; set; }
    }

    public class DbApplyChangeFailedEventArgs : EventArgs
    {
        public DbApplyChangeFailedEventArgs(DbSyncConflict conflict, DbSyncContext context)
        {
            Conflict = conflict;
            Context = context;
            Action = ApplyAction.Continue;
        }

        public DbSyncConflict Conflict { get; private set; }
        public DbSyncContext Context { get; private set; }
        public ApplyAction Action { get; set; }
        public Exception Error { get; set; }
    }

    /// <summary>Raised when the sync metadata of a change could not be written.</summary>
    public class ApplyMetadataFailedEventArgs : EventArgs
    {
        public Exception Error { get; set; }
    }

    /// <summary>Raised when a batch of changes was written to a batch file.</summary>
    public class DbBatchSpooledEventArgs : EventArgs
    {
        public DbBatchSpooledEventArgs(int currentBatchNumber, string batchFileName)
        {
            CurrentBatchNumber = currentBatchNumber;
            BatchFileName = batchFileName;
        }

        public int CurrentBatchNumber { get; private set; }
        public string BatchFileName { get; private set; }
    }

    /// <summary>Raised when a batch of changes was applied.</summary>
    public class DbBatchAppliedEventArgs : EventArgs
    {
        public DbBatchAppliedEventArgs(int currentBatchNumber) { CurrentBatchNumber = currentBatchNumber; }
        public int CurrentBatchNumber { get; private set; }
    }

    [Serializable]
    public class DbSyncTableProgress
    {
        public DbSyncTableProgress(string tableName) { TableName = tableName; }
        public string TableName { get; private set; }
        public int Inserts { get; set; }
        public int Updates { get; set; }
        public int Deletes { get; set; }
        public int ChangesApplied { get; set; }
        public int ChangesFailed { get; set; }
        public int TotalChanges { get { return Inserts + Updates + Deletes; } }
    }

    [Serializable]
    public class DbSyncScopeProgress
    {
        private readonly List<DbSyncTableProgress> _tables = new List<DbSyncTableProgress>();
        public ReadOnlyCollection<DbSyncTableProgress> TablesProgress { get { return _tables.AsReadOnly(); } }
        public DbSyncTableProgress TableProgress { get; set; }
        public void Add(DbSyncTableProgress table) { _tables.Add(table); }
    }

    public class DbChangesSelectedEventArgs : EventArgs
    {
        public DbChangesSelectedEventArgs(DbSyncContext context) { Context = context; }
        public DbSyncContext Context { get; private set; }
    }

    public class DbChangesAppliedEventArgs : EventArgs
    {
        public DbChangesAppliedEventArgs(DbSyncContext context) { Context = context; }
        public DbSyncContext Context { get; private set; }
    }

    public class DbApplyingChangesEventArgs : EventArgs
    {
        public DbApplyingChangesEventArgs(DbSyncContext context) { Context = context; }
        public DbSyncContext Context { get; private set; }
    }

    public class DbSelectingChangesEventArgs : EventArgs
    {
        public DbSelectingChangesEventArgs(DbSyncContext context) { Context = context; }
        public DbSyncContext Context { get; private set; }
    }

    /// <summary>The commands that read and write one table and its sync metadata.</summary>
    public class DbSyncAdapter
    {
        public DbSyncAdapter() : this(null) { }

        public DbSyncAdapter(string tableName)
        {
            TableName = tableName;
            RowIdColumns = new Collection<string>();
        }

        public string TableName { get; set; }
        public Collection<string> RowIdColumns { get; private set; }
        public IDbCommand SelectIncrementalChangesCommand { get; set; }
        public IDbCommand InsertCommand { get; set; }
        public IDbCommand UpdateCommand { get; set; }
        public IDbCommand DeleteCommand { get; set; }
        public IDbCommand SelectRowCommand { get; set; }
        public IDbCommand InsertMetadataCommand { get; set; }
        public IDbCommand UpdateMetadataCommand { get; set; }
        public IDbCommand DeleteMetadataCommand { get; set; }
        public IDbCommand SelectMetadataForCleanupCommand { get; set; }
    }

    public class DbSyncAdapterCollection : Collection<DbSyncAdapter>
    {
        public DbSyncAdapter this[string tableName]
        {
            get
            {
                foreach (DbSyncAdapter adapter in this)
                {
                    if (string.Equals(adapter.TableName, tableName, StringComparison.OrdinalIgnoreCase)) return adapter;
                }
                return null;
            }
        }
    }

    /// <summary>A relational provider: the base of the database providers.</summary>
    public abstract class RelationalSyncProvider : KnowledgeSyncProvider, IDisposable
    {
        public string ScopeName { get; set; }
        public IDbConnection Connection { get; set; }
        /// <summary>
        /// These are stored only: no code here reads BatchingDirectory, ApplicationTransactionSize,
        /// MemoryDataCacheSize or CleanupBatchingDirectory. So a nonzero MemoryDataCacheSize does
        /// not turn on batching, as it does in Sync Framework.
        /// </summary>
        public string BatchingDirectory { get; set; }
        public uint ApplicationTransactionSize { get; set; }
        public uint MemoryDataCacheSize { get; set; }
        public bool CleanupBatchingDirectory { get; set; }

        public event EventHandler<DbApplyChangeFailedEventArgs> ApplyChangeFailed;
        public event EventHandler<DbChangesSelectedEventArgs> ChangesSelected;
        public event EventHandler<DbChangesAppliedEventArgs> ChangesApplied;
        public event EventHandler<DbApplyingChangesEventArgs> ApplyingChanges;
        public event EventHandler<DbSelectingChangesEventArgs> SelectingChanges;
        // This stand-in neither batches changes nor writes metadata apart from the changes, so
        // these three are never raised.
        public event EventHandler<DbBatchSpooledEventArgs> BatchSpooled;
        public event EventHandler<DbBatchAppliedEventArgs> BatchApplied;
        public event EventHandler<ApplyMetadataFailedEventArgs> ApplyMetadataFailed;

        /// <summary>
        /// Nothing in this stub calls OnApplyChangeFailed, OnApplyingChanges or OnSelectingChanges,
        /// so those events never fire here. The real provider raises them before selecting changes,
        /// before applying them and on each failed row.
        /// </summary>
        protected virtual void OnApplyChangeFailed(DbApplyChangeFailedEventArgs e) { var h = ApplyChangeFailed; if (h != null) h(this, e); }
        protected virtual void OnChangesSelected(DbChangesSelectedEventArgs e) { var h = ChangesSelected; if (h != null) h(this, e); }
        protected virtual void OnChangesApplied(DbChangesAppliedEventArgs e) { var h = ChangesApplied; if (h != null) h(this, e); }
        protected virtual void OnApplyingChanges(DbApplyingChangesEventArgs e) { var h = ApplyingChanges; if (h != null) h(this, e); }
        protected virtual void OnSelectingChanges(DbSelectingChangesEventArgs e) { var h = SelectingChanges; if (h != null) h(this, e); }

        public virtual void Dispose()
        {
            if (Connection != null) Connection.Dispose();
        }
    }

    /// <summary>
    /// The peer database provider: the scope commands and the table adapters that reach one
    /// database. It sends an empty last batch and applies none.
    /// </summary>
    public class DbSyncProvider : RelationalSyncProvider
    {
        private readonly SyncIdFormatGroup _idFormats = new SyncIdFormatGroup();

        public DbSyncProvider()
        {
            SyncAdapters = new DbSyncAdapterCollection();
        }

        public DbSyncAdapterCollection SyncAdapters { get; private set; }
        public IDbCommand SelectNewTimestampCommand { get; set; }
        public IDbCommand SelectScopeInfoCommand { get; set; }
        public IDbCommand UpdateScopeInfoCommand { get; set; }
        public IDbCommand SelectTableMaxTimestampsCommand { get; set; }
        public IDbCommand SelectOverlappingScopesCommand { get; set; }

        public override SyncIdFormatGroup IdFormats { get { return _idFormats; } }

        /// <summary>
        /// Empty in this stub: no connection is opened and no scope command runs, whereas the real
        /// provider reads and updates the scope's info through SelectScopeInfoCommand and
        /// UpdateScopeInfoCommand over a session.
        /// </summary>
        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext) { }

        public override void EndSession(SyncSessionContext syncSessionContext) { }

        /// <summary>
        /// Fixed answer: the batch size is always 100, and the knowledge is a new one built with a
        /// null replica id rather than the scope knowledge that the real provider loads from the
        /// database.
        /// </summary>
        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            batchSize = 100;
            knowledge = new SyncKnowledge(_idFormats, null, 0);
        }

        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            changeDataRetriever = new DbSyncContext { ScopeName = ScopeName, DataSet = new DataSet() };
            var batch = new ChangeBatch(_idFormats, destinationKnowledge, new ForgottenKnowledge());
            batch.SetLastBatch();
            OnChangesSelected(new DbChangesSelectedEventArgs((DbSyncContext)changeDataRetriever));
            return batch;
        }

        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            changeDataRetriever = new DbSyncContext { ScopeName = ScopeName, DataSet = new DataSet() };
            var batch = new FullEnumerationChangeBatch(_idFormats, knowledgeForDataRetrieval, new ForgottenKnowledge());
            batch.SetLastBatch();
            return batch;
        }

        /// <summary>
        /// Only ChangesApplied is raised, with the given context or, when the retriever is not a
        /// DbSyncContext, a new one holding just ScopeName. No row is written, and syncCallbacks
        /// and sessionStatistics are ignored, unlike in the real provider.
        /// </summary>
        public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            OnChangesApplied(new DbChangesAppliedEventArgs(changeDataRetriever as DbSyncContext ?? new DbSyncContext { ScopeName = ScopeName }));
        }

        public override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            OnChangesApplied(new DbChangesAppliedEventArgs(changeDataRetriever as DbSyncContext ?? new DbSyncContext { ScopeName = ScopeName }));
        }
    }
}
