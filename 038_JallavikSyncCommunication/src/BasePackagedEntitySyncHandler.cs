/*
 * Runs one packaged entity sync as a fixed sequence of steps. Initialize stores the envelope,
 * service, scope flag, site settings and status codes. ExecutePackagedEntitySync then runs
 * validation, setup, the before-run database update, the subclass's sync actions and the after-run
 * update, in that order. Subclasses supply the abstract steps and may override the validation,
 * setup and teardown hooks. Status rows are saved through SyncStatusInfoList at the start,
 * mid-run, on failure and on completion, all against the envelope's sync profile.
 * TemporarilyModifySyncProfile and ResetModifiedSyncProfile are used as a pair, and the reset
 * undoes only what the change added.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Diagnostics.CodeAnalysis;

using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Jallavik.Sync.Entities;
using Jallavik.FileSync.Framework;
using Jallavik.WindowsServices.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;


namespace Jallavik.Sync.Communication
{
    /// <summary />
    [Serializable]
    public abstract class BasePackagedEntitySyncHandler
    {
        #region Fields - Protected

        /// <summary />
        protected Boolean? _hasJallavikScope = true;

        /// <summary />
        protected PackageSyncEnvelope _envelope;

        /// <summary />
        protected SyncCommunicationScheduledService _service;

        /// <summary />
        protected SyncDirection _originalSyncDirection;

        /// <summary />
        protected SiteConfigurationData _remoteSiteConfigData;

        /// <summary />
        protected SiteConfigurationData _siteConfigData;

        /// <summary />
        protected SyncStatusCode? _syncStartCode;

        /// <summary />
        protected SyncStatusCode? _syncCompletedCode;

        #endregion

        #region Properties - Public

        /// <summary />
        public PackageSyncEnvelope Envelope
        {
            get
            {
                return _envelope;
            }
        }

        /// <summary />
        public Boolean? HasJallavikScope
        {
            get
            {
                return _hasJallavikScope;
            }
            set
            {
                _hasJallavikScope = value;
            }
        }

        /// <summary />
        public SyncCommunicationScheduledService Service
        {
            get
            {
                return _service;
            }
        }

        /// <summary />
        public SiteConfigurationData RemoteSiteConfigData
        {
            get
            {
                return _remoteSiteConfigData;
            }
        }

        /// <summary />
        public SiteConfigurationData SiteConfigData
        {
            get
            {
                return _siteConfigData;
            }
        }

        #endregion

        #region Methods - Abstract, Protected

        /// <summary />
        protected abstract void UpdateSyncDetailsInDatabaseOnError(Exception ex);

        /// <summary />
        protected abstract void ExecuteSyncActions();

        /// <summary />
        protected abstract void UpdateSyncDetailsInDatabaseBeforeSyncRun();

        /// <summary />
        protected abstract void UpdateSyncDetailsInDatabaseAfterSyncRun();
        
        #endregion

        #region Methods - Public

        /// <summary />
        public void Initialize(PackageSyncEnvelope envelope,
                               SyncCommunicationScheduledService service,
                               Boolean? hasJallavikScope,
                               SyncDirection originalSyncDirection,
                               SiteConfigurationData remoteSiteConfigData,
                               SiteConfigurationData siteConfigData,
                               SyncStatusCode syncStartCode,
                               SyncStatusCode syncCompletedCode)
        {
            // ExecutePackagedEntitySync reads every field set here, so Initialize must run first.
            // The status codes land in nullable fields that the run casts back to values, so if
            // Initialize has not run, the first cast throws InvalidOperationException.
            _envelope = envelope;
            _service = service;
            // The scope flag may arrive as null. The collection handler's temporary profile change
            // turns null or false into true for the length of its sync.
            _hasJallavikScope = hasJallavikScope;
            _originalSyncDirection = originalSyncDirection;
            _remoteSiteConfigData = remoteSiteConfigData;
            _siteConfigData = siteConfigData;
            _syncStartCode = syncStartCode;
            _syncCompletedCode = syncCompletedCode;
        }

        /// <summary />
        public void ExecutePackagedEntitySync()
        {
            try
            {
                try
                {
                    // Marks the run as in progress with the caller's start code before validation.
                    // A cancelled run therefore still leaves a start row, followed by the
                    // completion row from the outer finally block.
                    SyncStatusInfoList.SaveSyncInformation((ISyncProfile)_envelope.SyncProfile, (SyncStatusCode)_syncStartCode,
                        ((BasicSyncProfile)_envelope.SyncProfile).RequestState.StatusInfo, 
                        StatusType.InProgress, "", "");

                    //
                    // Please note that the expected validations are already performed by
                    // the caller.
                    //
                    // As a result, here we are just doing a second sanity check in a way.
                    //

                    if (this.ValidateBeforeEntitySync() == EntitySyncValidationResult.CancelEntitySync)
                    {
                        // Returning here still runs the outer finally, so FinalizeSyncActivity is
                        // called and the completion status is saved even though no setup or
                        // database update took place.
                        return;
                    }

                    this.InitializeSyncActivity();

                    // Runs after InitializeSyncActivity and before ExecuteSyncActions. Handlers
                    // that keep a status id from this call read it back in
                    // UpdateSyncDetailsInDatabaseAfterSyncRun, so these steps must stay in this
                    // order.
                    this.UpdateSyncDetailsInDatabaseBeforeSyncRun();

                    
                    // Update the status bar for the sync service
                    //
                    SyncStatusInfoList.SaveSyncInformation((ISyncProfile)_envelope.SyncProfile, 
                                                            SyncStatusCode.SyncConfigurationRun, 
                                                            ((BasicSyncProfile)_envelope.SyncProfile).RequestState.StatusInfo, 
                                                            StatusType.None, 
                                                            "", "");

                    //
                    // Execute the sync process...
                    // 
                    // NOTE: The actual sync activity is performed during this very step.
                    //
                    this.ExecuteSyncActions();

                    #region Completion

                    // Skipped when ExecuteSyncActions throws; in that case the catch block calls
                    // UpdateSyncDetailsInDatabaseOnError instead.
                    this.UpdateSyncDetailsInDatabaseAfterSyncRun();

                    #endregion
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);

                    // The subclass records the failure first. If this call throws in turn, the
                    // FatalError status below is not saved, and the new exception leaves the
                    // method once the finally block has run.
                    this.UpdateSyncDetailsInDatabaseOnError(ex);

                    SyncStatusInfoList.SaveSyncInformation((ISyncProfile)_envelope.SyncProfile, 
                                                            SyncStatusCode.FatalError,
                        ((BasicSyncProfile)_envelope.SyncProfile).RequestState.StatusInfo, 
                        StatusType.Error, "", ex.Message);

                    // The exception is rethrown only when the Enterprise Library policy named "Log
                    // Policy" says so. Otherwise the caller sees a normal return, and the failure
                    // shows only in the saved FatalError status and the logs.
                    if (ExceptionPolicy.HandleException(ex, "Log Policy"))
                    {
                        throw;
                    }
                }
            }
            finally
            {
                try
                {
                    // The nested try keeps the completion status save running even when
                    // FinalizeSyncActivity throws.
                    this.FinalizeSyncActivity();
                }
                finally
                {
                    // Saved with StatusType.InProgress on every exit path, including cancellation
                    // and handled errors, so after a failure it follows the FatalError row.
                    SyncStatusInfoList.SaveSyncInformation((ISyncProfile)_envelope.SyncProfile, (SyncStatusCode)_syncCompletedCode,
                        ((BasicSyncProfile)_envelope.SyncProfile).RequestState.StatusInfo, 
                        StatusType.InProgress, "", "");
                }
            }
        }

        /// <summary />
        protected virtual EntitySyncValidationResult ValidateBeforeEntitySync()
        {
            // By default the sync always proceeds; the content and folder handlers replace this
            // with their manager's own check.
            return EntitySyncValidationResult.ProceedNormally;
        }

        /// <summary />
        /// <remarks />
        /// <remarks />
        /// <remarks />
        protected virtual void InitializeSyncActivity()
        {
        }

        /// <summary />
        /// <remarks />
        /// <remarks />
        /// <remarks />
        protected virtual void FinalizeSyncActivity()
        {
        }


        /// <summary />
        protected void ResetModifiedSyncProfile(Boolean? originalHasJallavikScope,
                                                Boolean originalHasJallavikScopeSpecified)
        {
            // The flag is restored first and unconditionally, because TemporarilyModifySyncProfile
            // may have changed it to true.
            this.HasJallavikScope = originalHasJallavikScope;

            // When EntitySync was already listed before the change, nothing was added, so nothing
            // is removed.
            if (!originalHasJallavikScopeSpecified)
            {
                if (this.Envelope.SyncProfile.DBScope == null)
                {
                    // With no list to remove from, an empty list is set, so the profile leaves
                    // this method with a non-null DBScope.
                    this.Envelope.SyncProfile.DBScope = new List<SyncDBScope>();
                }
                else
                {
                    // List.Remove drops only the first EntitySync entry, which matches the single
                    // entry that TemporarilyModifySyncProfile added.
                    this.Envelope.SyncProfile.DBScope.Remove(SyncDBScope.EntitySync);
                }
            }
        }

        /// <summary />
        protected void TemporarilyModifySyncProfile(Boolean? originalHasJallavikScope, 
                                                    Boolean originalHasJallavikScopeSpecified)
        {
            // Null or false become true, and an original true is left alone. Example: null becomes
            // true here, and ResetModifiedSyncProfile later puts null back.
            if (!originalHasJallavikScope.HasValue || 
                (originalHasJallavikScope.HasValue && 
                 !originalHasJallavikScope.Value))
            {
                this.HasJallavikScope = true;
            }

            if (!originalHasJallavikScopeSpecified)
            {
                // Ensure the body will be populated in the request...
                //
                if (this.Envelope.SyncProfile.DBScope == null)
                {
                    this.Envelope.SyncProfile.DBScope = new List<SyncDBScope>();
                }

                // Added once, and only when the caller found it missing, so the reset can remove
                // exactly this entry.
                this.Envelope.SyncProfile.DBScope.Add(SyncDBScope.EntitySync);
            }
        }
        
        #endregion
    }
}
