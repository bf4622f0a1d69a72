/*
 * Runs a UGC sync pass through a CoreScopeESyncController, but only when the profile asks for it
 * and the local site's connection string name can be found. It changes the shared profile for the
 * length of the run: it forces HasJallavikScope to true and adds DBScopeUsers if it is missing.
 * Then it runs the content, user and group handlers, the UGC process manager, and finally a
 * database sync limited to notification data. A finally block puts HasJallavikScope back and
 * removes the DBScopeUsers entry that was added, even if a step throws.
 */
namespace Jallavik.Sync.Communication
{
    using DbSync;
    using Jallavik.DbSync.Core.Enum;
    using FileSync.Common;
    using Sync.Entities;
  
    internal class UGCExtendorForRegularDBSync
    {
        private CoreScopeESyncController _basicController;
        /// <summary>
        /// Set through the out parameter in ExecuteSync before any handler is built; every UGC
        /// handler gets this name.
        /// </summary>
        private string _localSiteConnectionStringName;

        internal UGCExtendorForRegularDBSync(CoreScopeESyncController controller)
        {
            this._basicController = controller;
        }

        internal void ExecuteSync()
        {
            DebugWriter.MarkMethodEntry("esync");

			// bail unless specified in parameters
			if (_basicController.ProfileActions.SyncUGCVirtualScope == null || !_basicController.ProfileActions.SyncUGCVirtualScope.Value)
			{
				DebugWriter.WriteLine("esync", "Skipping UGC sync as it is not specified in the sync parameters.");
				return;
			}

			// bail unless local site connection string is found
			if (!ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), this._basicController.ProfileActions.ConnectionInfo, this._basicController.ProfileActions.SitePath, out this._localSiteConnectionStringName))
			{
				DebugWriter.WriteLine("esync", "Exiting as cannot retrieve local site's connection string name.");
				return;
			}
			
			//Temporarily modify sync profile to enforce UGC sync.            
			System.Nullable<bool> originalHasJallavikScope = this._basicController.HasJallavikScope;
			// Records whether DBScopeUsers was already in the scope list, so the reset step
			// removes the entry only if this run added it.
			bool originalHasJallavikScopeSpecified = this._basicController.ProfileActions.DBScope != null && this._basicController.ProfileActions.DBScope.Contains(SyncDBScope.DBScopeUsers);
			try
			{
				// This is called inside the try, so the reset in finally runs even if the change
				// fails partway.
				this.TemporarilyModifySyncProfile(originalHasJallavikScope, originalHasJallavikScopeSpecified);

				DebugWriter.WriteLine("esync", "Initialized sync profile.");

				DebugWriter.WriteLine("esync", "***** Started Executing Content Sync for UGC *****");
				UgcContentSyncHandler ugcContentHandler = new UgcContentSyncHandler(this._basicController, this._localSiteConnectionStringName);
				ugcContentHandler.ExecuteSync();
				DebugWriter.WriteLine("esync", "***** Completed Executing Content Sync for UGC *****");
				
				DebugWriter.WriteLine("esync", "***** Started Executing Users Sync for UGC *****");
				UgcUserSyncHandler ugcUserHandler = new UgcUserSyncHandler(this._basicController, this._localSiteConnectionStringName);
				ugcUserHandler.ExecuteSync();
				DebugWriter.WriteLine("esync", "***** Completed Executing Users Sync for UGC *****");

				DebugWriter.WriteLine("esync", "***** Started Executing Groups Sync for UGC *****");
				UgcGroupSyncHandler ugcGroupHandler = new UgcGroupSyncHandler(this._basicController, this._localSiteConnectionStringName);
				ugcGroupHandler.ExecuteSync();
				DebugWriter.WriteLine("esync", "***** Completed Executing Groups Sync for UGC *****");

				DebugWriter.WriteLine("esync", "***** Started Executing UGC Sync *****");
				// Now call UGC Sync.
				UGCSyncProcessManager.ExecuteSyncActivities(this._basicController.ProfileActions, this._basicController.HasJallavikScope, this._basicController.RemoteSiteConfigData, this._basicController.SiteConfigData);
				DebugWriter.WriteLine("esync", "***** Completed Executing UGC Sync *****");

				DebugWriter.WriteLine("esync", "***** Started Executing NT Sync for UGC *****");
				//Temporarily modify sync profile to enforce Notification Table sync and then call that scope sync
				this.ExecuteNotificationScopeSync();
				DebugWriter.WriteLine("esync", "***** Completed Executing NT Sync for UGC *****");
			}
			finally
			{
				this.ResetModifiedSyncProfile(originalHasJallavikScope, originalHasJallavikScopeSpecified);
			}
		}

		private void ResetModifiedSyncProfile(bool? originalHasJallavikScope, bool originalHasJallavikScopeSpecified)
		{
			// HasJallavikScope goes back to its original value, null included.
			this._basicController.HasJallavikScope = originalHasJallavikScope;
			if (!originalHasJallavikScopeSpecified)
			{
				// When DBScope is null at reset, it is left as an empty list instead of null.
				if (this._basicController.ProfileActions.DBScope == null)
				{
					this._basicController.ProfileActions.DBScope = new System.Collections.Generic.List<SyncDBScope>();
				}
				else
				{
					this._basicController.ProfileActions.DBScope.Remove(SyncDBScope.DBScopeUsers);
				}
			}
		}

		private void TemporarilyModifySyncProfile(bool? originalHasJallavikScope, bool originalHasJallavikScopeSpecified)
		{
			// Null and false are both forced to true; an original true is left unchanged.
			if (!originalHasJallavikScope.HasValue || (originalHasJallavikScope.HasValue && !originalHasJallavikScope.Value))
			{
				this._basicController.HasJallavikScope = true;
			}
			if (!originalHasJallavikScopeSpecified)
			{
				if (this._basicController.ProfileActions.DBScope == null)
				{
					this._basicController.ProfileActions.DBScope = new System.Collections.Generic.List<SyncDBScope>();
				}

				this._basicController.ProfileActions.DBScope.Add(SyncDBScope.DBScopeUsers);
			}
		}

		private void ExecuteNotificationScopeSync()
		{
			// Snapshot of the current scopes, taken before DBScope is cleared. It is copied into a
			// separate list so that Clear does not empty it too.
			System.Collections.Generic.List<SyncDBScope> orgSyncDBScopeSettings = new System.Collections.Generic.List<SyncDBScope>();
			if (this._basicController.ProfileActions.DBScope == null)
			{
				this._basicController.ProfileActions.DBScope = new System.Collections.Generic.List<SyncDBScope>();
			}

			if (this._basicController.ProfileActions.DBScope.Count > 0)
			{
				orgSyncDBScopeSettings.AddRange(this._basicController.ProfileActions.DBScope);
			}

			this._basicController.ProfileActions.DBScope.Clear();
			this._basicController.ProfileActions.DBScope.Add(SyncDBScope.DBScopeNotificationData);

			try
			{
				// The regular profile database sync runs with DBScope holding only
				// DBScopeNotificationData.
				this._basicController.ExecuteRegularProfileDBSync(this._basicController.ProfileActions, this._basicController.SiteConfigData.Version);
			}
			finally
			{
				// Bring the Synchronization setting back to the original state.
				this._basicController.ProfileActions.DBScope.Clear();
				// If the profile had no scopes before, DBScope is left as an empty list, not null.
				if (orgSyncDBScopeSettings.Count > 0)
				{
					this._basicController.ProfileActions.DBScope.AddRange(orgSyncDBScopeSettings);
				}
			}
		}
	}
}
