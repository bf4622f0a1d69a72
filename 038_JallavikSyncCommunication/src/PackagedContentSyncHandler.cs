/*
 * Syncs the content items listed in a package by passing each base-class step to a
 * ContentSyncProcessManager. Validation and the sync itself wrap the profile and the package's
 * content criteria in a new ContentSyncEnvelope on each call. The before-run update returns an
 * EntitySyncStatusIds, which is kept in a field and handed to the after-run update. This relies on
 * the base class calling the before update, the sync actions and the after update in that order.
 */
using System;
using System.Data.SqlClient;
using System.ServiceModel;
using System.IO.Compression;
using System.Diagnostics.CodeAnalysis;

using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Framework;
using Jallavik.Sync.Entities;
using Jallavik.DbSync.Core.Enum;


namespace Jallavik.Sync.Communication
{
    /// <summary />
    [Serializable]
    public class PackagedContentSyncHandler : BasePackagedEntitySyncHandler
    {
        #region Fields - Private

        /// <summary />
        private IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> _manager = new ContentSyncProcessManager();


        /// <summary />
        private EntitySyncStatusIds _entitySyncStatusId;

        #endregion

        #region Methods - Protected

        /// <summary />
        protected override EntitySyncValidationResult ValidateBeforeEntitySync()
        {
            // If the manager returns CancelEntitySync, the base run returns before any setup or
            // database update, though it still saves the completion status.
            return _manager.ValidateBeforeEntitySync(new ContentSyncEnvelope(this.Envelope.SyncProfile, this.Envelope.PackageCriteria.SyncedContentCriteria));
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
            DebugWriter.WriteLine(TraceTag.Demarcation, "STARTED=" + ProcessArea.EntitySysSyncStatusUpdateBeforeSyncRun, TraceLevelNumber.Info);

            try
            {
                // Kept for UpdateSyncDetailsInDatabaseAfterSyncRun. If this call throws, the field
                // keeps its earlier value and the base run goes to its error path, so the
                // after-run update is never reached.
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
                // Updates the record opened before the run, identified by the status id saved in
                // the before-run step.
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
            _manager.ExecuteSyncActivities(new ContentSyncEnvelope(this.Envelope.SyncProfile, this.Envelope.PackageCriteria.SyncedContentCriteria), this.HasJallavikScope, this.RemoteSiteConfigData, this.SiteConfigData, ref deleteOrphans, ref hasAssets, false);
        }
        
        #endregion
    }
}
