/*
 * Delegates a packaged template-file sync to a TemplateFileSyncProcessManager held in a field. The
 * run, the before-run and after-run database updates and the error update each forward the
 * envelope's sync profile to it. ExecuteSyncActions wraps the profile and the template-file
 * criteria in a new envelope and passes in the scope flag and both site configs.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using Jallavik.DbSync.Core;
    using Jallavik.FileSync.Common;

    [Serializable]
    public class PackagedTemplateFileSyncHandler : BasePackagedEntitySyncHandler
    {
        private IEntitySyncProcessManager<TemplateFileSyncEnvelope, TemplateFileSyncCriteria> _manager = new TemplateFileSyncProcessManager();

        protected override void UpdateSyncDetailsInDatabaseOnError(Exception ex)
        {
            this._manager.UpdateSyncDetailsInDatabaseOnError(this.Envelope.SyncProfile, ex);
        }

        protected override void ExecuteSyncActions()
        {
            bool isSourceBackEnd = false;
            bool isTargetBackEnd = false;
            this._manager.ExecuteSyncActivities(new TemplateFileSyncEnvelope(this.Envelope.SyncProfile, this.Envelope.PackageCriteria.SyncedTemplateFileCriteria), this._hasJallavikScope, this._remoteSiteConfigData, this._siteConfigData, ref isSourceBackEnd, ref isTargetBackEnd);
        }

        protected override void UpdateSyncDetailsInDatabaseBeforeSyncRun()
        {
            DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.ByCalendar, 1);
            // The try/finally makes sure the END marker is written even if the manager throws.
            try
            {
                this._manager.UpdateSyncDetailsInDatabaseBeforeSyncRun(this.Envelope.SyncProfile, SiteDBCommonData.GetInstance());
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.ByCalendar, 1);
            }
        }

        /// <summary>
        /// Uses the same START and END marker bracketing as the before-run hook, under a different
        /// process-area tag.
        /// </summary>
        protected override void UpdateSyncDetailsInDatabaseAfterSyncRun()
        {
            DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.PackagedTemplateFile, 1);
            try
            {
                this._manager.UpdateSyncDetailsInDatabaseAfterSyncRun(this.Envelope.SyncProfile, null, SiteDBCommonData.GetInstance());
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.PackagedTemplateFile, 1);
            }
        }
    }
}
