/*
 * Runs one database synchronization for a single scope between a local database and a remote one,
 * then gathers its statistics. ProcessSync sets up both sides, checks their server configurations
 * and backs them up if asked. It prepares scope descriptions where needed and builds a
 * SyncOrchestrator, then calls RunDatabaseSync once, or twice as one-way passes. RunDatabaseSync
 * adds each pass's change counts to the instance counters, which later feed the log text, a
 * DataSyncStatistics record and the per-scope lookup. The finally block always disposes the
 * providers and finalizes the session with the HasError flag.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading.Tasks;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Framework
{
	/// <summary>
	/// Runs one scope per ProcessSync call and keeps the change counters, server configurations and
	/// result log in instance fields between the steps of that call.
	/// </summary>
	public class DBSyncProcessor : IDBSyncTasksClient
	{
		/// <summary>
		/// Six running change counters, summed over every Synchronize pass of the current call and
		/// set back to zero after a successful call.
		/// </summary>
		private int _downloadTotal;
		private int _downloadApplied;
		private int _downloadFailed;
		private int _uploadTotal;
		private int _uploadApplied;
		private int _uploadFailed;
		/// <summary>
		/// Result of the latest Synchronize call, read by RunDatabaseSync to add to the counters.
		/// </summary>
		private SyncOperationStatistics _operationStatistics;
		private LocalDatabase _localDatabaseInstance;
		private ISyncDatabase _remoteDatabaseInstance;
		/// <summary>
		/// Read by ProcessSync right after the initializers run, so both configurations must be set
		/// through the LocalServerConfig and RemoteServerConfig setters by then.
		/// </summary>
		private SyncServerData _localServerConfig;
		private SyncServerData _remoteServerConfig;
		private DataSyncStatistics _dataSyncStatistics;

		// Custom Stats required for sync info insert in SiteSyncSession
		private bool _hasError = true;
		private Dictionary<string, object> _customStatisticsLookUp = new Dictionary<string, object>();

		// Collection holding the Statistics of all successful synchronizations
		private Dictionary<string, DataSyncStatistics> _dataSyncStatisticsLookUp = new Dictionary<string, DataSyncStatistics>();

		// Session or Instance Time
		private DateTime _startTime = DateTime.UtcNow;

		/// <summary>
		/// Built with this processor and supplies the providers and the orchestrator progress and
		/// state handlers.
		/// </summary>
		private DBSyncEventHandler _eventHandler;
		private DataSyncManager _manager;
		private ConnectionMode _connectionMode = ConnectionMode.Web;
		private StringBuilder _resultBuilder = new StringBuilder();
		private string _localPosition = "";
		private string _remotePosition = "";
		/// <summary>
		/// Filled by the static DbSyncProviderProxy.ExceptionThrownEvent while a pass runs and used
		/// to choose which exception RunDatabaseSync throws.
		/// </summary>
		private List<Exception> _internalExceptions = new List<Exception>();

		public DBSyncProcessor(DataSyncManager manager)
		{
			_resultBuilder.Length = 0;
			_manager = manager;
			_eventHandler = new DBSyncEventHandler(this);
			_internalExceptions.Clear();
		}

		/// <summary>
		/// Returns the statistics for currentScope and also stores them in
		/// DataSyncStatisticsLookUp; any failure is logged and rethrown after the finally block
		/// disposes the providers and finalizes the session.
		/// </summary>
		public DataSyncStatistics ProcessSync(DataSyncRequest dataSyncRequest, string currentScope = "jallavik", ConnectionMode connectionMode = ConnectionMode.Web)
		{
			DebugWriter.WriteLine("dbsync", ">>>>>>>>>><<<<<<<<<<********** Entered **********<<<<<<<<<<>>>>>>>>>>");

			_connectionMode = connectionMode;
			// Stays true unless every step up to the server index update succeeds, so a failed
			// call reports HasError as true.
			_hasError = true;

			Utility.ValidateConfiguration(_manager.ReleaseVersion);

			_manager.WriteLineFormat(DataMessageResource.LogHeadFormat, _manager.ReleaseVersion,
				dataSyncRequest.Direction, Utility.GetResolutionPolicy(dataSyncRequest.ConflictPolicy),
				currentScope, _connectionMode, dataSyncRequest.SyncScopeProvider,
				Utility.GetAllScopeFilters(dataSyncRequest.OptionalScopeFilters));

			LocalDatabaseInitializer localInitializer = null;
			RemoteDatabaseInitializer remoteInitializer = null;
			IDisposable remoteProvider = null;
			DbSyncProvider localProvider = null;
			DBSyncSessionFinalizer sessionFinalizer;
			DebugWriter.WriteLine("dbsync", "Creating localDatabase instance");

			localInitializer = new LocalDatabaseInitializer(this, dataSyncRequest, currentScope);
			remoteInitializer = new RemoteDatabaseInitializer(this, dataSyncRequest, currentScope);

			try
			{
				localInitializer.Initialize();
				_localDatabaseInstance = localInitializer.LocalDatabaseInstance;

				remoteInitializer.Initialize();
				_remoteDatabaseInstance = remoteInitializer.RemoteDatabaseInstance;

				// Checking first what version is hitting the site vs the versions of the scopes
				// but only need to do this if it is first sync, without this it could potentially
				// throw optimatic error due to syncing scopes that do not exist in master db (v8.6 and v9)
				Utility.ValidateServer(_localServerConfig, _remoteServerConfig, _manager.ReleaseVersion, dataSyncRequest.SyncScopeProvider);
				DebugWriter.WriteLine("dbsync", "Completed Utility.ValidateServer()");

				//if not v6, then throw below exception if any of the servers is new (blank database) and the other end is configured
				if (!_localServerConfig.NeedsScope && !_remoteServerConfig.NeedsScope
					&& dataSyncRequest.SyncScopeProvider != SyncScopeProvider.FilteringProvider
					&& (_localServerConfig.MaxIndex != _remoteServerConfig.MaxIndex))
				{
					throw new Exception(string.Format(DataMessageResource.InvalidMaxIndex, _localServerConfig.MaxIndex, _remoteServerConfig.MaxIndex));
				}
				// A backup is taken when either side asks for one, and DoBackup picks which side
				// or sides by direction.
				if (_localServerConfig.ConfigData.BackupOption > 0 || _remoteServerConfig.ConfigData.BackupOption > 0)
				{
					DoBackup(_localDatabaseInstance, _remoteDatabaseInstance, dataSyncRequest.Direction);
					DebugWriter.WriteLine("dbsync", "Completed DoBackup()");
				}

				ScopeDescriptionHelper scopeDescriptionHelper = new ScopeDescriptionHelper(this, dataSyncRequest, currentScope);

				//In case of New Site or New Database setup this need to be executed for creating the right scope initialization
				//the local site has no scope, but remote site does have it
				if (ScopeDescriptionHelper.DatabaseInitializationRequired(dataSyncRequest, _localServerConfig, _remoteServerConfig))
				{
					DebugWriter.WriteLine("dbsync", "[1] Going to: ApplyScopeDescription() because: ScopeDescriptionHelper.DatabaseInitializationRequired()=TRUE");

					scopeDescriptionHelper.ApplyScopeDescription(_localDatabaseInstance, _remoteDatabaseInstance, _localServerConfig, _remoteServerConfig, true);
				}
				else if (ScopeDescriptionHelper.ScopeDescriptionUpdateRequired(_localServerConfig, _remoteServerConfig))
				{
					DebugWriter.WriteLine("dbsync", "[2] Going to: ApplyScopeDescription() because: ScopeDescriptionHelper.ScopeDescriptionUpdateRequired()=TRUE");

					scopeDescriptionHelper.ApplyScopeDescription(_localDatabaseInstance, _remoteDatabaseInstance, _localServerConfig, _remoteServerConfig, false);
				}

				DebugWriter.WriteLine("dbsync", "Completed ApplyScopeDescription()");

				// Progress work is first counted as the number of scope tables and is later reset
				// to 100 of 100 when logging finishes.
				_manager.DataSyncEventArgs.TotalWork = _localServerConfig.ScopeTable.Length;

				// The local provider is always opened in Direct mode, while the remote one uses
				// the requested connection mode.
				localProvider = _eventHandler.GetDBProvider(_localDatabaseInstance, ConnectionMode.Direct, false) as DbSyncProvider;

				DebugWriter.WriteLine("dbsync", "Got local database DbSyncProvider");

				// In v9.x, we no longer use the Proxy for local DB Sync...
				remoteProvider = _eventHandler.GetDBProvider(_remoteDatabaseInstance, _connectionMode, false);

				DebugWriter.WriteLine("dbsync", "Got remote database DbSyncProvider");

				SyncOrchestrator agent = new SyncOrchestrator();

				agent.LocalProvider = localProvider;
				// The cast must match the remote provider type; with "as", a mismatch gives a null
				// remote provider.
				if (_connectionMode == ConnectionMode.Direct)
				{
					agent.RemoteProvider = remoteProvider as DbSyncProvider;
				}
				else
				{
					agent.RemoteProvider = remoteProvider as DbSyncProviderProxy;
				}

				// The same three conditions select the server index update after the sync.
				bool isFirstSync = _localServerConfig.NeedsScope || _remoteServerConfig.NeedsScope ||
					dataSyncRequest.SyncScopeProvider == SyncScopeProvider.FilteringProvider;

				agent.Direction = Utility.GetDirectionOrder(dataSyncRequest.Direction, dataSyncRequest, currentScope, isFirstSync);

				// only scopes with a master database (v9.20+) and only check these scopes if it is new or changing it's DbSchema
				if (isFirstSync && ScopeActionManager.IsPrimaryScopeInModelOutsideMasterModel(currentScope, dataSyncRequest.LocalSiteVersion))
				{
					if (agent.Direction == SyncDirectionOrder.DownloadAndUpload 
						|| agent.Direction == SyncDirectionOrder.UploadAndDownload)
					{
						if (dataSyncRequest.ConflictPolicy == ConflictPolicy.SourceWins)
						{
							DebugWriter.WriteLine("dbsync", "isFirstSync=TRUE and ConflictPolicy=SourceWins.");
							DebugWriter.WriteLine("dbsync", "Running upload sync first.");

							agent.Direction = SyncDirectionOrder.Upload;
							RunDatabaseSync(localProvider, remoteProvider, agent);

							DebugWriter.WriteLine("dbsync", "Running download sync second.");

							agent.Direction = SyncDirectionOrder.Download;
							RunDatabaseSync(localProvider, remoteProvider, agent);
						}
						else
						{
							DebugWriter.WriteLine("dbsync", "isFirstSync=TRUE and ConflictPolicy=DestinationWins.");
							DebugWriter.WriteLine("dbsync", "Running download sync first.");

							agent.Direction = SyncDirectionOrder.Download;
							RunDatabaseSync(localProvider, remoteProvider, agent);

							DebugWriter.WriteLine("dbsync", "Running upload sync second.");

							agent.Direction = SyncDirectionOrder.Upload;
							RunDatabaseSync(localProvider, remoteProvider, agent);
						}
					}
					else
					{
						RunDatabaseSync(localProvider, remoteProvider, agent);
					}
				}
				else
				{
					RunDatabaseSync(localProvider, remoteProvider, agent);
				}

				var endTime = DateTime.UtcNow;
				// Elapsed time runs from _startTime, which is set when the instance is created,
				// not when this call starts.
				_manager.WriteLine(ProgressArgumentParser.ParseStageStatistics(_startTime, endTime, _downloadApplied, _downloadFailed, _downloadTotal, _uploadApplied, _uploadFailed, _uploadTotal));

				if (_localServerConfig.NeedsScope || _remoteServerConfig.NeedsScope ||
					dataSyncRequest.SyncScopeProvider == SyncScopeProvider.FilteringProvider)
				{
					if (ScopeActionManager.IsScopeWithOwnScopeModel(currentScope, dataSyncRequest.LocalSiteVersion))
					{
						_manager.ScopeInitializing = true;
						ServerIndexUpdater serverIndexUpdater = new ServerIndexUpdater(this, _localDatabaseInstance, _remoteDatabaseInstance);
						serverIndexUpdater.UpdateServer(dataSyncRequest, _localServerConfig, _remoteServerConfig, currentScope);
					}
				}

				// Cleared before logging, so a failure while logging the result still counts as
				// success.
				_hasError = false;

				//Log the sync statistics
				try
				{
					LogSyncStatistics(dataSyncRequest, currentScope, endTime);
					_manager.DataSyncEventArgs.CompletedWork = 100;
					_manager.DataSyncEventArgs.TotalWork = 100;
					_manager.DataSyncEventArgs.Log = _resultBuilder.ToString();
					_manager.RaiseSessionProgress(_manager.DataSyncEventArgs);
				}
				catch (Exception e)
				{
					ConsoleWriter.WriteLine(e);
				}

				_dataSyncStatistics = new DataSyncStatistics(
					currentScope,
					_localServerConfig.MinActiveRowVersion,
					_remoteServerConfig.MinActiveRowVersion,
					_uploadApplied,
					_uploadFailed,
					_uploadTotal,
					_downloadApplied,
					_downloadFailed,
					_downloadTotal);
				// Add throws if currentScope was already recorded on this instance, so each scope
				// can be stored once per processor.
				_dataSyncStatisticsLookUp.Add(currentScope, _dataSyncStatistics);

				// Reset so that a later call on the same instance starts counting from zero.
				_downloadTotal = _downloadApplied = _downloadFailed = 0;
				_uploadTotal = _uploadApplied = _uploadFailed = 0;
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex);
				_manager.WriteLine(ex.ToString());
				throw;
			}
			finally
			{
				// Runs on both success and failure. "HasError" is set in the dictionary, so a
				// second call on the same instance overwrites it; _hasError is set back to true
				// at the start of each call.
				_customStatisticsLookUp["HasError"] = _hasError;
				// The providers are null if setup failed before they were created.
				if (localProvider != null)
				{
					localProvider.Dispose();
				}
				if (remoteProvider != null)
				{
					remoteProvider.Dispose();
				}

				// Runs on success and failure alike, using the custom statistics that carry
				// HasError.
				sessionFinalizer = new DBSyncSessionFinalizer(this, _localServerConfig, _remoteServerConfig, _customStatisticsLookUp);
				sessionFinalizer.FinalizeSession(currentScope, dataSyncRequest, _startTime);
			}

			return _dataSyncStatistics;
		}

		/// <summary>
		/// Appends one result line for this scope to _resultBuilder, whose text becomes the session
		/// log.
		/// </summary>
		private void LogSyncStatistics(DataSyncRequest dataSyncRequest, string currentScope, DateTime endTime)
		{
			// When either side had no scope, only one direction is reported: Upload uses the
			// upload counters and every other direction uses the download counters.
			if (_localServerConfig.NeedsScope || _remoteServerConfig.NeedsScope)
			{
				int applied;
				int failed;
				int total;

				if (dataSyncRequest.Direction == Direction.Upload)
				{
					total = _uploadTotal;
					applied = _uploadApplied;
					failed = _uploadFailed;
				}
				else
				{
					total = _downloadTotal;
					applied = _downloadApplied;
					failed = _downloadFailed;
				}
				_resultBuilder.AppendLine(string.Format(DataMessageResource.NeedsScopeSyncResult,
					_startTime.ConvertDateTimeUtcToClient(dataSyncRequest.SyncProfile.UserTimeZone),
					endTime.ConvertDateTimeUtcToClient(dataSyncRequest.SyncProfile.UserTimeZone),
					dataSyncRequest.Direction, applied, failed, total, currentScope));
			}
			else
			{
				// Otherwise both sets of counters are reported, with the template chosen by
				// direction; the verbatim string adds a backslash and the letter n, not a line
				// break.
				_resultBuilder
				.AppendLine(string.Format(Utility.RaisedResultTemplate(dataSyncRequest.Direction),
					_startTime.ConvertDateTimeUtcToClient(dataSyncRequest.SyncProfile.UserTimeZone),
					endTime.ConvertDateTimeUtcToClient(dataSyncRequest.SyncProfile.UserTimeZone),
					currentScope, _uploadApplied, _uploadFailed, _uploadTotal,
					_downloadApplied, _downloadFailed, _downloadTotal) + @"\n");
			}
		}

		/// <summary>
		/// Handlers are attached for this pass only and removed in finally, so calling this twice
		/// with the same orchestrator, as the split first sync does, does not fire each handler
		/// twice.
		/// </summary>
		private void RunDatabaseSync(DbSyncProvider localProvider, object remoteProvider, SyncOrchestrator orchestrator)
		{
			try
			{
				DebugWriter.WriteLine("dbsync", "******************************* Started Actual DB Sync *******************************");
				orchestrator.SessionProgress += _eventHandler.Orchestrator_SessionProgress;
				orchestrator.StateChanged += _eventHandler.Orchestrator_StateChanged;
				// A static event, so errors raised by the proxy are gathered here while
				// Synchronize runs.
				DbSyncProviderProxy.ExceptionThrownEvent += DbSyncProviderProxy_ExceptionThrownEvent;
				LogProgressInfo(DataMessageResource.SynchronizingRows);
				_operationStatistics = orchestrator.Synchronize();

				DebugWriter.WriteLine("dbsync", "Completed orchestrator.Synchronize()");
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex);

				// With no gathered exceptions the original one is rethrown; with one, that
				// exception is thrown instead.
				if (_internalExceptions.Count == 0)
				{
					throw;
				}
				else if (_internalExceptions.Count == 1)
				{
					throw _internalExceptions[0];
				}
				else if (_internalExceptions.Count > 1)
				{
					// Several gathered exceptions are joined into one message such as "Exception
					// 1: ..., Exception 2: ..." and thrown together.
					var exceptionBuilder = new StringBuilder();
					for (int i = 0; i < _internalExceptions.Count; i++)
					{
						if (i == 0)
						{
							exceptionBuilder.AppendFormat("Exception {0}: {1}", i + 1, _internalExceptions[i].ToString());
						}
						else
						{
							exceptionBuilder.AppendFormat(", Exception {0}: {1}", i + 1, _internalExceptions[i].ToString());
						}
					}
					throw new MultipleDatabaseSyncException(exceptionBuilder.ToString());
				}
			}
			finally
			{
				DebugWriter.WriteLine("dbsync", "******************************* Completed Actual DB Sync *******************************");
				orchestrator.SessionProgress -= _eventHandler.Orchestrator_SessionProgress;
				orchestrator.StateChanged -= _eventHandler.Orchestrator_StateChanged;
				DbSyncProviderProxy.ExceptionThrownEvent -= DbSyncProviderProxy_ExceptionThrownEvent;
				_eventHandler.UnRegisterEvents(localProvider);
				// The remote provider is cast to DbSyncProviderProxy, so in Direct mode this call
				// gets null.
				_eventHandler.UnRegisterEvents(remoteProvider as DbSyncProviderProxy);
			}

			// Only reached when Synchronize returned; the counts are added, not assigned, so two
			// passes sum up, for example an upload pass of 10 and a download pass of 4 give upload
			// 10 and download 4.
			if (_operationStatistics != null)
			{
				_downloadTotal += _operationStatistics.DownloadChangesTotal;
				_downloadFailed += _operationStatistics.DownloadChangesFailed;
				_downloadApplied += _operationStatistics.DownloadChangesApplied;
				_uploadTotal += _operationStatistics.UploadChangesTotal;
				_uploadFailed += _operationStatistics.UploadChangesFailed;
				_uploadApplied += _operationStatistics.UploadChangesApplied;
			}

		}
		/// <summary>
		/// Collects each exception the proxy reports during a pass for RunDatabaseSync to rethrow.
		/// </summary>
		private void DbSyncProviderProxy_ExceptionThrownEvent(Exception thrownException)
		{
			_internalExceptions.Add(thrownException);
		}
		/// <summary>
		/// Sends msg as the current log text in a progress event, reusing the manager's shared
		/// event arguments.
		/// </summary>
		private void LogProgressInfo(string msg)
		{
			_manager.DataSyncEventArgs.Log = msg;
			_manager.RaiseSessionProgress(_manager.DataSyncEventArgs);
		}
		/// <summary>
		/// Backs up the side that will receive changes: the remote side for Upload, the local side
		/// for Download, and both in parallel for any other direction; the parameters hide the
		/// fields of the same names.
		/// </summary>
		public void DoBackup(LocalDatabase _localDatabaseInstance, ISyncDatabase _remoteDatabaseInstance, Direction direction)
		{
			switch (direction)
			{
				case Direction.Upload:
					_remoteDatabaseInstance.Backup();
					break;
				case Direction.Download:
					_localDatabaseInstance.Backup();
					break;
				default:
					TaskParallelizer.ExecuteInParallel(() =>
					{
						_localDatabaseInstance.Backup();
					}, () =>
					{
						_remoteDatabaseInstance.Backup();
					}, TaskCreationOptions.PreferFairness, true);
					break;
			}
		}
		#region DBSyncProcesor Property
		public DataSyncManager Manager
		{
			get { return _manager; }
		}

		public SyncServerData LocalServerConfig
		{
			get { return _localServerConfig; }
			set { _localServerConfig = value; }
		}
		public SyncServerData RemoteServerConfig
		{
			get { return _remoteServerConfig; }
			set { _remoteServerConfig = value; }
		}

		public ConnectionMode ConnectionModeValue
		{
			get { return _connectionMode; }
			set { _connectionMode = value; }
		}

		public string LocalPosition
		{
			get { return _localPosition; }
			set { _localPosition = value; }
		}
		public string RemotePosition
		{
			get { return _remotePosition; }
			set { _remotePosition = value; }
		}

		/// <summary>
		/// Collection holding the Statistics of all successful synchronizations
		/// </summary>
		public Dictionary<string, DataSyncStatistics> DataSyncStatisticsLookUp
		{
			get { return _dataSyncStatisticsLookUp; }
		}

		/// <summary>
		/// Returns _localDatabaseInstance
		/// </summary>
		public LocalDatabase LocalDatabaseInstance
		{
			get { return _localDatabaseInstance; }
		}

		/// <summary>
		/// A later ProcessSync call replaces this value with the local initializer's instance.
		/// </summary>
		public void SetLocalDatabaseInstanceForUnitTest(LocalDatabase instance)
		{
			this._localDatabaseInstance = instance;
		}

		/// <summary>
		/// Returns _remoteDatabaseInstance
		/// </summary>
		public ISyncDatabase RemoteDatabaseInstance
		{
			get { return _remoteDatabaseInstance; }
		}

		#endregion
	}
}
