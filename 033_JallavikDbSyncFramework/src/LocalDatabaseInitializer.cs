/*
 * Builds the local side of a sync session and records its settings on the shared processor. It
 * opens a LocalDatabase on the local connection string and fetches its server data. It copies the
 * database version onto the request's sync profile, then derives the connection mode and both
 * position labels from that server's config. RemoteDatabaseInitializer reads the connection mode
 * set here, so Initialize must run before it.
 */
using System.Linq;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.DbSync.Framework {
	class LocalDatabaseInitializer : BaseDatabaseInitializer {
		private LocalDatabase _localDatabaseInstance;

		internal LocalDatabaseInitializer(DBSyncProcessor processor, DataSyncRequest dataSyncRequest, string currentScope) : base(processor, dataSyncRequest, currentScope) {
		}

		internal void Initialize() {
			// Position.LocalDatabase makes the LocalDatabase constructor use the request's
			// LocalConnectionString rather than the remote one.
			_localDatabaseInstance = new LocalDatabase(this._dataSyncRequest, Position.LocalDatabase, this._currentScope);
			this._processor.LocalServerConfig = this._localDatabaseInstance.GetServerInfo();
			DebugWriter.WriteLine(WriterCategories.Join("dbsync"), "Got local db server info");
			this._dataSyncRequest.SyncProfile.LocalDatabaseVersion = this._processor.LocalServerConfig.DatabaseVersion;

			string localPosition = "", remotePosition = "";
			// GetConnectionMode returns the mode and fills both position strings through out
			// parameters, so their empty starting values are always replaced.
			this._processor.ConnectionModeValue = Utility.GetConnectionMode(this._dataSyncRequest, this._processor.LocalServerConfig.ConfigData, out localPosition, out remotePosition);
			this._processor.LocalPosition = localPosition;
			this._processor.RemotePosition = remotePosition;
			this._processor.Manager.WriteLineFormat("Local position configured sync session memory: {0}(KB)", this._processor.LocalServerConfig.ConfigData.MemoryDataCacheSize);
			this._processor.Manager.WriteLineFormat("Connection mode switching to: {0}", this._processor.ConnectionModeValue);
		}

		internal LocalDatabase LocalDatabaseInstance {
			get {
				return this._localDatabaseInstance;
			}
		}
	}
}
