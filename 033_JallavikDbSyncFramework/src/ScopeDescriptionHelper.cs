/*
 * Provisions sync scope scripts onto a local and a remote database before a sync run. Two static
 * checks decide whether full initialization or a scope description refresh is needed.
 * ApplyScopeDescription first reconciles scope table lists that differ between the two sides. It
 * then takes exactly one of three paths: full provisioning with a receiving/sending script pair,
 * the origin scope on both sides for parallel models, or a description-only refresh on both. Each
 * path issues the two ApplyScope calls through TaskParallelizer and reports progress through the
 * processor's manager, using the request, scope name and processor kept from the constructor.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;

namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// Is mainly responsible to choose the right ScopeDescription.
    /// </summary>
    internal class ScopeDescriptionHelper
    {
        /// <summary>
        /// Stores current active DataRequest object.
        /// </summary>
        protected DataSyncRequest _dataSyncRequest = null;

        /// <summary>
        /// Defines the name of the current Sync Scope (i.e, the Sync Provider to be executed when the Sync Operation of started).
        /// The value is fetched from the corresponding websetting, would be any
        /// one of the available scope models. 
        /// Identifies a type of scope (provider) to use in the sync operation.
        /// </summary>
        protected string _currentScope = null;

        /// <summary>
        /// Defines a reference to the current SyncProcessor.
        /// </summary>
        protected IDBSyncTasksClient _processor = null;

        /// <summary>
        /// Only stores the three references every instance method reads; nothing is checked here,
        /// so a null argument surfaces only when a later method dereferences it.
        /// </summary>
        internal ScopeDescriptionHelper(IDBSyncTasksClient processor, DataSyncRequest dataSyncRequest, string currentScope)
        {
            _dataSyncRequest = dataSyncRequest;
            _currentScope = currentScope;
            _processor = processor;
        }

        /// <summary>
        /// Returns false only when all of these hold: neither side needs a scope, the provider is
        /// not BackupRestoreSync, the request is not an initial sync (or the skip setting is on),
        /// and ForceInitialSync is false. Example: both NeedsScope false, IsInitialSync true, skip
        /// setting on, ForceInitialSync false gives false, so the skip setting overrides a detected
        /// initial sync.
        /// </summary>
        internal static bool DatabaseInitializationRequired(DataSyncRequest dataSyncRequest,
            SyncServerData localServerConfig, SyncServerData remoteServerConfig)
        {
            // This block only logs a warning; the skip setting takes effect through the third term
            // of the second clause below.
            if (dataSyncRequest.IsInitialSync != null && dataSyncRequest.IsInitialSync == true &&
                CommonConfig.SkipInitialDBSyncProcess() == true)
            {
                DebugWriter.WriteLine(WriterCategories.Join(new string[] { "warning", DebugCategories.dbsync }),
                   "The EWS is configured to skip the initial sync even if it has been detected. This is usually done to test eSync when the databases are imported from elsewhere for testing purposes.");
            }
            if (
                    (
                        !localServerConfig.NeedsScope &&
                        !remoteServerConfig.NeedsScope &&
                        dataSyncRequest.SyncScopeProvider != SyncScopeProvider.BackupRestoreSync
                    )
                    &&
                    (
                        dataSyncRequest.IsInitialSync == null ||
                        dataSyncRequest.IsInitialSync == false ||
                        CommonConfig.SkipInitialDBSyncProcess() == true
                    )
                    &&
                    dataSyncRequest.ForceInitialSync == false
               )
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Compares only the counts of the two ScopeTable arrays, not their contents. Example:
        /// tables ["A","B"] and ["A","C"] with non-empty descriptions give false, while ["A"]
        /// against ["A","B"] gives true. Both ScopeTable arrays must be non-null because Length is
        /// read directly.
        /// </summary>
        internal static bool ScopeDescriptionUpdateRequired(SyncServerData localServerConfig, SyncServerData remoteServerConfig)
        {
            return localServerConfig.ScopeDescription.Count == 0 || remoteServerConfig.ScopeDescription.Count == 0 ||
                   localServerConfig.ScopeTable.Length != remoteServerConfig.ScopeTable.Length;
        }

        /// <summary>
        /// The order is fixed: scope table reconciliation first, then one provisioning path. A
        /// parallel sync model takes precedence even when initialization is required, because the
        /// first branch is skipped for parallel models and control falls to the parallel check.
        /// databaseInitializationRequired defaults to true when omitted.
        /// </summary>
        internal void ApplyScopeDescription(ISyncDatabase _localDatabaseInstance, ISyncDatabase _remoteDatabaseInstance, SyncServerData _localServerConfig, SyncServerData _remoteServerConfig, bool databaseInitializationRequired = true)
        {

            // Runs unconditionally and before any ApplyScope call, so a mismatched scope table on
            // one side is already rewritten when provisioning starts.
            HandleScopeTableUpdate(_localDatabaseInstance, _remoteDatabaseInstance, _localServerConfig, _remoteServerConfig);

            // Effective condition is (initialization required OR BackupRestoreSync) AND not a
            // parallel model; the inner test supplies the second half.
            if (databaseInitializationRequired || 
                  _dataSyncRequest.SyncScopeProvider == SyncScopeProvider.BackupRestoreSync)
            {
                if (!(SyncScopeHandler.ScopeIsParallelSyncModel(_dataSyncRequest.SyncScopeProvider, _dataSyncRequest)))
                {
                        DebugWriter.WriteLine(DebugCategories.dbsync, "databaseInitializationRequired OR (SyncScopeProvider=BackupRestoreSync AND is NOT Parallel Scope Model)");
                        ApplyScopeWhenDatabaseInitializationRequired(_localDatabaseInstance, _remoteDatabaseInstance);
                        return;
                }
            }

            // Reached either when the first condition failed or when it held but the model is
            // parallel; the parallel check is evaluated again here rather than cached.
            if (SyncScopeHandler.ScopeIsParallelSyncModel(_dataSyncRequest.SyncScopeProvider, _dataSyncRequest))
            {
                DebugWriter.WriteLine(DebugCategories.dbsync, "ScopeIsParallelSyncModel=TRUE");
                ApplyScopeForNonMasterSyncModels(_localDatabaseInstance, _remoteDatabaseInstance);
                return;  
            }
        
            DebugWriter.WriteLine(DebugCategories.dbsync, "Going to: ApplyScopeForOtherCases()");
            // Fallback for a non-parallel model with no initialization required and a provider
            // other than BackupRestoreSync.
            ApplyScopeForOtherCases(_localDatabaseInstance, _remoteDatabaseInstance);
        }

        /// <summary>
        /// Only refreshes the scope description on both databases; the same DescriptionOnly script
        /// set goes to each side whatever the sync direction.
        /// </summary>
        private void ApplyScopeForOtherCases(ISyncDatabase _localDatabaseInstance, ISyncDatabase _remoteDatabaseInstance)
        {
            DebugWriter.WriteLine(DebugCategories.dbsync, "Other...");

            TaskParallelizer.ExecuteInParallel(

                () =>
                {
                    LogProgressInfo(DataMessageResource.UpdatingScopeDesc, _processor.LocalPosition);
                    _localDatabaseInstance.ApplyScope(Utility.DescriptionOnly);
                    DebugWriter.WriteLine(DebugCategories.dbsync, "[4] Executed: _localDatabaseInstance.ApplyScope(Utility.DescriptionOnly)");

                }
                ,
                () =>
                {
                    LogProgressInfo(DataMessageResource.UpdatingScopeDesc, _processor.RemotePosition);
                    _remoteDatabaseInstance.ApplyScope(Utility.DescriptionOnly);
                    DebugWriter.WriteLine(DebugCategories.dbsync, "[4] Executed: _remoteDatabaseInstance.ApplyScope(Utility.DescriptionOnly)");

                }
                , TaskCreationOptions.PreferFairness
            );
        }

        /// <summary>
        /// Builds a readable list for debug output, e.g. three entries A, B, C give "A, B, C". Null
        /// or empty input gives an empty string instead of throwing.
        /// </summary>
        private string GetScriptTypeDetails(ScriptType[] scriptList)
        {
            if( scriptList == null || scriptList.Length == 0)
                return "";

            StringBuilder sb = new StringBuilder();

            for (int i = 0; i < scriptList.Length; i++)
            {
                // The first element has no leading separator; every later one is prefixed with ",
                // ".
                if (i == 0)
                {
                    sb.Append((scriptList[i]).ToString());
                }
                else {

                    sb.Append(", " + (scriptList[i]).ToString());
        
                }
            }  

            return sb.ToString();
        }

        /// <summary>
        /// Chooses a receiving and a sending script set, then applies each to the side that matches
        /// the sync direction. Cases in order: a scope without its own model uses OriginScope on
        /// both and rejects forced or backup-restore sync; forced initial sync uses
        /// DestinationScopeForcedInitialSync to receive and rejects backup-restore; backup-restore
        /// receives BackupRestoreScope and sends only the description; every other case receives
        /// DestinationScope and sends OriginScope.
        /// </summary>
        private void ApplyScopeWhenDatabaseInitializationRequired(ISyncDatabase _localDatabaseInstance, ISyncDatabase _remoteDatabaseInstance)
        {
            DebugWriter.MarkMethodEntry(DebugCategories.dbsync);
     
            ScriptType[] scriptForReceivingDatabase = null;
            ScriptType[] scriptForSendingDatabase = null;

            // Checked before the forced and backup-restore flags, so for such a scope either flag
            // raises an exception rather than selecting a script pair.
            if (ScopeActionManager.IsScopeWithOwnScopeModel(_currentScope, _dataSyncRequest.LocalSiteVersion) == false)
            {
                DebugWriter.WriteLine(DebugCategories.dbsync, "ScopeActionManager.IsOrSimilarToLegacyJallavikScope=False");

                if (_dataSyncRequest.ForceInitialSync == true || _dataSyncRequest.SyncScopeProvider == SyncScopeProvider.BackupRestoreSync)
                {
                    throw new InvalidDatabaseSyncConfigurationException("The selected sync scope cannot be run with EWS configured for Forced Initial sync OR Backup Restore sync.");
                }
                scriptForReceivingDatabase = Utility.OriginScope;
                scriptForSendingDatabase = Utility.OriginScope;
            }
            else if (_dataSyncRequest.ForceInitialSync == true)
            {
                // Here the scope has its own model, so forced initial sync is allowed unless
                // combined with backup-restore.
                DebugWriter.WriteLine(DebugCategories.dbsync, "_dataSyncRequest.ForceInitialSync = TRUE");

                if (_dataSyncRequest.SyncScopeProvider == SyncScopeProvider.BackupRestoreSync)
                {
                    throw new InvalidServiceConfigurationException("EWS cannot be configured for Forced Initial sync AND Backup Restore sync at the same time.");
                }
                scriptForReceivingDatabase = Utility.DestinationScopeForcedInitialSync;
                scriptForSendingDatabase = Utility.OriginScope;
            }
            else if (_dataSyncRequest.SyncScopeProvider == SyncScopeProvider.BackupRestoreSync)
            {
                DebugWriter.WriteLine(DebugCategories.dbsync, "_dataSyncRequest.SyncScopeProvider == SyncScopeProvider.BackupRestoreSync");

                // The sending side only receives a description refresh; it is not fully
                // provisioned in this case.
                scriptForReceivingDatabase = Utility.BackupRestoreScope;
                scriptForSendingDatabase = Utility.DescriptionOnly;
            }
            else
            {
                DebugWriter.WriteLine(DebugCategories.dbsync, "_dataSyncRequest.SyncScopeProvider != SyncScopeProvider.BackupRestoreSync");

                // Default pairing for a normal initial sync of a scope with its own model.
                scriptForReceivingDatabase = Utility.DestinationScope;
                scriptForSendingDatabase = Utility.OriginScope;
            }


            DebugWriter.WriteLine(DebugCategories.dbsync, "scriptForReceivingDatabase = " + GetScriptTypeDetails(scriptForReceivingDatabase));
            DebugWriter.WriteLine(DebugCategories.dbsync, "scriptForSendingDatabase = " + GetScriptTypeDetails(scriptForSendingDatabase));


            // Placed after the pair is chosen and before both ApplyScope calls, so the chosen pair
            // is checked against the request before either database is touched.
            DataLossProtector.CheckAgainstPotentialUnintendedDataLoss(scriptForReceivingDatabase, scriptForSendingDatabase, _dataSyncRequest);
             
           
            // The receiving script goes to whichever database takes in data. Bidirectional and
            // ReceiveFromRemote put it on the local database and the sending script on the remote
            // one.
            if( _dataSyncRequest.Direction == Direction.Bidirectional || 
                 _dataSyncRequest.Direction == Direction.ReceiveFromRemote
                )
            {
                TaskParallelizer.ExecuteInParallel(
                       () =>
                       {
                              LogProgressInfo(DataMessageResource.ProvisioningReceiving, _processor.LocalPosition);
                              _localDatabaseInstance.ApplyScope(scriptForReceivingDatabase);

                              DebugWriter.WriteLine(
                                    DebugCategories.dbsync, 
                                    "[1] Executed: _localDatabaseInstance.ApplyScope(scriptForReceivingDatabase), scriptForReceivingDatabase=" 
                                    + GetScriptTypeDetails(scriptForReceivingDatabase)
                              );
                       }
                       ,
                       () =>
                       {
                              LogProgressInfo(DataMessageResource.ProvisioningSending, _processor.RemotePosition);
                              _remoteDatabaseInstance.ApplyScope(scriptForSendingDatabase);

                              DebugWriter.WriteLine(
                                   DebugCategories.dbsync, 
                                   "[1] Executed: _remoteDatabaseInstance.ApplyScope(scriptForSendingDatabase), scriptForSendingDatabase=" 
                                   + GetScriptTypeDetails(scriptForSendingDatabase)
                              );
                       }
                       
                       , TaskCreationOptions.PreferFairness
                 );
                
            }
            else
            {
                // Every other Direction value swaps the roles: the local database gets the sending
                // script and the remote one the receiving script.
                TaskParallelizer.ExecuteInParallel(

                       () =>
                       {
                              LogProgressInfo(DataMessageResource.ProvisioningSending, _processor.LocalPosition);
                              _localDatabaseInstance.ApplyScope(scriptForSendingDatabase);

                              DebugWriter.WriteLine(
                                   DebugCategories.dbsync, 
                                   "[2] Executed: _localDatabaseInstance.ApplyScope(scriptForSendingDatabase), scriptForSendingDatabase=" 
                                   + GetScriptTypeDetails(scriptForSendingDatabase)
                                );
                       }
                       ,
                       () =>
                       {
                              LogProgressInfo(DataMessageResource.ProvisioningReceiving, _processor.RemotePosition);
                              _remoteDatabaseInstance.ApplyScope(scriptForReceivingDatabase);

                              DebugWriter.WriteLine(
                                    DebugCategories.dbsync, 
                                    "[2] Executed: _remoteDatabaseInstance.ApplyScope(scriptForReceivingDatabase), scriptForReceivingDatabase=" 
                                    + GetScriptTypeDetails(scriptForReceivingDatabase)
                              );
                       }
                       
                       , TaskCreationOptions.PreferFairness
                 );
                
            }

        }

        /// <summary>
        /// Both databases get OriginScope whatever the direction. The Sending and Receiving
        /// progress messages only label the local and remote side; they do not change the scripts.
        /// </summary>
        private void ApplyScopeForNonMasterSyncModels(ISyncDatabase _localDatabaseInstance, ISyncDatabase _remoteDatabaseInstance)
        {
            DebugWriter.WriteLine(DebugCategories.dbsync, "ScopeIsParallelSyncModel()");

            TaskParallelizer.ExecuteInParallel(

                () =>
                {
                    LogProgressInfo(DataMessageResource.ProvisioningSending, _processor.LocalPosition);
                    _localDatabaseInstance.ApplyScope(Utility.OriginScope);
                    DebugWriter.WriteLine(DebugCategories.dbsync, "[3] Executed: _localDatabaseInstance.ApplyScope(Utility.OriginScope)");

                }
                ,
                () =>
                {
                    LogProgressInfo(DataMessageResource.ProvisioningReceiving, _processor.RemotePosition);
                    _remoteDatabaseInstance.ApplyScope(Utility.OriginScope);
                    DebugWriter.WriteLine(DebugCategories.dbsync, "[3] Executed: _remoteDatabaseInstance.ApplyScope(Utility.OriginScope)");

                }
                , TaskCreationOptions.PreferFairness
            );
        }

        /// <summary>
        /// Runs only when the two scope tables differ. Bidirectional sync copies the remote scope
        /// name and table onto the local database. Every other direction, ReceiveFromRemote
        /// included, copies the local name and table onto the remote database.
        /// </summary>
        private void HandleScopeTableUpdate(ISyncDatabase _localDatabaseInstance, ISyncDatabase _remoteDatabaseInstance, SyncServerData _localServerConfig, SyncServerData _remoteServerConfig)
        {
            if (IsValidScopeTableExists(_localServerConfig.ScopeTable, _remoteServerConfig.ScopeTable) == false)
            {
                DebugWriter.WriteLine(DebugCategories.dbsync, "!IsValidScopeTableExists() == true");
                _processor.Manager.WriteLineFormat(
                     DataMessageResource.ScopeTableNotMatched,
                     ConvertStringArrayToString(_localServerConfig.ScopeTable),
                     ConvertStringArrayToString(_remoteServerConfig.ScopeTable)
                );
                // Progress is reported against the local position even when the remote database is
                // the one updated.
                LogProgressInfo(DataMessageResource.ReconfigureScope, _processor.LocalPosition);
                if (_dataSyncRequest.Direction == Direction.Bidirectional)
                {
                    _localDatabaseInstance.UpdateScopeTable(_remoteServerConfig.ScopeName, _remoteServerConfig.ScopeTable);
                    DebugWriter.WriteLine(DebugCategories.dbsync, "Executed: _localDatabaseInstance.UpdateScopeTable(_remoteServerConfig.ScopeName, _remoteServerConfig.ScopeTable)");

                }
                else
                {
                    _remoteDatabaseInstance.UpdateScopeTable(_localServerConfig.ScopeName, _localServerConfig.ScopeTable);
                    DebugWriter.WriteLine(DebugCategories.dbsync, "Executed: _remoteDatabaseInstance.UpdateScopeTable(_remoteServerConfig.ScopeName, _remoteServerConfig.ScopeTable)");
                }
            }
        }

        /// <summary>
        /// True only when both arrays are non-null and non-empty, have equal length and match
        /// element by element ignoring case. Example: ["Orders"] and ["ORDERS"] give true, while
        /// ["Orders","Items"] and ["items","orders"] give false because order matters.
        /// </summary>
        private bool IsValidScopeTableExists(string[] localScopeTable, string[] remoteScopeTable)
        {
            bool _retVal = false;
            if (localScopeTable != null && localScopeTable.Length > 0 && remoteScopeTable != null && remoteScopeTable.Length > 0)
            {
                if (localScopeTable.Length == remoteScopeTable.Length)
                {
                    for (int i = 0; i < localScopeTable.Length; i++)
                    {
                        if (localScopeTable[i].ToLower() != remoteScopeTable[i].ToLower())
                        {
                            _retVal = false;
                            break;
                        }

                        // Set after each matching pair; a mismatch sets false and breaks, so the
                        // last assignment decides. Arrays that fail the guards above never enter
                        // the loop and leave the result false.
                        _retVal = true;
                    }
                }
            }
            return _retVal;
        }

        private string ConvertStringArrayToString(string[] arr)
        {
            // Uses "," without a space, e.g. ["A","B"] gives "A,B", unlike the ", " separator of
            // GetScriptTypeDetails.
            return string.Join<string>(",", arr);
        }

        /// <summary>
        /// msg is a format string whose {0} receives value, e.g. a local or remote position. The
        /// text is written into the manager's single DataSyncEventArgs instance before the progress
        /// event is raised, and both parallel actions of each path call this method on that same
        /// instance.
        /// </summary>
        private void LogProgressInfo(string msg, object value)
        {
            _processor.Manager.DataSyncEventArgs.Log = string.Format(msg, value);
            _processor.Manager.RaiseSessionProgress(_processor.Manager.DataSyncEventArgs);
        }
    }
}
