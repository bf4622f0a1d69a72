using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Configuration;
using Jallavik.Sync.Entities;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using System.Data;
using System.Threading;

namespace Jallavik.DbSync.Framework {
	/// <summary>
	/// Sync endpoint reached through the WCF DataSyncService client; the service holds the session
	/// state on the remote side.
	/// </summary>
	internal class RemoteDatabase : ISyncDatabase, IDisposable {
		private Jallavik.DbSync.Framework.DataSyncService.DataSyncServiceClient _syncServiceClient;
		private SyncSessionData _syncSessionData;
		private DataSyncRequest _dataSyncRequest;
		private DbSyncProviderProxy _providerProxy;
		
		private bool _closed;
		private string _connectionString = string.Empty;
		#region Constructors

		internal RemoteDatabase(DataSyncRequest syncRequest, Position position = Position.RemoteDatabase, 
			string currentScope = "jallavik") {
			_dataSyncRequest = syncRequest;
			_syncSessionData = new SyncSessionData();
			this._syncSessionData.LocalSiteVersion = syncRequest.LocalSiteVersion;
			this._syncSessionData.SyncScopeProvider = syncRequest.SyncScopeProvider;
			this._syncSessionData.ConflictPolicy = syncRequest.ConflictPolicy;
			this._syncSessionData.Direction = syncRequest.Direction;
			this._syncSessionData.Version = syncRequest.Version;
			this._syncSessionData.IsInitialSync = syncRequest.IsInitialSync;
			this._syncSessionData.ForceInitialSync = syncRequest.ForceInitialSync;
			this._syncSessionData.ScopeName = currentScope;
			this._syncSessionData.OptionalScopeFilters = syncRequest.OptionalScopeFilters;
			if (position == Position.LocalDatabase)
				_syncSessionData.ConnectionString = syncRequest.LocalConnectionString;
			else
				_syncSessionData.ConnectionString = syncRequest.RemoteConnectionString;
				_syncSessionData.Version = syncRequest.Version;
				_syncSessionData.ConflictPolicy = syncRequest.ConflictPolicy;
			// The service session is opened in the constructor, so constructing this object
			// already requires the remote service to be reachable.
			InitProxy();
		}

		#endregion

		
		public object GetSyncProvider(bool isPreviewSync) {
			// Returns the previous proxy, or null, when the service declines to set one up.
			if (_syncServiceClient.SetupSyncProxy())
				_providerProxy = new DbSyncProviderProxy(_syncServiceClient, _dataSyncRequest, isPreviewSync);
			return _providerProxy;
		}

		public void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries) {
			this._syncServiceClient.UpdateServerId(serverIndex, maxIndex, resetMaxEntries);
		}

		/// <summary>
		/// Idempotent: the closed flag is set in finally, so a failed cleanup is not retried by
		/// Dispose.
		/// </summary>
		internal virtual void Close(Dictionary<string, object> param) {
			if (this._closed) {
				return;
			}

			try {
				if (this._syncServiceClient != null) {
					// Call the Cleanup method on the service
					this._syncServiceClient.Cleanup(param);

					// Shutdown the proxy.  This shuts down the transport and the transport listeners.
					ICommunicationObject dispatcher = this._syncServiceClient;
					if (dispatcher != null) {
						try {
							dispatcher.Close();
						}
						catch (TimeoutException) {
							// Close can throw on a faulted or slow channel; Abort tears it down
							// without further communication.
							dispatcher.Abort();
						}
						catch (CommunicationException) {
							dispatcher.Abort();
						}
					}
					_syncServiceClient = null;
				}
				if (this._providerProxy != null) {
					this._providerProxy.Dispose();
					this._providerProxy = null;
				}
			}
			finally {
				this._closed = true;
			}
		}

