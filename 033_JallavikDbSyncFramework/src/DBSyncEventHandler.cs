/*
 * Wires a sync provider's progress and failure events to one processor and turns each event into a
 * log line plus a progress notification. GetDBProvider gets a provider from the database for the
 * given connection mode, subscribes this object's handlers and returns it as IDisposable; the
 * UnRegisterEvents overloads remove the same handlers afterwards. Every progress handler writes to
 * one shared DataSyncEventArgs object owned by the processor's Manager and then raises session
 * progress with it. The orchestrator handlers are internal and are not subscribed here, while the
 * failure handlers only write warnings to the debug log.
 */
using System;
using Jallavik.DbSync.Core.Enum;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Framework
{
    internal class DBSyncEventHandler
    {
        /// <summary>
        /// Set once by the constructor; every handler reaches the Manager and its shared
        /// DataSyncEventArgs through it.
        /// </summary>
        private DBSyncProcessor _processor;

        internal DBSyncEventHandler(DBSyncProcessor processor)
        {
            _processor = processor;
        }

        /// <summary>
        /// In Direct mode the provider must be a DbSyncProvider, and in any other mode a
        /// DbSyncProviderProxy; a different type makes the `as` cast yield null and the first
        /// subscription throws NullReferenceException.
        /// </summary>
        internal IDisposable GetDBProvider(ISyncDatabase databaseInstance, ConnectionMode connectionMode, bool isPreviewSync)
        {
            if (ConnectionMode.Direct == connectionMode)
            {
                // The caller receives the same instance that was subscribed, so it should later
                // pass it to the matching UnRegisterEvents overload to detach these handlers.
                DbSyncProvider syncProvider = databaseInstance.GetSyncProvider(isPreviewSync) as DbSyncProvider;
                syncProvider.ChangesSelected += new EventHandler<DbChangesSelectedEventArgs>(this.DatabaseInstance_OnChangesSelected);
                syncProvider.ChangesApplied += new EventHandler<DbChangesAppliedEventArgs>(this.DatabaseInstance_OnChangesApplied);
                syncProvider.BatchSpooled += new EventHandler<DbBatchSpooledEventArgs>(this.DatabaseInstance_OnBatchSpooled);
                syncProvider.BatchApplied += new EventHandler<DbBatchAppliedEventArgs>(this.DatabaseInstance_OnBatchApplied);
                // Only the direct provider gets the two failure handlers; the proxy branch below
                // subscribes just the four progress events.
                syncProvider.ApplyChangeFailed += new EventHandler<DbApplyChangeFailedEventArgs>(this.RemoteProvider_ApplyChangeFailed);
                syncProvider.ApplyMetadataFailed += new EventHandler<ApplyMetadataFailedEventArgs>(this.RemoteProvider_ApplyMetadataFailed);
                return syncProvider;
            }
            DbSyncProviderProxy dbSyncProviderProxy = databaseInstance.GetSyncProvider(isPreviewSync) as DbSyncProviderProxy;
            dbSyncProviderProxy.ChangesSelected += new EventHandler<DbChangesSelectedEventArgs>(this.DatabaseInstance_OnChangesSelected);
            dbSyncProviderProxy.ChangesApplied += new EventHandler<DbChangesAppliedEventArgs>(this.DatabaseInstance_OnChangesApplied);
            dbSyncProviderProxy.BatchSpooled += new EventHandler<DbBatchSpooledEventArgs>(this.DatabaseInstance_OnBatchSpooled);
            dbSyncProviderProxy.BatchApplied += new EventHandler<DbBatchAppliedEventArgs>(this.DatabaseInstance_OnBatchApplied);
            return dbSyncProviderProxy;
        }

        /// <summary>
        /// Removing a newly built delegate works because delegates compare equal by target and
        /// method, so these lines detach what GetDBProvider attached. A null proxy is ignored.
        /// </summary>
        internal void UnRegisterEvents(DbSyncProviderProxy remoteSyncProviderProxy)
        {
            if (remoteSyncProviderProxy == null)
            {
                return;
            }

            remoteSyncProviderProxy.ChangesSelected -= new EventHandler<DbChangesSelectedEventArgs>(this.DatabaseInstance_OnChangesSelected);
            remoteSyncProviderProxy.ChangesApplied -= new EventHandler<DbChangesAppliedEventArgs>(this.DatabaseInstance_OnChangesApplied);
            remoteSyncProviderProxy.BatchSpooled -= new EventHandler<DbBatchSpooledEventArgs>(this.DatabaseInstance_OnBatchSpooled);
            remoteSyncProviderProxy.BatchApplied -= new EventHandler<DbBatchAppliedEventArgs>(this.DatabaseInstance_OnBatchApplied);
        }

        /// <summary>
        /// Mirrors the Direct branch of GetDBProvider, including the two failure events that the
        /// proxy overload does not touch.
        /// </summary>
        internal void UnRegisterEvents(DbSyncProvider localSyncProvider)
        {
            if (localSyncProvider == null)
            {
                return;
            }

            localSyncProvider.ChangesSelected -= new EventHandler<DbChangesSelectedEventArgs>(this.DatabaseInstance_OnChangesSelected);
            localSyncProvider.ChangesApplied -= new EventHandler<DbChangesAppliedEventArgs>(this.DatabaseInstance_OnChangesApplied);
            localSyncProvider.BatchSpooled -= new EventHandler<DbBatchSpooledEventArgs>(this.DatabaseInstance_OnBatchSpooled);
            localSyncProvider.BatchApplied -= new EventHandler<DbBatchAppliedEventArgs>(this.DatabaseInstance_OnBatchApplied);
            localSyncProvider.ApplyChangeFailed -= new EventHandler<DbApplyChangeFailedEventArgs>(this.RemoteProvider_ApplyChangeFailed);
            localSyncProvider.ApplyMetadataFailed -= new EventHandler<ApplyMetadataFailedEventArgs>(this.RemoteProvider_ApplyMetadataFailed);
        }

        /// <summary>
        /// Log is overwritten on each call, so the shared args carry only the latest event's text
        /// when progress is raised.
        /// </summary>
        internal void Orchestrator_StateChanged(Object sender, SyncOrchestratorStateChangedEventArgs e)
        {
            string logString = ProgressArgumentParser.Parse(e);
            _processor.Manager.WriteLine(logString);

            _processor.Manager.DataSyncEventArgs.Log = logString;
            _processor.Manager.DataSyncEventArgs.AddEventArgument(ProgressEventArgType.OrchestratorStateChanged, e);
            _processor.Manager.RaiseSessionProgress(_processor.Manager.DataSyncEventArgs);
        }

        /// <summary>
        /// Unlike the other progress handlers, this one sets only the work counters and leaves Log
        /// unchanged. For CompletedWork 40 and TotalWork 100, listeners see 40 of 100 and the debug
        /// line reads "CompletedWork=40, TotalWork=100, Stage=…".
        /// </summary>
        internal void Orchestrator_SessionProgress(object sender, SyncStagedProgressEventArgs e)
        {
            _processor.Manager.DataSyncEventArgs.TotalWork = Convert.ToInt64(e.TotalWork);
            _processor.Manager.DataSyncEventArgs.CompletedWork = Convert.ToInt64(e.CompletedWork);
            _processor.Manager.RaiseSessionProgress(_processor.Manager.DataSyncEventArgs);
            DebugWriter.WriteLine(DbSyncLogCategories.DBSYNC, string.Format("CompletedWork={0}, TotalWork={1}, Stage={2}", e.CompletedWork, e.TotalWork, e.Stage));            
        }

        private void DatabaseInstance_OnChangesApplied(object sender, DbChangesAppliedEventArgs e)
        {
            string logString = ProgressArgumentParser.Parse(e);
            _processor.Manager.WriteLine(logString);

            _processor.Manager.DataSyncEventArgs.Log = logString;
            _processor.Manager.DataSyncEventArgs.AddEventArgument(ProgressEventArgType.ChangesApplied, e);
            _processor.Manager.RaiseSessionProgress(_processor.Manager.DataSyncEventArgs);
        }

        /// <summary>
        /// Progress is raised before the transform step runs, so listeners see the selection before
        /// OnAfterDataRowSelected gets the same event args and the processor.
        /// </summary>
        private void DatabaseInstance_OnChangesSelected(object sender, DbChangesSelectedEventArgs e)
        {
            string logString = ProgressArgumentParser.Parse(e);
            _processor.Manager.WriteLine(logString);

            _processor.Manager.DataSyncEventArgs.Log = logString;
            _processor.Manager.DataSyncEventArgs.AddEventArgument(ProgressEventArgType.ChangesSelected, e);
            _processor.Manager.RaiseSessionProgress(_processor.Manager.DataSyncEventArgs);

            ESyncDataTransformStrategyHandler.OnAfterDataRowSelected(e, _processor);
        }

        private void DatabaseInstance_OnBatchApplied(object sender, DbBatchAppliedEventArgs e)
        {
            string logString = ProgressArgumentParser.Parse(e);
            _processor.Manager.WriteLine(logString);

            _processor.Manager.DataSyncEventArgs.Log = logString;
            _processor.Manager.DataSyncEventArgs.AddEventArgument(ProgressEventArgType.BatchApplied, e);
            _processor.Manager.RaiseSessionProgress(_processor.Manager.DataSyncEventArgs);
        }

        private void DatabaseInstance_OnBatchSpooled(object sender, DbBatchSpooledEventArgs e)
        {
            string logString = ProgressArgumentParser.Parse(e);
            _processor.Manager.WriteLine(logString);

            _processor.Manager.DataSyncEventArgs.Log = logString;
            _processor.Manager.DataSyncEventArgs.AddEventArgument(ProgressEventArgType.BatchSpooled, e);
            _processor.Manager.RaiseSessionProgress(_processor.Manager.DataSyncEventArgs);
        }

        /// <summary>
        /// At trace level the event's property values are dumped through StateExtractor; otherwise
        /// only the error text, or a fixed hint when Error is null, is written. The handler changes
        /// nothing on e.
        /// </summary>
        private void RemoteProvider_ApplyMetadataFailed(object sender, ApplyMetadataFailedEventArgs e)
        {
            if (LogLevel.Allowed(LogLevel.TraceMessage))
            {
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.WARNING,
                    DbSyncLogCategories.DBSYNC), StateExtractor.GetPropertyValues(e, 1000, 1));
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.WARNING, DbSyncLogCategories.DBSYNC),
                    e.Error == null ? "Apply Metadata Failed. Use log level 6 to get further details." : e.Error.ToString());
            }
        }

        /// <summary>
        /// Same logging pattern as the metadata failure handler, with its own fallback text; e is
        /// read but never modified, so this handler takes no part in how the failed change is
        /// resolved.
        /// </summary>
        private void RemoteProvider_ApplyChangeFailed(object sender, DbApplyChangeFailedEventArgs e)
        {
            if (LogLevel.Allowed(LogLevel.TraceMessage))
            {
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.WARNING,
                    DbSyncLogCategories.DBSYNC), StateExtractor.GetPropertyValues(e, 1000, 1));
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.WARNING, DbSyncLogCategories.DBSYNC),
                    e.Error == null ? "Db Apply Change Failed. Use log level 6 to get further details." : e.Error.ToString());
            }
        }       
    }
}
