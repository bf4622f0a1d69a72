using System.Collections.Generic;
using Jallavik.FileSync.Common;


namespace Jallavik.FileSync.Framework
{
	/// <summary>
	/// BaseParallelFileUploader abstract class
	/// This class is used by both classic and hash modes for uploading files
	/// </summary>
	internal abstract class BaseParallelFileUploader
	{
		#region Protected Data Members, Constructors, Properties

		/// <summary>
		/// Hold basic sync profile
		/// </summary>
		protected BasicSyncProfile _basicProfile;

		/// <summary>
		/// Hold provider state
		/// </summary>
		protected InitiatingServerRemoteFileSyncProviderState _providerState;

		/// <summary>
		/// Holds server mapped absolute paths
		/// </summary>
		protected Dictionary<string, string> _remoteFileRealNameLookUp =
			new Dictionary<string, string>();
		/// <summary>
		/// sync lock for holding server mapped absolute paths
		/// </summary>
		protected object _remoteFileRealNameLookUpSyncLock = new object();

		/// <summary>
		/// Holds server mapped FileHashCode object instances
		/// </summary>
		protected Dictionary<string, FileHashCode> _remoteHashCodeSetLookUp =
			new Dictionary<string, FileHashCode>();
		/// <summary>
		/// sync lock for holding server mapped FileHashCode object instances
		/// </summary>
		protected object _remoteHashCodeSetLookUpSyncLock = new object();

		/// <summary>
		/// Holds server mapped SyncedFileAttributes object instances
		/// </summary>
		protected Dictionary<string, SyncedFileAttributes> _remoteFileAttributeSetLookUp =
			new Dictionary<string, SyncedFileAttributes>();
		/// <summary>
		/// sync lock for holding server mapped SyncedFileAttributes object instances
		/// </summary>
		protected object _remoteFileAttributeSetLookUpSyncLock = new object();

		/// <summary>
		/// Gets the SyncProviderState.
		/// </summary>
		/// <value>The SyncProviderState.</value>
		public InitiatingServerRemoteFileSyncProviderState ProviderState
		{
			get { return _providerState; }
		}

		/// <summary>
		/// Holds mapped server paths for remote files
		/// </summary>
		public Dictionary<string, SyncedFileAttributes> RemoteFileAttributeSetLookUp
		{
			// Returns the live dictionary, not a copy; any access must hold
			// RemoteFileAttributeSetLookUpSyncLock.
			get { return _remoteFileAttributeSetLookUp; }
		}

		/// <summary>
		/// Gets the RemoteFileAttributeSetLookUpSyncLock
		/// </summary>
		public object RemoteFileAttributeSetLookUpSyncLock
		{
			get { return _remoteFileAttributeSetLookUpSyncLock; }
		}

		/// <summary>
		/// Gets the Profile.
		/// </summary>
		/// <value>The Profile.</value>
		public BasicSyncProfile Profile
		{
			get { return _basicProfile; }
		}

		/// <summary>
		/// Gets RemoteHashCodeSetLookUpSyncLock
		/// </summary>
		internal object RemoteHashCodeSetLookUpSyncLock
		{
			get { return this._remoteHashCodeSetLookUpSyncLock; }
		}

		/// <summary>
		/// Gets the hash code set.
		/// </summary>
		internal Dictionary<string, FileHashCode> RemoteHashCodeSetLookUp
		{
			get { return _remoteHashCodeSetLookUp; }
		}

		/// <summary>
		/// Gets the mapped remote file paths
		/// </summary>
		internal Dictionary<string, string> RemoteFileRealNameLookUp
		{
			get { return _remoteFileRealNameLookUp; }
		}

		/// <summary>
		/// Gets the RemoteFileRealNameLookUpSyncLock
		/// </summary>
		internal object RemoteFileRealNameLookUpSyncLock
		{
			get { return _remoteFileRealNameLookUpSyncLock; }
		}

		#endregion
	}
}
