/*
 * Chooses how the remote side is reached and records its server data on the processor. When the
 * connection mode is UsingLocalConnString, it opens a LocalDatabase directly on the remote
 * connection string. Otherwise it uses a RemoteDatabase that goes through the sync service client.
 * ConnectionModeValue must already be set by the local initializer.
 */
using System.Linq;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.DbSync.Framework {
	class RemoteDatabaseInitializer : BaseDatabaseInitializer {
		/// <summary>
		/// This field is typed as ISyncDatabase so that it can hold either a LocalDatabase or a
		/// RemoteDatabase.
		/// </summary>
		private ISyncDatabase _remoteDatabaseInstance;

		internal RemoteDatabaseInitializer(DBSyncProcessor processor, DataSyncRequest dataSyncRequest, string currentScope) : base(processor, dataSyncRequest, currentScope) {
		}

		internal void Initialize() {
			if (this._processor.ConnectionModeValue == ConnectionMode.UsingLocalConnString)
			{
				// Position.RemoteDatabase makes LocalDatabase use the request's
				// RemoteConnectionString.
				this._remoteDatabaseInstance = new LocalDatabase(this._dataSyncRequest, Position.RemoteDatabase, this._currentScope);
                DebugWriter.WriteLine(WriterCategories.Join("dbsync"), "Created local database object");
			}
			else
			{ 
				this._remoteDatabaseInstance = new RemoteDatabase(this._dataSyncRequest, Position.RemoteDatabase,  this._currentScope);
				DebugWriter.WriteLine(WriterCategories.Join("dbsync"), "Created remote database object");
			}
			// For a RemoteDatabase this is a service call. For a LocalDatabase it queries the
			// database through the provider.
			this._processor.RemoteServerConfig = this._remoteDatabaseInstance.GetServerInfo();
			DebugWriter.WriteLine(WriterCategories.Join("dbsync"), "Got remote db server info");

			// SyncProfile may be null here; for a RemoteDatabase it is restored after
			// Initialize only when the clone succeeded.
			if (this._dataSyncRequest.SyncProfile != null)
				this._dataSyncRequest.SyncProfile.RemoteDatabaseVersion = this._processor.RemoteServerConfig.DatabaseVersion;
		}

		internal ISyncDatabase RemoteDatabaseInstance {
			get {
				return this._remoteDatabaseInstance;
			}
		}
	}
}