		internal void InitProxy() {
			try {
				bool useExternalUrl = false;
				// Without a remote URL the client uses the endpoint from configuration; otherwise
				// the URL is normalised and bound with the defaultDbSyncClientBinding setting.
				if (String.IsNullOrEmpty(_dataSyncRequest.RemoteServiceUrl)) {
					_syncServiceClient = new Jallavik.DbSync.Framework.DataSyncService.DataSyncServiceClient();
				}
				else {
					_dataSyncRequest.RemoteServiceUrl = ServerUrlParser.GetDataSyncServiceUrl(_dataSyncRequest.RemoteServiceUrl);
					ConsoleWriter.WriteLine(WriterCategories.Join("dbsync"), string.Format("RemoteServiceUrl={0} for creating new DataSyncServiceClient", _dataSyncRequest.RemoteServiceUrl));
					_syncServiceClient = new Jallavik.DbSync.Framework.DataSyncService.DataSyncServiceClient(
						ConfigurationManager.AppSettings["defaultDbSyncClientBinding"],
						new EndpointAddress(_dataSyncRequest.RemoteServiceUrl));
					useExternalUrl = true;
				}
				BasicSyncProfile saveSyncProfile = null;
				// Only requests sent to an explicit URL with a profile of a type derived from
				// BasicSyncProfile are stripped before Initialize.
				bool restoreProfile = useExternalUrl && _dataSyncRequest.SyncProfile != null && _dataSyncRequest.SyncProfile.GetType() != typeof(BasicSyncProfile);
				if (restoreProfile) {
					// save sync profile and reset it to avoid serializing a sync profile type derived from,
					// but not of the BasicSyncProfile type the service client is comfortable with.
					saveSyncProfile = _dataSyncRequest.SyncProfile.Clone(_dataSyncRequest.SyncProfile.RequestState) as BasicSyncProfile;

					DebugWriter.WriteLine(WriterCategories.Join("strategies", "warning"), string.Format("DataSyncRequest.SyncProfile with type '{0}' is NOT of type BasicSyncProfile. Setting this to NULL so that eSync does not hang during serialization. The peer strategy will not contain the SyncProfile because of this condition.", _dataSyncRequest.SyncProfile.GetType().FullName));
					_dataSyncRequest.SyncProfile = null;
				}
				_syncServiceClient.Initialize(_syncSessionData, _dataSyncRequest);

				// now that the call had returned successfully without hanging, update our object with the good value.
				if (restoreProfile && saveSyncProfile != null) {
					_dataSyncRequest.SyncProfile = saveSyncProfile;
				}
			}
			catch (Exception ex) {
				ConsoleWriter.WriteLine(ex);
				throw;
			}
		}

		public void FinalizeSession(Dictionary<string, object> param) {
			this.Close(param);
		}

		public SyncServerData GetServerInfo() {
			return this._syncServiceClient.GetServerInfo();
		}

		public void Backup() {
			this._syncServiceClient.Backup();
		}

		public void Restore() {
			this._syncServiceClient.Restore();
		}

		public ConflictRowList GetConflictRows(Guid scopeId) {
			ConflictRowList rows = new ConflictRowList();
			rows.AddRange(this._syncServiceClient.GetConflictRows(scopeId));
			return rows;
		}

		public long RunDcc(ConflictRowList rows) {
			return this._syncServiceClient.RunDCC(rows);
		}

		public void ApplyScope(ScriptType[] scopeScript) {
			// the last argument tells whether the scope is applied in parallel mode
			this._syncServiceClient.ApplyScope(scopeScript, SyncScopeHandler.ScopeIsParallelSyncModel(this._dataSyncRequest.SyncScopeProvider, this._dataSyncRequest));

			// This next loop makes it so the call doesn't return until the Remote is done applying the scope.
			while (!this._syncServiceClient.IsScopeApplied())
			{
				// Polls every three seconds with no limit; a remote that never reports the scope
				// as applied blocks this call indefinitely.
				Thread.Sleep(3000);
			}
		}

        public void UpdateScopeTable(string scopeName,string[] scopeTable)
        {
            this._syncServiceClient.UpdateScopeTable(scopeName,scopeTable);
        }

		public object GetBulkInsertProvider(string syncTable, int index) {
			// Returns null when the service refuses the bulk-insert setup, so callers must check
			// for it.
			if (_syncServiceClient.SetupBulkInsertProxy(syncTable, index))
				return new BulkInsertProviderProxy(_syncServiceClient, _dataSyncRequest);
			else
				return null;
		}

		public DataSet GetRowCount() {
			return this._syncServiceClient.GetRowCount();
		}

		/// <summary>Releases resources held by service client.</summary>
		/// <remarks>
		/// Should the session not be considered "finalized", like when the calling code in DBSyncProcessor is 
		/// aborted upstream for some reason, then the service client must dispose its own single-instance resources
		/// manually, by itself, using its own "FinalizeSession' method.
		/// 
		/// This class is rarely usable directly, as it requires the caller to manually piece together parameters
		/// to send to this class to coordinate output and emulate the "DbSyncProcessor" in an manual way. Therefore,
		/// this class should rarely be instantiated directly on the calling code.
		/// </remarks>
		public void Dispose() {
			if (!_closed) {
				Close(null);
			}
		}
	}
}
