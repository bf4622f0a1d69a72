/*
 * Drives one eSync run for a profile. Initialize stores the service, profile and sync type, and
 * Run then rejects the run if another is in progress or a strategy asks to cancel. Otherwise it
 * walks a fixed sequence: parameter processing, CMS pre-sync strategies, site configuration
 * loading with a version check, a database update, license validation, the sync actions, post-sync
 * load balancing, a content schedule refresh and a final database update. Progress is saved as
 * status codes on the profile's status info. Failures are recorded and rethrown, and the finally
 * block runs the post-sync strategy and cleanup, passing it flags that show which load balancer
 * steps ran.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Files;
using Jallavik.Cms.Extensibility;
using Jallavik.Sync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Serializable abstract base whose virtual steps derived controllers override; Run fixes the
    /// order those steps are called in.
    /// </summary>
    [Serializable]
    abstract class BaseESyncController
    {
        /// <summary>
        /// Used for the license check, site configuration lookups and content schedule refresh; set
        /// only by Initialize.
        /// </summary>
        protected SyncCommunicationScheduledService _service;
        protected SyncProfileActions _profileActions;
        /// <summary>
        /// Set true only in ExecutePreSyncLoadBalancerActions after the remote load balancer
        /// command succeeds, then handed to Cleanup.
        /// </summary>
        protected bool _pauseContinueIndexingExecuted = false;
        /// <summary>
        /// Set true only after load balancing on the remote servers was disabled; like the flag
        /// above it reaches Cleanup even when the run fails later.
        /// </summary>
        protected bool _enableLoadBalanceWatchersExecuted = false;
        protected string _originalSyncProfileSiteUrl;
        protected SiteConfigurationData _remoteSiteConfigData = null;
        /// <summary>
        /// Null until SetInitialSyncFlag is called; passed as-is to UpdateSyncProfileInDB and used
        /// as AllDocsReIndex for the post-sync load-balanced call.
        /// </summary>
        private bool? _isInitialSync = null;
        /// <summary>
        /// Filled by ConfigureFileSyncActions in ProcessSyncParameters and can be overwritten
        /// through HasJallavikScope.
        /// </summary>
        protected bool? _hasJallavikScope = null;
        protected SiteConfigurationData _siteConfigData = null;
        /// <summary>
        /// Captured in ProcessSyncParameters and put back on the profile copy built for the
        /// post-sync load-balanced call.
        /// </summary>
        protected SyncDirection _originalSyncDirection;
        protected ESyncType _syncType;
        /// <summary>
        /// Null before RunPreSyncStrategy; InitializeESyncRun reads it with a null-conditional
        /// query, so a null list means no cancellation.
        /// </summary>
        protected List<SyncCommandEventArgs> _strategyCommandEventArgs;

        /// <summary>
        /// The four storage fields are filled by VerifyExternalArgs; while both account name and
        /// key stay empty, the load balancer steps and the schedule refresh run, and either one
        /// being set skips them.
        /// </summary>
        protected string _storageAccountName = string.Empty;
        protected string _storageAccountKey = string.Empty;
        protected string _containerConfigName = string.Empty;
        protected string _containerAddress = string.Empty;


        #region Public
        /// <summary>
        /// Initializes the specified service.
        /// </summary>
        /// <param name="service">The service.</param>
        /// <param name="profileActions">The profile actions.</param>
        /// <param name="syncType">Type of the sync.</param>
        public void Initialize(SyncCommunicationScheduledService service, SyncProfileActions profileActions,
        ESyncType syncType)
        {
            // Must run before Run, because every step reads _profileActions and _service; nothing
            // here checks that.
            this._service = service;
            this._profileActions = profileActions;
            this._syncType = syncType;
        }

        /// <summary>
        /// Initializes the e sync run.
        /// </summary>
        private bool InitializeESyncRun()
        {
            // Saved before the concurrency check, so even a rejected request leaves the
            // EsyncStarting status behind first.
            SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.EsyncStarting, _profileActions.RequestState.StatusInfo);

            using (new DemarcationLogger(ProcessArea.Initialize))
            {
                // A rejected run records a failure, does basic completion and returns false; Run
                // then returns before its try block, so the post-sync strategy and full cleanup
                // are not run for it.
                if (CoreSyncHelper.SyncAlreadyInProgress(_profileActions, this._syncType))
                {
                    HandleSyncAbnormalTermination(_profileActions, "The esync request has been cancelled as another esync is already in progress. Please try again later.");
                    CoreSyncHelper.HandleBasicESyncCompletion(_profileActions);
                    return false;
                }

                // Runs only after the concurrency check passes; strategies report back by adding
                // entries to _strategyCommandEventArgs.
                RunPreSyncStrategy();

                // perform additional processing on result of esync strategies
                // if one of the esync strategies requested cancellation, then stop esync processing
                var cancelRequestedFrom = _strategyCommandEventArgs?.Where(p => p.SyncCancellationArgs != null && p.SyncCancellationArgs.Cancel == true).FirstOrDefault();
                if (cancelRequestedFrom != null)
                {
                    // Only the first cancelling entry is named, by the full type name of the
                    // strategy that asked for cancellation.
                    HandleSyncAbnormalTermination(_profileActions, string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.", cancelRequestedFrom.StrategyTypeRequestingCancellation.FullName));
                    CoreSyncHelper.HandleBasicESyncCompletion(_profileActions);
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Runs this instance.
        /// </summary>
        public void Run()
        {
            // A false result skips MarkESyncProcessStart as well, since the basic completion has
            // already been handled.
            if (!InitializeESyncRun())
                return;

            CoreSyncHelper.MarkESyncProcessStart(this._syncType, this._profileActions);

            // Order matters: ProcessSyncParameters fills the storage fields and rewrites SiteUrl
            // before ProcessSiteConfigData uses it, and that step sets both connection strings
            // that the database update and license check read.
            try
            {
                ProcessSyncParameters();

                // Resets the status code to None once parameters are processed and before the CMS
                // strategies fire.
                SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.None, _profileActions.RequestState.StatusInfo);
                ExecutePreSyncStrategy();

                ProcessSiteConfigData();
                UpdateSyncDetailsInDatabaseBeforeSyncRun();

                ValidateParamsBeforeSyncRun();

                // Initial is saved only after the license check has passed.
                SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.Initial, _profileActions.RequestState.StatusInfo);

                // Database sync, pre-sync load balancing and file sync run here in that order.
                ExecuteSyncActions();

                ExecutePostSyncLoadBalancerActions();

                ExecuteContentScheduleRefresh();

                UpdateSyncDetailsInDatabaseAfterSyncRun();
            }
            catch (Exception ex)
            {
                // Records the failure in the database and as GeneralFailure, hands the exception
                // to the Enterprise Library "Log Policy", runs the error strategy and rethrows
                // with the stack kept; steps that already saved their own error status end up with
                // GeneralFailure saved after it.
                using (new DemarcationLogger(ProcessArea.ExceptionHandling))
                {
                    ConsoleWriter.WriteLine(ex);
                    HandleSyncAbnormalTermination(_profileActions, ex.Message);
                    Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");

                    RunSyncErrorStrategy(ex);
                    throw;
                }
            }
            finally
            {
                // Runs after success or failure; SyncsFiles is read at this point, after the run
                // has changed the profile.
                RunPostSyncStrategy();
                Cleanup(this._profileActions, this._profileActions.SyncsFiles(), this._pauseContinueIndexingExecuted,
                this._enableLoadBalanceWatchersExecuted, this._syncType);
            }
        }

        /// <summary>
        /// Runs the sync start strategy.
        /// </summary>
        protected virtual void RunPreSyncStrategy()
        {
            // A new list per call, so entries from an earlier run on this instance are not read
            // again.
            _strategyCommandEventArgs = new List<SyncCommandEventArgs>();
            ProfileESyncStrategyRouter.OnAfterESyncRunStartFromLocal(_profileActions, _strategyCommandEventArgs);
        }

        /// <summary>
        /// Runs the sync error strategy.
        /// </summary>
        /// <param name="ex">The exception.</param>
        protected virtual void RunSyncErrorStrategy(Exception ex)
        {
            ProfileESyncStrategyRouter.OnAfterESyncRunErrorFromLocal(ex, _profileActions);
        }

        /// <summary>
        /// Called only from Run's finally block, so strategies are told of completion on failure
        /// too.
        /// </summary>
        protected virtual void RunPostSyncStrategy()
        {
            ProfileESyncStrategyRouter.OnAfterESyncRunCompleteFromLocal(_profileActions);
        }

        /// <summary>
        /// Validates the parameters before sync run.
        /// </summary>
        private void ValidateParamsBeforeSyncRun()
        {
            // IsSyncable is checked against the remote URL, connection string, server name and
            // site path; false saves LicenseKeyValidationFailed and throws, which Run's catch then
            // handles.
            SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.ValidatingLicenseKeys, _profileActions.RequestState.StatusInfo);
            using (new DemarcationLogger(ProcessArea.LicenseKeyValidation))
            {
                bool isSyncable = _service.IsSyncable(_profileActions.RemoteUrl, _profileActions.RemoteSiteConnString, _profileActions.RemoteServerName, _profileActions.RemoteSitePath);
                if (!isSyncable)
                {
                    SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.LicenseKeyValidationFailed, _profileActions.RequestState.StatusInfo,
                        StatusType.Error, errorMessage: @"There was an error reading/validating the eSync license key, please check the Jallavik Windows Service log for more information.");
                    throw new ESyncLicenseValidationException(
                        @"There was an error reading/validating the eSync license key, please check the Jallavik Windows Service log for more information.");
                }
            }
        }

        /// <summary>
        /// Executes the pre sync strategy.
        /// </summary>
        private  void ExecutePreSyncStrategy()
        {
            using (new DemarcationLogger(ProcessArea.PreESyncStrategyExecute))
            {
                // Fires CMS pre-sync strategies with the sync direction and both site paths, after
                // ProcessSyncParameters has set up the profile.
                SyncCmsStrategyHandler.FirePreSyncStrategiesInCMS(_profileActions.SyncDirection,
                    _profileActions.WebSitePath, _profileActions.RemoteWebSitePath);
            }
        }

        /// <summary>
        /// Takes its inputs as arguments rather than reading the fields, and only wraps
        /// HandleFullESyncCompletion in a demarcation log.
        /// </summary>
        public void Cleanup(SyncProfileActions profile, bool syncsFiles, bool pauseContinueIndexingExecuted,
            bool enableLoadBalanceWatchersExecuted, ESyncType type)
        {
            using (new DemarcationLogger(ProcessArea.FinalCleanup))
            {
                CoreSyncHelper.HandleFullESyncCompletion(profile, syncsFiles, pauseContinueIndexingExecuted, enableLoadBalanceWatchersExecuted, type);
            }
        }

        /// <summary>
        /// Writes the message to the profile's last-run record, marked as assets or database sync
        /// when either is enabled, then saves GeneralFailure with the same message; if called
        /// before SetInitialSyncFlag, a null initial-sync value is passed.
        /// </summary>
        public void HandleSyncAbnormalTermination(SyncProfileActions profile, string message)
        {
            LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, message,
                                                                  _isInitialSync, profile.SyncAssets || profile.SyncDatabase, true, profile.SitePath, profile);
            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.GeneralFailure,
                                                    profile.RequestState.StatusInfo, StatusType.Error, errorMessage: message);
        }
        #endregion Public

        #region Protected

        /// <summary>
        /// Pre-sync load balancing sits between the database and file sync, so the RemoteUrl
        /// rewrite in its skip branch happens after ExecuteDatabaseSync has run.
        /// </summary>
        protected virtual void ExecuteSyncActions()
        {
            ExecuteDatabaseSync();

            ExecutePreSyncLoadBalancerActions();

            ExecuteFileSync();
        }

        /// <summary>
        /// Uses the shorter overload that passes no message or initial-sync flag.
        /// </summary>
        protected virtual void UpdateSyncDetailsInDatabaseBeforeSyncRun()
        {
            using (new DemarcationLogger(ProcessArea.EsyncStartLocalSyncUpdateDB))
            {
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(_profileActions.SyncID,
                        _profileActions.LocalSiteConnString, _profileActions.SitePath, _profileActions);
            }
        }

        /// <summary>
        /// Passes an empty message where HandleSyncAbnormalTermination passes the failure text; the
        /// other arguments match that call.
        /// </summary>
        protected virtual void UpdateSyncDetailsInDatabaseAfterSyncRun()
        {
            using (new DemarcationLogger(ProcessArea.PostSyncMarkDone))
            {
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(_profileActions.SyncID,
                    _profileActions.LocalSiteConnString, "", _isInitialSync,
                    _profileActions.SyncAssets || _profileActions.SyncDatabase, true, _profileActions.SitePath, _profileActions);
            }
        }

        protected virtual void ExecutePreSyncLoadBalancerActions()
        {
            try
            {
                DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance", "demarc"),
                    "STARTED=" + ProcessArea.LocalLBActivate.ToString());

                // Unconditionally reverses the SiteUrl service path rewrite done in
                // ProcessSyncParameters, and the change stays for the rest of the run.
                _profileActions.SiteUrl = _profileActions.SiteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc");
                // Remote load balancing is touched only when the profile allows it and no storage
                // account name and key are set; if disabling throws, neither flag is set, and if
                // SendCommand throws, only _enableLoadBalanceWatchersExecuted is true.
                if (_profileActions.AllowFileLoadBalancingOnRemoteServersDuringESync() && string.IsNullOrEmpty(_storageAccountName) && string.IsNullOrEmpty(_storageAccountKey))
                {
                    try
                    {
                        SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.PreSyncWebsiteLbstatusLBDisable, _profileActions.RequestState.StatusInfo, StatusType.Warning);

                        // Since eSync was initiated from the local server, disable the loadbalance trigger components on the remote server.
                        LoadBalancerController.EnableOrDisableLBOnAllServersLBToRemoteServer(_profileActions, enable: false);
                        _enableLoadBalanceWatchersExecuted = true;

                        LoadBalancerController.SendCommand(_profileActions.RemoteUrl, _profileActions.RemoteServerName, false, _profileActions.GetLoadBalancingProfile());
                        _pauseContinueIndexingExecuted = true;
                    }
                    catch (Exception ex)
                    {
                        // Saves LoadBalanceTriggerFailure with the exception text, then rethrows
                        // to Run's catch, which also saves GeneralFailure.
                        ConsoleWriter.WriteLine(ex);

                        SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.LoadBalanceTriggerFailure,
                            _profileActions.RequestState.StatusInfo, StatusType.Error, errorMessage: ex.Message);
                        throw;
                    }
                }
                else
                {
                    DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance"), "********************");
                    DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance"),
                        "Skipped call.");
                    DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance"),
                        "********************");
                    // Only this skip branch points RemoteUrl at the data sync service path instead
                    // of the communication service path.
                    _profileActions.RemoteUrl = _profileActions.RemoteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                        "Jallavik.DbSync.Service/DataSyncService.svc");
                }
            }
            finally
            {
                DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance", "demarc"),
                    "END=" + ProcessArea.LocalLBActivate.ToString());
            }
        }

        protected virtual void ExecutePostSyncLoadBalancerActions()
        {
            try
            {
                DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance", "demarc"),
                                          "STARTED=" + ProcessArea.PostSyncLocalLBPreSyncState.ToString());
                
                // Checked before the other condition; when configuration forbids it, the skipped
                // status is saved and the method returns, with the finally block still logging
                // END.
                if (!this._profileActions.ConfigurationAllowsFileLoadBalancingOnRemoteServersDuringESync(false))
                {
                    SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.PostSyncWebsiteLbstatusReEnablingLBSkipped, _profileActions.RequestState.StatusInfo);
                    // Skip the rest of this method since all it does is a file sync that should be ignored if the config(s) say so.
                    DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance"),
                                          "Skipping as per configuration.");
                    return;
                }
                // Same condition as in ExecutePreSyncLoadBalancerActions, so the trigger runs only
                // where remote load balancing was allowed before the sync.
                if (this._profileActions.AllowFileLoadBalancingOnRemoteServersDuringESync() && string.IsNullOrEmpty(_storageAccountName) && string.IsNullOrEmpty(_storageAccountKey))
                {
                    LoadBalancerParameters parms = new LoadBalancerParameters();
                    // Settings below are applied to the Clone result, so parms.Profile carries the
                    // direction captured in ProcessSyncParameters and marks the site as local.
                    parms.Profile = this._profileActions.Clone(this._profileActions.RequestState) as SyncProfileActions;
                    parms.Profile.SyncDirection = this._originalSyncDirection;
                    parms.Profile.IsRemoteSite = false;
                    // The nullable initial-sync flag passes straight through; null stays null
                    // here.
                    parms.AllDocsReIndex = this._isInitialSync;

                    // When the setting is on, all-folder sync is switched off and only the
                    // templates and work area choices come from the current profile; otherwise
                    // folder selection is taken from _profileActions.
                    if (CommonConfig.DoNotForceLBSyncDuringESync())
                    {
                        parms.Profile.SetSyncAllFolders(false);
                        parms.Profile.SyncTemplates = _profileActions.SyncTemplates;
                        parms.Profile.SyncWorkArea = _profileActions.SyncWorkArea;
                    }
                    else
                    {
                        parms.Profile.SetSyncAllFolders(this._profileActions);
                    }
                    
                    parms.SyncType = SyncType.Basic;
                    parms.RemoteAddress = _profileActions.RemoteServerName;
                    parms.SyncDirection = this._profileActions.SyncDirection;
                    parms.IsLocalCall = true;
                    SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.PostSyncWebsiteLbstatusLBTriggerStart, _profileActions.RequestState.StatusInfo, StatusType.Warning);
                    // The copy gets the current request state so status saved during the call goes
                    // to the same status info.
                    parms.Profile.SetRequestState(_profileActions.RequestState);
                    try
                    {
                        // Set and Reset form a pair; Reset sits in finally so the value is put
                        // back even when MakeLoadbalancedSyncCall throws.
                        CoreSyncHelper.SetParamValueForSkipFileSyncChanges(parms);
                        SyncLoadBalanceService pse = new SyncLoadBalanceService();
                        pse.MakeLoadbalancedSyncCall(parms);
                        SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.PostSyncWebsiteLbstatusLBTriggerDone, _profileActions.RequestState.StatusInfo, StatusType.Warning);
                    }
                    finally
                    {
                        // Reset to old value
                        CoreSyncHelper.ResetParamValueForSkipFileSyncChanges(parms);
                    }
                }
                else
                {
                    DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance"), "********************");
                    DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance"), "Skipping because _profileActions.SyncsFiles()=false OR _profileActions.IsLoadBalancedCall=true OR (_profileActions.IsSiteLoadBalanced=false AND _profileActions.IsRemoteSiteLoadBalanced=false)");
                    DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance"), "********************");
                }
            }
            finally
            {
                DebugWriter.WriteLine(WriterCategories.Join("esync", "loadbalance", "demarc"),
                                          "END=" + ProcessArea.PostSyncLocalLBPreSyncState.ToString());
            }
        }

        protected virtual void ExecuteFileSync()
        {
            using (new DemarcationLogger(ProcessArea.LocalFileIteration))
            {

            }
        }

        protected virtual void ExecuteDatabaseSync()
        {
            using (new DemarcationLogger(ProcessArea.StartLocalDbIteration))
            {

            }
        }

        protected virtual void ExecuteContentScheduleRefresh()
        {
            using (new DemarcationLogger(ProcessArea.SearchSchedules))
            {
                // Same storage condition as the load balancer steps: the refresh runs only when
                // account name and key are both empty.
                if ( string.IsNullOrEmpty(_storageAccountName) && string.IsNullOrEmpty(_storageAccountKey) )
                {
                    _service.RefreshContentSchedules(_profileActions);
                }
            }
        }

        protected virtual void ExecuteSearchIndexing()
        {
        }

        /// <summary>
        /// Processes the site config data.
        /// </summary>
        protected virtual void ProcessSiteConfigData()
        {
            using (new DemarcationLogger(ProcessArea.EsyncStartSiteConfisPrep))
            {
                try
                {
                    // Both lookups run before either result is checked; a null from either throws
                    // its own exception type.
                    _siteConfigData = _service.GetSiteConfigurationData(_profileActions.SiteUrl,
                        _profileActions.LocalSiteConnString, ServiceConfiguration.GetHostName(), _profileActions.SitePath, _profileActions.IsLoadBalancedCall);
                    _remoteSiteConfigData = _service.GetSiteConfigurationData(_profileActions.RemoteUrl,
                        _profileActions.RemoteSiteConnString, _profileActions.RemoteServerName, _profileActions.RemoteSitePath, _profileActions.IsLoadBalancedCall);
                    if (_siteConfigData == null)
                    {
                        throw new LocalSiteConfigDataNullException("Local site not found with given site information " + _profileActions.SiteUrl + " " + _profileActions.SitePath);
                    }
                    if (_remoteSiteConfigData == null)
                    {
                        throw new RemoteSiteConfigDataNullException("Remote site not found with given site information " + _profileActions.RemoteUrl + " " + _profileActions.RemoteServerName + " " + _profileActions.RemoteSitePath);
                    }
                    // Comparison ignores case through ToLower, so versions "A1" and "a1" match and
                    // "A1" and "A2" throw.
                    if (_siteConfigData.Version.ToLower() != _remoteSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + _siteConfigData.Version + 
                            " and remote version is " + _remoteSiteConfigData.Version);
                    }
                    // The boolean marks local (true) or remote (false) data, and each connection
                    // string is then replaced with the fetched ConnectionInfo.
                    _siteConfigData.CopyTo(_profileActions, true);
                    _profileActions.LocalSiteConnString = _siteConfigData.ConnectionInfo;
                    _remoteSiteConfigData.CopyTo(_profileActions, false);
                    _profileActions.RemoteSiteConnString = _remoteSiteConfigData.ConnectionInfo;
                }
                catch (Exception ex)
                {
                    // Every failure here, including the null and version mismatch cases,
                    // increments the exception counter and saves LicenseKeyValidationFailed before
                    // rethrowing.
                    JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                    SyncStatusInfoList.SaveSyncInformation(_profileActions, SyncStatusCode.LicenseKeyValidationFailed,
                        _profileActions.RequestState.StatusInfo, StatusType.Error, errorMessage: ex.Message);
                    throw;
                }
            }
        }

        /// <summary>
        /// Processes the sync parameters.
        /// </summary>
        protected virtual void ProcessSyncParameters()
        {
            using (new DemarcationLogger(ProcessArea.ProcessParameters))
            {
                // Fills the four storage fields through out parameters; they stay as filled for
                // the rest of the run.
                AzureSynchronizationHelper.VerifyExternalArgs(_profileActions, out this._storageAccountName, out this._storageAccountKey, out this._containerAddress, out this._containerConfigName);

                this._profileActions.SourceServerName = ServiceConfiguration.GetHostName();
                this._profileActions.IsDestination = false;
                this._profileActions.SyncOriginalDirection = this._profileActions.SyncDirection;
                this._profileActions.SyncStartTime = DateTime.UtcNow;
                // Marks this side as source rather than destination and records the UTC start time
                // and the direction requested before any changes.
                this._profileActions.Recursive = true;

                _profileActions.ConfigureFileSyncActions(out _hasJallavikScope);

                // A host segment of "localhost" becomes the configured host name first, then the
                // service path is switched to the sync services path that
                // ExecutePreSyncLoadBalancerActions later reverses.
                this._profileActions.SiteUrl = this._profileActions.SiteUrl.Replace("localhost",
                    ServiceConfiguration.GetHostName());
                this._profileActions.SiteUrl = this._profileActions.SiteUrl.Replace("Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc",
                    "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
                // Captured after the rewrites, so they hold the values in effect when site
                // configuration is fetched.
                _originalSyncDirection = _profileActions.SyncDirection;
                _originalSyncProfileSiteUrl = this._profileActions.SiteUrl;
            }
        }
        #endregion Protected
        #region Internal

        /// <summary>
        /// Sets the field, and also the profile flag only if Initialize has already supplied a
        /// profile; a call made before that updates only the field.
        /// </summary>
        internal void SetInitialSyncFlag(bool value)
        {
            this._isInitialSync = value;
            if (this._profileActions != null)
            {
                this._profileActions.IsInitialSync = value;
            }
        }

        internal SyncProfileActions ProfileActions { get { return _profileActions; } }

        /// <summary>
        /// Setting this replaces the value ConfigureFileSyncActions returned if done after
        /// ProcessSyncParameters.
        /// </summary>
        internal bool? HasJallavikScope { get { return _hasJallavikScope; } set { _hasJallavikScope = value; } }

        /// <summary>
        /// Null until SetInitialSyncFlag has been called.
        /// </summary>
        internal bool? IsInitialSync { get { return _isInitialSync; } }

        /// <summary>
        /// Null until ProcessSiteConfigData succeeds; the same holds for SiteConfigData.
        /// </summary>
        internal SiteConfigurationData RemoteSiteConfigData { get { return this._remoteSiteConfigData; } }

        internal SiteConfigurationData SiteConfigData { get { return _siteConfigData; } }

        internal SyncCommunicationScheduledService Service { get { return _service; } }

        #endregion Internal
    }
}
