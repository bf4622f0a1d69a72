/*
 * Syncs the folders listed in a package through a FolderSyncProcessManager, mapping each
 * base-class step to the matching manager call. Validation and the sync itself build a new
 * FolderSyncEnvelope from the profile and the package's folder criteria. The status id returned by
 * the before-run update is held in a field and handed to the after-run update. The two updates
 * therefore depend on the base class calling them in that order around the sync actions.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.ServiceModel;

using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;


namespace Jallavik.Sync.Communication
{
    /// <summary />
    [Serializable]
    public class PackagedFolderSyncHandler : BasePackagedEntitySyncHandler
    {
        #region Fields - Private

        /// <summary />
        private IEntitySyncProcessManager<FolderSyncEnvelope, FolderSyncCriteria> _manager = new FolderSyncProcessManager();


        /// <summary />
        private EntitySyncStatusIds _entitySyncStatusId;

        #endregion

        #region Methods - Protected

        /// <summary />
        protected override EntitySyncValidationResult ValidateBeforeEntitySync()
        {
            // A CancelEntitySync result ends the base run early, though its finally block still
            // saves the completion status.
            return _manager.ValidateBeforeEntitySync(new FolderSyncEnvelope(this.Envelope.SyncProfile, this.Envelope.PackageCriteria.SyncedFolderCriteria));
        }

        /// <summary />
        protected override void UpdateSyncDetailsInDatabaseOnError(Exception ex)
        {
            // Lets the manager record the failure before the base class saves its FatalError
            // status.
            _manager.UpdateSyncDetailsInDatabaseOnError(this.Envelope.SyncProfile, ex, false);
        }

        /// <summary />
        /// <remarks />
        /// <remarks />
        /// <remarks />
        [SuppressMessage("Microsoft.Usage", "CA2208:InstantiateArgumentExceptionsCorrectly")]
        protected override void UpdateSyncDetailsInDatabaseBeforeSyncRun()
        {
            try
            {
                // The STARTED marker is written inside the try, and the END marker in the finally
                // is still written if the database update throws.
                DebugWriter.WriteLine(TraceTag.Demarcation, "STARTED=" + ProcessArea.EntitySysSyncStatusUpdateBeforeSyncRun, TraceLevelNumber.Info);

                // Kept for the after-run update. If this call throws, the field is left unchanged
                // and that update is never reached.
                _entitySyncStatusId = _manager.UpdateSyncDetailsInDatabaseBeforeSyncRun(this.Envelope.SyncProfile, SiteDBCommonData.GetInstance(), false);
            }
            finally
            {
                DebugWriter.WriteLine(TraceTag.Demarcation, "END=" + ProcessArea.EntitySysSyncStatusUpdateBeforeSyncRun, TraceLevelNumber.Info);
            }
        }

        /// <summary />
        [SuppressMessage("Microsoft.Usage", "CA2208:InstantiateArgumentExceptionsCorrectly")]
        protected override void UpdateSyncDetailsInDatabaseAfterSyncRun()
        {
            DebugWriter.WriteLine(TraceTag.Demarcation, "STARTED=" + ProcessArea.EntitySysSyncStatusUpdateAfterSyncRun, TraceLevelNumber.Info);
                
            try
            {
                // Updates the record opened before the run, identified by the saved status id.
                _manager.UpdateSyncDetailsInDatabaseAfterSyncRun(this.Envelope.SyncProfile, _entitySyncStatusId, SiteDBCommonData.GetInstance(), false);
            }
            finally
            {
                DebugWriter.WriteLine(TraceTag.Demarcation, "END=" + ProcessArea.EntitySysSyncStatusUpdateAfterSyncRun, TraceLevelNumber.Info);
            }
        }

        /// <summary />
        /// <remarks />
        /// <remarks />
        /// <remarks />
        protected override void ExecuteSyncActions()
        {
            var deleteOrphans = false; // Not used in package sync.
            var hasAssets = false;

            // The scope flag and both site settings go to the manager exactly as Initialize stored
            // them.
            _manager.ExecuteSyncActivities(new FolderSyncEnvelope(this.Envelope.SyncProfile, this.Envelope.PackageCriteria.SyncedFolderCriteria), this.HasJallavikScope, this.RemoteSiteConfigData, this.SiteConfigData, ref deleteOrphans, ref hasAssets, false);
        }
        
        #endregion
    }
}
