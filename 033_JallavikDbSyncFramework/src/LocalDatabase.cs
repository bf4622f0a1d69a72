using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.Contracts;
using Jallavik.Cms.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Jallavik.Sync.Entities;

namespace Jallavik.DbSync.Framework {
	/// <summary>
	/// Sync endpoint served in-process by a DataSyncProvider; used for the local side and, in local
	/// connection-string mode, for the remote side too.
	/// </summary>
	public class LocalDatabase : ISyncDatabase, IDisposable {
		private SyncSessionData _sessionData;
		private DataSyncProvider _dataSyncProvider;
		private DataSyncRequest _dataSyncRequest;
		private bool _sessionFinalized;

		/// <summary>
		/// position only chooses which connection string from the request feeds the session; every
		/// other session field is copied the same way for both positions.
		/// </summary>
		public LocalDatabase(DataSyncRequest syncRequest, Position position = Position.LocalDatabase, 
			string currentScope = "jallavik") {
			this._dataSyncRequest = syncRequest;
			this._sessionData = new SyncSessionData();
			this._sessionData.LocalSiteVersion = syncRequest.LocalSiteVersion;
			this._sessionData.SyncScopeProvider = syncRequest.SyncScopeProvider;
			this._sessionData.ConflictPolicy = syncRequest.ConflictPolicy;
			this._sessionData.Direction = syncRequest.Direction;
			this._sessionData.Version = syncRequest.Version;
			this._sessionData.IsInitialSync = syncRequest.IsInitialSync;
			this._sessionData.ForceInitialSync = syncRequest.ForceInitialSync;
			this._sessionData.ScopeName = currentScope;
			this._sessionData.OptionalScopeFilters = syncRequest.OptionalScopeFilters;
			if (position == Position.LocalDatabase)
				this._sessionData.ConnectionString = syncRequest.LocalConnectionString;
			else
				this._sessionData.ConnectionString = syncRequest.RemoteConnectionString;
			this._sessionData.Version = syncRequest.Version;
			this._sessionData.ConflictPolicy = syncRequest.ConflictPolicy;
			this._dataSyncProvider = new DataSyncProvider(this._sessionData, this._dataSyncRequest);
		}

		public object GetSyncProvider(bool isPreviewSync) {
			return this._dataSyncProvider.SetupProvider(this._sessionData);
		}

		public long RunDcc(ConflictRowList rows) {
			return this._dataSyncProvider.RunDCC(rows);
		}

		public void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries) {
			this._dataSyncProvider.UpdateServerId(serverIndex, maxIndex, resetMaxEntries);
		}

		/// <summary>
		/// Overwrites the shared session's table name and batch index, so each call replaces the
		/// previous bulk-insert target.
		/// </summary>
		public object GetBulkInsertProvider(string syncTable, int index) {
			this._sessionData.TableName = syncTable;
			this._sessionData.BatchIndex = index;
			return this._dataSyncProvider.SetupBulkInsertProvider(this._sessionData);
		}

		public DataSet GetRowCount() {
			return this._dataSyncProvider.GetRowCount();
		}

		/// <summary>
		/// The flag is set even if finalizing throws, so Dispose never tries to finalize a second
		/// time.
		/// </summary>
		public void FinalizeSession(Dictionary<string, object> param) {
			try {
				this._dataSyncProvider.FinalizeSession(param);
				
			}
			finally {
				this._sessionFinalized = true;
			}
		}

		public SyncServerData GetServerInfo() {
			return this._dataSyncProvider.GetServerInfo();
		}

		public void Backup() {
			this._dataSyncProvider.Backup();
		}

		public void Restore() {
			this._dataSyncProvider.Restore();
		}

		public ConflictRowList GetConflictRows(Guid scopeId) {
			return this._dataSyncProvider.GetConflictRows(scopeId);
		}

		public void ApplyScope(ScriptType[] scopeScript) {
			this._dataSyncProvider.ApplyScope(scopeScript, SyncScopeHandler.ScopeIsParallelSyncModel(_dataSyncRequest.SyncScopeProvider, _dataSyncRequest));
		}

		public void UpdateScopeTable(string scopeName, string[] scopeTable) {
			DebugWriter.MarkMethodEntry(WriterCategories.Join("dbsync", "warning"));
			this._dataSyncProvider.UpdateScopeTable(scopeName, scopeTable);
		}

		public DataSyncRequest SyncRequest {
			get { return this._dataSyncRequest; }
		}

		/// <summary>Releases resources held by data sync provider.</summary>
		/// <remarks>
		/// Should the session not be considered "finalized", like when the calling code in DBSyncProcessor is
		/// aborted upstream for some reason, then the data sync provider must dispose its own single-instance resources
		/// manually, by itself, using its own "FinalizeSession' method.
		/// 
		/// This class is rarely usable directly, as it requires the caller to manually piece together parameters
		/// to send to this class to coordinate output and emulate the "DbSyncProcessor" in an manual way. Therefore,
		/// this class should rarely be instantiated directly on the calling code.
		/// </remarks>
		public void Dispose() {
			// Passing null parameters forces the provider to release its resources when the normal
			// FinalizeSession call never happened.
			if (!this._sessionFinalized && this._dataSyncProvider != null) {
				// Force release all resources
				this._dataSyncProvider.FinalizeSession(null);
			}
		}
	}
}
