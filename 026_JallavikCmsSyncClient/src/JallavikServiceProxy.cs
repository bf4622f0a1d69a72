/*
 * Turns CMS sync profiles into calls on WCF services that run on port 8732 of a host: a schedule
 * service, a communication-schedule service and a queue service. Most operations follow one
 * pattern. They create a client, run the call through FailureProtectedWcfCall, which retries once
 * after five seconds, and let RecreateIfRequired swap in a fresh client if the old one has closed
 * or faulted. A finally block then closes or aborts the client through CloseCommunicationObject.
 * Profile data is copied into request objects (SyncProfileActions, the envelopes,
 * BasicSyncProfile) through ProfileTranslator before sending. GetSynchronizationStatus keeps the
 * last result per key, guarded by a shared timestamp so polls within a second skip the service,
 * and GetSites caches site lists in MemoryCache for five minutes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.Text;
using System.Threading;

using Jallavik.Cms.Sync.Client;
using Jallavik.Cloud.Common;

using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using Jallavik.Sync.Entities;
using Jallavik.Cms.Sync.Client.SyncCommunicationScheduleServiceReference;
using Jallavik.Cms.Sync.Client.SyncScheduleServiceReference;
using System.Runtime.Caching;

namespace Jallavik.Cms.Sync.Client
{
    using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
    using SyncDirection = Jallavik.FileSync.Common.SyncDirection;
    /// <summary>
    /// Implements IJallavikServiceProxy. Its only fields are the endpoint set built at construction
    /// and the status cache used by GetSynchronizationStatus; service clients are created and
    /// disposed inside each method.
    /// </summary>
    public class JallavikServiceProxy : IJallavikServiceProxy
    {
        /// <summary>
        /// Builds service URLs for one host by putting the server name into fixed templates. Every
        /// URL uses plain HTTP on port 8732. The schedule and site communication services live
        /// under a different path root from the communication-schedule and queue services.
        /// </summary>
        public class ServiceEndpoints
        {
            private const string ScheduleServiceUrlFormat = "http://{0}:8732/Jallavik.Sync.SyncServices/SyncScheduleService2.svc";
            private const string SiteCommunicationUrlFormat = "http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc";
            private const string CommunicationScheduleUrlFormat = "http://{0}:8732/Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc";
            private const string QueueServiceUrlFormat = "http://{0}:8732/Jallavik.Sync.Communication/SyncQueueService.svc";
            /// <summary>
            /// The value substituted for {0} in each template. It is not checked, so a null or
            /// empty server gives a URL with an empty host part.
            /// </summary>
            private string _server;

            public ServiceEndpoints(string server)
            {
                _server = server;
            }

            /// <summary>
            /// Each property formats the URL again on every read; _server is only assigned in the
            /// constructor, so the result does not change.
            /// </summary>
            public string ScheduleService
            {
                get { return String.Format(ScheduleServiceUrlFormat, _server);}
            }

            public string SiteCommunicationService
            {
                get { return string.Format(SiteCommunicationUrlFormat, _server); }
            }

            public string CommunicationScheduleService
            {
                get { return string.Format(CommunicationScheduleUrlFormat, _server); }
            }

            /// <summary>
            /// Read only by CreateSyncQueueServiceClient. SiteCommunicationService and
            /// CommunicationScheduleService, by contrast, are also passed as arguments inside
            /// service requests.
            /// </summary>
            public string QueueService
            {
                get { return string.Format(QueueServiceUrlFormat, _server); }
            }
        }

        /// <summary>
        /// Built once in the constructor from ServiceConfiguration.GetHostName(), and read by every
        /// client factory below. GetSynchronizationStatus, GetSites and CreateRemoteRelationship
        /// build extra ServiceEndpoints per call for the URLs they send as arguments.
        /// </summary>
        private readonly ServiceEndpoints _endpoints;

        // For a given profile, we don't need to call the webservice faster than once a second.
        private bool _gettingSynchronizationStatus = false;
        /// <summary>
        /// UTC time when the last status fetch ended. It is set in a finally block, so it also
        /// moves after a failed fetch. It is shared by all profiles: a poll for any profile within
        /// one second of any earlier fetch is answered from the lookup below.
        /// </summary>
        private DateTime? _lastGetSynchronizationStatusTime = null;
        /// <summary>
        /// Last SynchronizationStatus per key from GetSynchronizationStatusKey. Entries are
        /// replaced but never removed, so the dictionary grows by one entry per distinct profile
        /// and site combination.
        /// </summary>
        private Dictionary<string, SynchronizationStatus> _lastSynchronizationStatusLookUp = new Dictionary<string, SynchronizationStatus>();
        /// <summary>
        /// Lock object. Only the store step at the end of GetSynchronizationStatus takes it; the
        /// early-return reads and the _gettingSynchronizationStatus flag do not.
        /// </summary>
        private object _lastSynchronizationStatusLookUpSyncRoot = new Object();

        /// <summary>
        /// No connection is opened here; each method below creates its own client when it runs.
        /// </summary>
        public JallavikServiceProxy()
        {
            _endpoints = new ServiceEndpoints(ServiceConfiguration.GetHostName());
            DebugWriter.WriteLine("Created new instance of JallavikServiceProxy");
        }

        /// <summary>
        /// Runs a void service call. If it throws anything, the exception is logged, the calling
        /// thread sleeps five seconds and the call runs exactly once more; an exception from the
        /// second attempt propagates to the caller. Callers put RecreateIfRequired inside the
        /// lambda so the second attempt does not reuse a faulted client.
        /// </summary>
        private void FailureProtectedWcfCall(Action wcfCall)
        {
            try
            {
                wcfCall();
            }
            catch (Exception e)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("Exception in WCF call.", e);

                // sleep for a few seconds and try once more.
                System.Threading.Thread.Sleep(5000);
                wcfCall();
            }
        }

        /// <summary>
        /// Same one-retry rule as the void overload, returning the value from whichever attempt
        /// succeeds. default(T) is only the starting value: a failed second attempt throws instead
        /// of returning it.
        /// </summary>
        private T FailureProtectedWcfCall<T>(Func<T> wcfCall)
        {
            T returnValue = default(T);
            try
            {
                returnValue = wcfCall();
            }
            catch (Exception e)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("Exception in WCF call.", e);

                // sleep for a few seconds and try once more.
                System.Threading.Thread.Sleep(5000);
                returnValue = wcfCall();
            }
            return returnValue;
        }

        /// <summary>
        /// Returns the client unchanged when it is Created, Opening or Opened, and otherwise calls
        /// the factory. For example, a client that faulted on the first attempt arrives here as
        /// Faulted on the retry and is replaced. Callers assign the result to their captured local,
        /// so their finally block closes the replacement.
        /// </summary>
        private T RecreateIfRequired<T>(T client, Func<T> ClientCreationMethod)
            where T : ICommunicationObject
        {
            if (
               (client == null) ||
               (client.State == CommunicationState.Closed) ||
               (client.State == CommunicationState.Closing) ||
               (client.State == CommunicationState.Faulted)
               )
            {
                return ClientCreationMethod();
            }
            return client;

        }
        #region IJallavikServiceProxy

        /// <summary>
        /// Asks the schedule service to delete the scheduled sync for this profile, identified by
        /// profile id and the local site's connection string. SetSchedule and SetDeployment follow
        /// the same shape with a different operation.
        /// </summary>
        public void CancelSchedule(Profile profile)
        {
            // Created outside the try so the finally block can reach it; the lambda below may swap
            // it for a new instance.
            var scheduleServiceClient = CreateScheduleServiceClient();
            try
            {
                FailureProtectedWcfCall(() =>
                {
                    scheduleServiceClient =
                        RecreateIfRequired(scheduleServiceClient, CreateScheduleServiceClient);


                    scheduleServiceClient.DeleteScheduleSync(
                        profile.Id,
                        profile.Parent.LocalSite.Connection.ConnectionString);
                });
            }
            finally
            {
                // Passes false, so a healthy client is closed normally and a faulted or closing
                // one is aborted.
                CloseCommunicationObject(scheduleServiceClient, false);
            }
        }

        /// <summary>
        /// Registers this profile's schedule with the schedule service, using the same id and
        /// connection string pair as CancelSchedule.
        /// </summary>
        public void SetSchedule(Profile profile)
        {
            var scheduleServiceClient = CreateScheduleServiceClient();
            try
            {
                FailureProtectedWcfCall(() =>
                {
                    scheduleServiceClient =
                        RecreateIfRequired(scheduleServiceClient, CreateScheduleServiceClient);

                    scheduleServiceClient.ScheduleSync(
                        profile.Id,
                        profile.Parent.LocalSite.Connection.ConnectionString);
                });
            }
            finally
            {
                CloseCommunicationObject(scheduleServiceClient, false);
            }
        }

        /// <summary>
        /// Asks the schedule service to schedule a deployment for this profile.
        /// </summary>
        public void SetDeployment(Profile profile)
        {
            var scheduleServiceClient = CreateScheduleServiceClient();
            try
            {
                FailureProtectedWcfCall(() =>
                {
                    scheduleServiceClient =
                        RecreateIfRequired(scheduleServiceClient, CreateScheduleServiceClient);


                    scheduleServiceClient.ScheduleDeployment(
                        profile.Id,
                        profile.Parent.LocalSite.Connection.ConnectionString);
                });
            }
            finally
            {
                CloseCommunicationObject(scheduleServiceClient, false);
            }
        }

        /// <summary>
        /// Returns the status of the local site. When the local list contains a load-balance start
        /// entry, it also includes the remote site's status. While a fetch is running, or within
        /// one second of the last fetch, the cached value for this profile's key is returned, or an
        /// empty status when nothing is cached. Example: profile 7 fetched at t=0 and polled at
        /// t=0.4s gets the cached result; a poll at t=1.2s calls the service again.
        /// </summary>
        public SynchronizationStatus GetSynchronizationStatus(Profile profile)
        {
            // Starts with a non-null, empty Entries list, so the early returns and a null profile
            // still hand back a usable empty status.
            SynchronizationStatus currentStatus = new SynchronizationStatus();
            currentStatus.Entries = new List<StatusEntry>();

            string profileStatusKey = GetSynchronizationStatusKey(profile);

            // A caller that arrives while another fetch is in progress gets cached or empty data
            // instead of starting a second service call.
            if (_gettingSynchronizationStatus == true)
            {
                // Return the last time the call was made
                if (!string.IsNullOrEmpty(profileStatusKey) &&
                    _lastSynchronizationStatusLookUp.ContainsKey(profileStatusKey))
                {
                    return _lastSynchronizationStatusLookUp[profileStatusKey];
                }
                else
                {
                    return currentStatus;
                }
            }

            // Null only until the first fetch ends, so the very first call always reaches the
            // service.
            if (_lastGetSynchronizationStatusTime != null)
            {
                var secondsSinceLastCall = (DateTime.UtcNow - _lastGetSynchronizationStatusTime.Value).TotalSeconds;
                // TotalSeconds is fractional, so a gap of 0.999 seconds still counts as inside the
                // window.
                if (secondsSinceLastCall < 1)
                {
                    // Return the last time the call was made
                    if (!string.IsNullOrEmpty(profileStatusKey) &&
                        _lastSynchronizationStatusLookUp.ContainsKey(profileStatusKey))
                    {
                        return _lastSynchronizationStatusLookUp[profileStatusKey];
                    }
                    else
                    {
                        return currentStatus;
                    }
                }
            }

            // Set before the try and cleared in its finally, so the flag cannot stay set after the
            // service call throws.
            _gettingSynchronizationStatus = true;
            try
            {
                // A null profile skips the service entirely, and the empty status is then cached
                // under the empty key.
                if (profile != null)
                {
                    // Built per call from the configured host name rather than taken from
                    // _endpoints.
                    ServiceEndpoints endpoints = new ServiceEndpoints(ServiceConfiguration.GetHostName());
    
                    var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
                    try
                    {
                        var finalStatus =
                            FailureProtectedWcfCall(() =>
                            {
                                communicationScheduleClient =
                                    RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);

                                // The client connects through _endpoints. The first argument is
                                // this host's communication-schedule URL; the remote lookup below
                                // passes the remote site's ServiceEndpoint in that position
                                // instead.
                                return communicationScheduleClient.GetCurrentSyncStatus(
                                    endpoints.CommunicationScheduleService,
                                    profile.Parent.LocalSite.Address,
                                    profile.Parent.LocalSite.SitePath,
                                    profile.Id.ToString());
                            });

                        // A null reply leaves the status empty, but it is still cached below.
                        if (finalStatus != null)
                        {
                            List<SyncStatusInfo> endPointStatusList = null;
                            // Entries keep the service's order. Remote entries are inserted
                            // directly after the local entry that triggered them, and later local
                            // entries follow.
                            foreach (var s in finalStatus)
                            {
                                var syncStatus = CreateStatusEntry(s);
                                currentStatus.Entries.Add(syncStatus);

                                // Compared case-insensitively through ToLower. Each matching entry
                                // starts its own remote query, so two matching entries fetch the
                                // remote status twice.
                                if (syncStatus.Code.ToLower() == "synccheckingloadbalancestart")
                                {
                                    // Remote failures, including a failed retry, are logged and
                                    // swallowed, so the local entries are still returned and
                                    // cached. The local query above has no catch, so its failures
                                    // propagate.
                                    try
                                    {
                                        endPointStatusList =
                                            FailureProtectedWcfCall(() =>
                                            {
                                                communicationScheduleClient =
                                                    RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);

                                                return communicationScheduleClient.GetCurrentSyncStatus(
                                                    profile.Parent.RemoteSite.ServiceEndpoint,
                                                    profile.Parent.RemoteSite.Address,
                                                    profile.Parent.RemoteSite.SitePath,
                                                    profile.Id.ToString());
                                            });

                                        if (endPointStatusList != null)
                                        {
                                            foreach (var endPointServerStatus in endPointStatusList)
                                            {
                                                currentStatus.Entries.Add(CreateStatusEntry(endPointServerStatus));
                                            }
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        Jallavik.FileSync.Common.ConsoleWriter.WriteLine(string.Format("GetSynchronizationStatus() threw error for remote address='{0}', site path='{1}'", profile.Parent.RemoteSite.Address, profile.Parent.RemoteSite.SitePath), ex);
                                    }
                                }
                            }
                        }
                    }
                    finally
                    {
                        // Closes or aborts whichever client instance the lambdas assigned last.
                        CloseCommunicationObject(communicationScheduleClient, false);
                    }
                }

                // Store the last results
                var statusKey = GetSynchronizationStatusKey(profile);
                // Stores the result even when it has no entries, so an empty status is replayed
                // for the next second. If the fetch threw, this step never runs and the previous
                // cached value stays.
                lock (_lastSynchronizationStatusLookUpSyncRoot)
                {
                    if (_lastSynchronizationStatusLookUp.ContainsKey(statusKey))
                    {
                        _lastSynchronizationStatusLookUp[statusKey] = currentStatus;
                    }
                    else
                    {
                        _lastSynchronizationStatusLookUp.Add(statusKey, currentStatus);
                    }
                }
            }
            finally
            {
                // Runs on success and on failure alike, so pollers reach a failing service at most
                // about once per second.
                _lastGetSynchronizationStatusTime = DateTime.UtcNow;
                _gettingSynchronizationStatus = false;
            }
            return currentStatus;
        }

        /// <summary>
        /// Sends a prepared SyncProfileActions straight to the communication-schedule service. The
        /// first client comes from ServiceClientFactory with the same URL that
        /// CreateSyncCommunicationScheduleClient uses.
        /// </summary>
        public void CloudSyncronize(SyncProfileActions parameters)
        {
            var communicationScheduleClient = ServiceClientFactory.CreateSyncCommunicationScheduleClient(_endpoints.CommunicationScheduleService);
            try
            {
                FailureProtectedWcfCall(() =>
                {
                    communicationScheduleClient =
                        RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                    communicationScheduleClient.Synchronize861(parameters);
                });
            }
            finally
            {
                // true marks the call as one-way, so CloseCommunicationObject always aborts the
                // client instead of closing it.
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }

        /// <summary>
        /// Forwards a cloud deployment command, together with its profile type, through the same
        /// retry and abort pattern.
        /// </summary>
        public void CloudDeployment(SyncProfileActions syncParams, CloudCommandType commandType, ProfileType type)
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                FailureProtectedWcfCall(() =>
                {
                    communicationScheduleClient =
                        RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                    communicationScheduleClient.CloudDeployment(syncParams, commandType, type);
                });
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }

        /// <summary>
        /// Marked obsolete but still callable; it sends a cloud service command through the same
        /// retry and abort pattern.
        /// </summary>
        [Obsolete]
        public void RunAzureServiceCommand(SyncProfileActions syncParams, CloudCommandType commandType)
        {
            var communicationScheduleClient = ServiceClientFactory.CreateSyncCommunicationScheduleClient(_endpoints.CommunicationScheduleService);
            try
            {
                FailureProtectedWcfCall(() =>
                {
                    communicationScheduleClient =
                        RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                    communicationScheduleClient.RunAzureServiceCommand861(syncParams, commandType);
                });
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }
        

        /// <summary>
        /// Needs a non-null envelope and a userId of at least one. It fills the envelope's
        /// SyncProfile from the profile, validates the envelope and sends it. Argument errors and
        /// validation failures are thrown before any client is created.
        /// </summary>
        public void SynchronizePackage(Profile profile, PackageSyncEnvelope envelope, long userId, long profileId)
        {
            if (envelope == null)
            {
                throw new ArgumentNullException("envelope", "PackageSyncEnvelope cannot be NULL.");
            }

            var syncProfileAction = new SyncProfileActions();
            ProfileTranslator.TranslateToProfileActions(syncProfileAction, profile);
            syncProfileAction.UserId = userId;
            syncProfileAction.UserTimeZone = profile.UserTimeZone;
            // Attached before Validate, so validation sees the translated profile actions.
            envelope.SyncProfile = syncProfileAction;

            // Example: userId 0 throws an ArgumentException here, before any service call.
            if (userId < 1)
            {
                throw new ArgumentException("userId cannot be less than one.", "userId");
            }

            envelope.Validate();

            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                // ProfileId is first set here; the user id and time zone repeat the values
                // assigned above.
                envelope.SyncProfile.UserId = userId;
                envelope.SyncProfile.UserTimeZone = profile.UserTimeZone;
                envelope.SyncProfile.ProfileId = profileId;

                FailureProtectedWcfCall(() =>
                {
                    communicationScheduleClient =
                        RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                    communicationScheduleClient.SynchronizePackage(envelope);
                });
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }

        /// <summary>
        /// Same as Synchronize but requests a forced initial sync; the flag only takes effect on
        /// the single-site branch.
        /// </summary>
        public void ForceInitialSync(Profile profile, long userId)
        {
            Synchronize(profile, userId, true);
        }

        /// <summary>
        /// A regular sync without the forced initial sync flag.
        /// </summary>
        public void Synchronize(Profile profile, long userId)
        {
            Synchronize(profile, userId, false);
        }

        /// <summary>
        /// Clears the profile's status, then sends a multi-site or a single-site sync request
        /// depending on the parent's MultiSite setting. A CertificateNotFoundException from either
        /// branch becomes an error entry in the stored status list instead of being thrown. Other
        /// exceptions propagate after the one retry.
        /// </summary>
        public void Synchronize(Profile profile, long userId, bool runForcedInitialSync)
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                try
                {
                    profile.ClearStatus();
                    if (profile.Parent.MultiSite.IsMultiSite)
                    {
                        // Multi-site requests also carry the folder path, folder id and the common
                        // folder ids and paths. runForcedInitialSync is not applied on this
                        // branch.
                        var syncParameters = new MultiSiteSyncParameters();

                        ProfileTranslator.TranslateToProfileActions(syncParameters, profile);
                        syncParameters.UserId = userId;
                        syncParameters.UserTimeZone = profile.UserTimeZone;
                        syncParameters.MultiSiteFolderPath = profile.Parent.MultiSite.FolderPath;
                        syncParameters.MultiSiteId = profile.Parent.MultiSite.FolderId;
                        // ToArray copies the current lists, so later changes to the profile's
                        // lists do not reach this request.
                        syncParameters.CommonFolderIds = profile.Parent.MultiSite.CommonFolderIds.ToArray();
                        syncParameters.CommonFolderPaths = profile.Parent.MultiSite.CommonFolderPaths.ToArray();

                        FailureProtectedWcfCall(() =>
                        {
                            communicationScheduleClient =
                                RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                            communicationScheduleClient.SynchronizeMultiSite861(syncParameters);
                        });
                    }
                    else
                    {
                        var syncParameters = new SyncProfileActions();
                        ProfileTranslator.TranslateToProfileActions(syncParameters, profile);
                        // The only place the forced-initial-sync flag is sent.
                        syncParameters.ForcePreInit = runForcedInitialSync;
                        syncParameters.UserId = userId;
                        syncParameters.UserTimeZone = profile.UserTimeZone;
                        FailureProtectedWcfCall(() =>
                        {
                            communicationScheduleClient =
                                RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                            communicationScheduleClient.Synchronize861(syncParameters);
                        });
                    }
                }
                catch (CertificateNotFoundException ex)
                {
                    // Loads the stored status list for the local site path and profile id, appends
                    // an error entry with the current UTC time and the
                    // NoClientWithSameCertificatePath code, and saves it back. This is the same
                    // list ResetSynchronizationStatus clears.
                    var syncInfoList = new SyncStatusInfoList();
                    syncInfoList.Load(profile.Parent.LocalSite.SitePath, profile.Id.ToString());
                    syncInfoList.Add(new SyncStatusInfo()
                    {
                        DateCreated = DateTime.UtcNow,
                        ErrorMessage = ex.Message,
                        StatusType = StatusType.StatusError,
                        StatusCode = SyncStatusCode.NoClientWithSameCertificatePath.ToString()
                    });
                    syncInfoList.Save(profile.Parent.LocalSite.SitePath, profile.Id.ToString());
                }
            }
            finally
            {
                // Always aborted, because isOneWay is true.
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }

        /// <summary>
        /// Sends a template sync for the given file list. The direction is set to Pull whatever the
        /// profile's own direction is.
        /// </summary>
        public void SynchronizeTemplates(Profile profile, List<string> files, long userId, long profileId)
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                // Process the template sync
                var parameters = new TemplateFileSyncEnvelope();

                ProfileTranslator.TranslateToProfileActions(parameters.SyncProfile, profile);
                parameters.SyncProfile.UserId = userId;
                parameters.SyncProfile.UserTimeZone = profile.UserTimeZone;
                parameters.SyncProfile.SyncDirection = SyncDirection.Pull;

                parameters.AddCriteria(files);

                profile.ClearStatus();
                FailureProtectedWcfCall(() =>
                {
                    communicationScheduleClient =
                        RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                    communicationScheduleClient.SynchronizeTemplateFiles(parameters);
                });
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }

        /// <summary>
        /// Shared sender for the three content sync methods. It receives an envelope already built
        /// by CreateContentSyncEnvelope and given its criteria.
        /// </summary>
        private void SynchronizeContentInternal(ContentSyncEnvelope parameters)
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                FailureProtectedWcfCall(() =>
                {
                    communicationScheduleClient =
                        RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                    communicationScheduleClient.SynchronizeContent861(parameters);
                });
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }

        /// <summary>
        /// Builds the common content envelope: translated profile, user id, time zone, profile id
        /// and parent multi-site folder id, with GlobalFlagValidated set. It also clears the
        /// profile's status, so every content sync resets status before anything is sent.
        /// </summary>
        private ContentSyncEnvelope CreateContentSyncEnvelope(Profile profile, long userId, long profileId)
        {
            var parameters = new ContentSyncEnvelope();
            ProfileTranslator.TranslateToProfileActions(parameters.SyncProfile, profile);
            parameters.SyncProfile.UserId = userId;
            parameters.SyncProfile.UserTimeZone = profile.UserTimeZone;
            parameters.SyncProfile.ProfileId = profileId;
            parameters.GlobalFlagValidated = true;
            parameters.SyncProfile.ParentMultiSiteFolderId = profile.Parent.MultiSiteFolderId;

            profile.ClearStatus();

            return parameters;
        }

        /// <summary>
        /// Syncs one content item in one language; the third criteria argument is null in this
        /// call.
        /// </summary>
        public void SynchronizeContent(Profile profile, long contentId, int languageId, string folderPath, long userId, long profileId)
        {
            var parameters = CreateContentSyncEnvelope(profile, userId, profileId);
            parameters.AddCriteria(contentId, languageId, null, folderPath);
            SynchronizeContentInternal(parameters);
        }

        /// <summary>
        /// Like SynchronizeContent, but with asset criteria as well. The asset flag is true unless
        /// assetId is empty or the literal "undefined"; a null assetId also gives true.
        /// </summary>
        public void SynchronizeAssetContent(Profile profile, long contentId, int languageId, string folderPath, long userId, long profileId, string assetId, string assetVersion)
        {
            var parameters = CreateContentSyncEnvelope(profile, userId, profileId);
            parameters.AddCriteria(contentId, languageId, null, folderPath, assetId != "" && assetId != "undefined", assetId, assetVersion);
            SynchronizeContentInternal(parameters);
        }

        /// <summary>
        /// File content may uploaded/saved from Library Item properties for the file itself (Main). 
        /// Or, in cases where the file has a duplicate (JSON) in /Library/System/Global/Template/AssetSystemId[n], 
        /// the content may be uploaded/saved from the properties page for that JSON object.
        /// Use of the FolderToSync enum is critically important so that we can sync the correct file.
        /// </summary>
        public void SynchronizeLibraryFileContent(Profile profile
                                                , long contentId
                                                , int languageId
                                                , string folderPath
                                                , long userId
                                                , long profileId
                                                , FolderToSync? fileFolderType
                                                , string fileRelativeUrl
                                                )
        {
            // Named arguments set only the folder type and relative URL; the other optional
            // parameters of AddCriteria keep their declared defaults.
            var parameters = CreateContentSyncEnvelope(profile, userId, profileId);
            parameters.AddCriteria(contentId, languageId, null, folderPath, fileFolderType:fileFolderType, fileRelativeUrl: fileRelativeUrl );
            SynchronizeContentInternal(parameters);
        }



        /// <summary>
        /// Folder sync. It sends the folder id and path as criteria, with the same user, time zone,
        /// profile id and multi-site folder id fields that content syncs carry.
        /// </summary>
        public void Synchronize(Profile profile, long folderId, string folderPath, long userId, long profileId)
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                var parameters = new FolderSyncEnvelope();

                ProfileTranslator.TranslateToProfileActions(parameters.SyncProfile, profile);

                parameters.AddCriteria(folderId, folderPath);
                parameters.GlobalFlagValidated = true;
                parameters.SyncProfile.UserId = userId;
                parameters.SyncProfile.UserTimeZone = profile.UserTimeZone;
                parameters.SyncProfile.ProfileId = profileId;
                parameters.SyncProfile.ParentMultiSiteFolderId = profile.Parent.MultiSiteFolderId;
                profile.ClearStatus();
                FailureProtectedWcfCall(() =>
                {
                    communicationScheduleClient =
                        RecreateIfRequired(communicationScheduleClient, CreateSyncCommunicationScheduleClient);
                    communicationScheduleClient.SynchronizeFolder861(parameters);
                });
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient, true);
            }
        }

        /// <summary>
        /// Asks the service for the status of the given parent folders on the peer server. There is
        /// no retry wrapper, so the first exception propagates after the client is closed or
        /// aborted.
        /// </summary>
        public List<PeerServerParentFolderStatus> GetPeerServerParentFolderStatus(List<long> parentFolderIds, BasicSyncProfile profile)
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                var returnResult = communicationScheduleClient.GetPeerServerParentFolderStatus(parentFolderIds, profile);
                if (returnResult == null)
                {
                    return null;
                }
                else
                {
                    return returnResult;
                }
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient);
            }
        }
        /// <summary>
        /// Maps the profile's direction and conflict policy onto the service's enums. A direction
        /// other than the three listed leaves SyncDirection at its default. Any unlisted conflict
        /// policy becomes KeepBoth. The client used for the call is closed or aborted afterwards.
        /// </summary>
        public long RunDCC(Profile profile)
        {
            // Holds the service's return value; a failed call throws rather than leaving it at 0.
            long retVal = 0;
            var communicationScheduleClient = ServiceClientFactory.CreateSyncCommunicationScheduleClient(_endpoints.CommunicationScheduleService);

            var pSyncParams = new BasicSyncProfile();
            // Sync Direction
            switch (profile.Direction)
            {
                case SyncClientSyncDirection.Pull:
                    pSyncParams.SyncDirection = SyncDirection.Pull;
                    break;
                case SyncClientSyncDirection.Push:
                    pSyncParams.SyncDirection = SyncDirection.Push;
                    break;
                case SyncClientSyncDirection.ForcedPush:
                    pSyncParams.SyncDirection = SyncDirection.ForcedPush;
                    break;
            }

            // Sites and Server

            pSyncParams.SitePath = profile.Parent.LocalSite.SitePath;
            // Local fields come from the local site and remote fields from the remote site, with
            // the remote site's Address sent as the server name.
            pSyncParams.SiteUrl = profile.Parent.LocalSite.ServiceEndpoint;
            pSyncParams.LocalSiteConnString = profile.Parent.LocalSite.ConnectionString;
            pSyncParams.RemoteSitePath = profile.Parent.RemoteSite.SitePath;
            pSyncParams.RemoteUrl = profile.Parent.RemoteSite.ServiceEndpoint;
            pSyncParams.RemoteSiteConnString = profile.Parent.RemoteSite.ConnectionString;
            pSyncParams.RemoteServerName = profile.Parent.RemoteSite.Address;

            // Sent as a non-load-balanced request with IsDownloadUpload set.
            pSyncParams.IsLoadBalancedCall = false;
            pSyncParams.IsDownloadUpload = true; // PULL
            switch (profile.ConflictResolution)
            {
                case CmsConflictResolutionPolicy.PreferLocal:
                    pSyncParams.ConflictResolutionPolicy = ConflictResolution.LocalWins;
                    break;
                case CmsConflictResolutionPolicy.PreferRemote:
                    pSyncParams.ConflictResolutionPolicy = ConflictResolution.RemoteWins;
                    break;
                case CmsConflictResolutionPolicy.KeepBoth:
                default:
                    pSyncParams.ConflictResolutionPolicy = ConflictResolution.KeepBoth;
                    break;
            }
            pSyncParams.DBScope = profile.Scope;
            pSyncParams.SyncID = profile.Id.ToString();

            try
            {
                // Called without FailureProtectedWcfCall, so there is no retry; any exception
                // propagates once the finally block has run.
                retVal = communicationScheduleClient.RunDCC861(pSyncParams);
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient);
            }

            return retVal;
        }

        /// <summary>
        /// Returns the service's remote client list as strings. A null reply becomes an empty list,
        /// and a failure propagates without retry.
        /// </summary>
        public List<string> GetCertificates()
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            var returnResult = new List<string>();
            try
            {
                var remoteClients = communicationScheduleClient.GetRemoteClients();
                if (remoteClients != null)
                {
                    returnResult.AddRange(remoteClients);
                }
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient);
            }
            return returnResult;
        }

        /// <summary>
        /// Returns the site configurations exposed by the given server, cached in
        /// MemoryCache.Default for 300 seconds per server name. Only non-null replies are cached,
        /// so a failed lookup reaches the service again on the next call.
        /// </summary>
        public List<SiteConfiguration> GetSites(string server, string certificate)
        {
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();

            ObjectCache cache = MemoryCache.Default;
            // The key uses the server argument as passed, before the localhost substitution below,
            // so "localhost" and the real host name get separate cache entries.
            var cacheKey = string.Format("GetSites{0}", server);
            // On a hit the cached list itself is returned, so a caller that changes it changes the
            // cached entry.
            var returnResult = cache[cacheKey] as List<SiteConfiguration>;

            if (returnResult == null)
            {
                returnResult = new List<SiteConfiguration>();
                
                try
                {
                    // A server given as this machine's DNS host name or as "localhost" is replaced
                    // by the configured host name, the same one the constructor uses.
                    if (server == Dns.GetHostName() || server == "localhost")
                    {
                        server = ServiceConfiguration.GetHostName();
                    }
                    var endpoints = new ServiceEndpoints(server);
                    List<RemoteSiteConfigurationData> sitesInformation = null;
                    try
                    {
                        sitesInformation = communicationScheduleClient.GetAllCMSSitesInformation(endpoints.SiteCommunicationService, certificate);
                    }
                    catch (Exception e)
                    {
                        // An exception whose message equals this fixed marker becomes a
                        // CertificateNotFoundException. Any other exception is swallowed, leaving
                        // sitesInformation null, so an empty, uncached list is returned.
                        if (e.Message == "6f0c7ea5-2718-43c6-afe5-c4b3fc8db4ef")
                        {
                            throw new CertificateNotFoundException();
                        }
                    }

                    if (sitesInformation != null)
                    {
                        // Each site's ServiceEndpoint is the site communication URL of the queried
                        // server, and both Address and SiteAddress come from RemoteAddress.
                        foreach (var si in sitesInformation)
                        {
                            var site = new SiteConfiguration();
                            site.Address = si.RemoteAddress;
                            site.AssetLibraryPath = si.AssetLibraryPath;
                            site.AssetsPath = si.AssetsPath;
                            site.ConnectionString = si.ConnectionInfo;
                            site.PrivateAssetsPath = si.PrivateAssetsPath;
                            site.ServiceEndpoint = endpoints.SiteCommunicationService;
                            site.SiteAddress = si.RemoteAddress;
                            site.SitePath = si.SitePath;
                            site.SiteUrl = si.RemoteWebSitePath;
                            site.UploadedFilesPath = si.UploadedFilesPath;
                            site.UploadedImagesPath = si.UploadedImagesPath;
                            site.WorkareaPath = si.WorkareaPath;
                            returnResult.Add(site);
                        }

                        // Set the result in the cache
                        var cacheItemPolicy = new CacheItemPolicy();
                        // Absolute expiry: the entry is dropped 300 seconds after it is set,
                        // however often it is read.
                        cacheItemPolicy.AbsoluteExpiration = DateTimeOffset.UtcNow.AddSeconds(300);
                        cache.Set(cacheKey, returnResult, cacheItemPolicy);
                    }
                }
                finally
                {
                    CloseCommunicationObject(communicationScheduleClient);
                }
            }
            return returnResult;
        }

        /// <summary>
        /// Builds a mirror of the relationship as seen from the other side, sends it to the given
        /// server, and writes the returned id onto the caller's relationship. Local and remote
        /// sites are swapped, Push and Pull are exchanged, and a new default profile carries over
        /// the schedule and sync flags.
        /// </summary>
        public void CreateRemoteRelationship(Relationship relationship, string server)
        {
            var r = new Relationship();

            // Set Local site
            r.LocalSite = new SiteConfiguration();
            // Each LocalSite field is taken from the incoming RemoteSite; the next block does the
            // reverse.
            r.LocalSite.Address = relationship.RemoteSite.Address;
            r.LocalSite.AssetLibraryPath = relationship.RemoteSite.AssetLibraryPath;
            r.LocalSite.AssetsPath = relationship.RemoteSite.AssetsPath;
            r.LocalSite.ConnectionString = relationship.RemoteSite.ConnectionString;
            r.LocalSite.PrivateAssetsPath = relationship.RemoteSite.PrivateAssetsPath;
            r.LocalSite.ServiceEndpoint = relationship.RemoteSite.ServiceEndpoint;
            r.LocalSite.SiteAddress = relationship.RemoteSite.SiteAddress;
            r.LocalSite.SitePath = relationship.RemoteSite.SitePath;
            r.LocalSite.SiteUrl = relationship.RemoteSite.SiteUrl;
            r.LocalSite.UploadedFilesPath = relationship.RemoteSite.UploadedFilesPath;
            r.LocalSite.UploadedImagesPath = relationship.RemoteSite.UploadedImagesPath;
            r.LocalSite.WorkareaPath = relationship.RemoteSite.WorkareaPath;

            // Set remote site
            r.RemoteSite = new SiteConfiguration();
            r.RemoteSite.Address = relationship.LocalSite.Address;
            r.RemoteSite.AssetLibraryPath = relationship.LocalSite.AssetLibraryPath;
            r.RemoteSite.AssetsPath = relationship.LocalSite.AssetsPath;
            r.RemoteSite.ConnectionString = relationship.LocalSite.ConnectionString;
            r.RemoteSite.PrivateAssetsPath = relationship.LocalSite.PrivateAssetsPath;
            r.RemoteSite.ServiceEndpoint = relationship.LocalSite.ServiceEndpoint;
            r.RemoteSite.SiteAddress = relationship.LocalSite.SiteAddress;
            r.RemoteSite.SitePath = relationship.LocalSite.SitePath;
            r.RemoteSite.SiteUrl = relationship.LocalSite.SiteUrl;
            r.RemoteSite.UploadedFilesPath = relationship.LocalSite.UploadedFilesPath;
            r.RemoteSite.UploadedImagesPath = relationship.LocalSite.UploadedImagesPath;
            r.RemoteSite.WorkareaPath = relationship.LocalSite.WorkareaPath;

            // Set the multisite and other need properties.
            // Setting this REQUIRED.
            r.MultiSiteFolderId = relationship.MultiSiteFolderId;

            // Name of the relationship is required to create the remote 
            // schedule at remote.
            r.Name = relationship.Name;

            // Only root relationship is supported for remote to set to zero.
            r.ParentId = 0;

            // Remote id is requried so we can match up the relationships on both sides and delete/edit later.
            r.RemoteRelationshipId = relationship.Id;

            // Assignment of status is just for completeness.
            r.Status = relationship.Status;

            // Default profile needs to be created.
            var profile = r.AddProfile(true);
            // The schedule is rebuilt from the recurrence alone through ScheduleFactory.
            profile.Schedule = ScheduleFactory.Create(relationship.DefaultProfile.Schedule.Recurrence);
            profile.Status = relationship.DefaultProfile.Status;
            profile.SynchronizeBinaries = relationship.DefaultProfile.SynchronizeBinaries;
            profile.SynchronizeDatabase = relationship.DefaultProfile.SynchronizeDatabase;
            profile.SynchronizeTemplates = relationship.DefaultProfile.SynchronizeTemplates;
            profile.SynchronizeWorkarea = relationship.DefaultProfile.SynchronizeWorkarea;
            profile.Scope = relationship.DefaultProfile.Scope;

            profile.SynchronizeAssets = relationship.DefaultProfile.SynchronizeAssets;
            profile.SynchronizePrivateAssets = relationship.DefaultProfile.SynchronizePrivateAssets;
            profile.SynchronizeUploadedImages = relationship.DefaultProfile.SynchronizeUploadedImages;
            profile.SynchronizeUploadedFiles = relationship.DefaultProfile.SynchronizeUploadedFiles;

            // Set the Direction
            if (relationship.DefaultProfile.Direction == SyncClientSyncDirection.Push)
            {
                // Example: a local Push profile becomes Pull on the remote side and Pull becomes
                // Push; ForcedPush and any other value are copied unchanged.
                profile.Direction = SyncClientSyncDirection.Pull;
            }
            else if (relationship.DefaultProfile.Direction == SyncClientSyncDirection.Pull)
            {
                profile.Direction = SyncClientSyncDirection.Push;
            }
            else
            {
                profile.Direction = relationship.DefaultProfile.Direction;
            }

            // Set the conflict resolution policy.
            ConflictResolutionResolver.SetConflictResolutionPolicy(profile);

            // Package all of this up for sending to the service.
            var data = new Jallavik.FileSync.Common.RemoteRelationshipData();
            // After the swap, LocalSite holds the incoming relationship's remote site, so this
            // connection string, site path and the address below belong to that remote site.
            data.ConnectionString = r.LocalSite.ConnectionString;
            data.ScheduleName = r.Name;
            data.SitePath = r.LocalSite.SitePath;

            // TriggerAction stays unset when the profile yields no schedule; frequency and
            // interval are always sent as empty strings.
            var schedule = profile.ToScheduleInfo();
            if (schedule != null)
            {
                data.TriggerAction = LegacyDataParser.GetTriggerAction(schedule);
            }
            data.TriggerFrequency = String.Empty;
            data.TriggerInterval = String.Empty;

            // Call the service
            var communicationScheduleClient = CreateSyncCommunicationScheduleClient();
            try
            {
                // Same host name substitution as in GetSites.
                if (server == Dns.GetHostName() || server == "localhost")
                {
                    server = ServiceConfiguration.GetHostName();
                }
                var endpoints = new ServiceEndpoints(server);
                // Not wrapped in the retry helper. A failure propagates and leaves
                // RemoteRelationshipId unchanged.
                var id = communicationScheduleClient.UpdateRemoteRelationshipData(data, r.LocalSite.Address, endpoints.SiteCommunicationService);
                relationship.RemoteRelationshipId = id;
            }
            finally
            {
                CloseCommunicationObject(communicationScheduleClient);
            }
        }
        #endregion

        /// <summary>
        /// Picks the database or the file preview helper by PreviewType and passes this proxy to
        /// it; the SyncPreviewData created first is always replaced.
        /// </summary>
        public SyncPreviewData GetSynchronizationPreview(Profile profile)
        {
            var spd = new SyncPreviewData();
            if (profile.PreviewType == SyncPreviewType.Database)
            {
                spd = ProfileSyncPreviewHelper.GetDBPreview(profile, this);
            }
            else
            {
                spd = ProfileSyncPreviewHelper.GetFilePreview(profile, this);
            }
            return spd;
        }

        /// <summary>
        /// Delegates to a new ContentSyncPreviewHelper and passes this proxy to it.
        /// </summary>
        public SyncPreviewData GetContentSyncPreview(ContentSyncEnvelope contentSyncParameter)
        {
            var contentSyncPreviewHelper = new ContentSyncPreviewHelper();
            return contentSyncPreviewHelper.GetPreview(contentSyncParameter, this);
        }

        /// <summary>
        /// Delegates to a new PackageSyncPreviewHelper and passes this proxy to it.
        /// </summary>
        public SyncPreviewData GetPackageSyncPreview(PackageSyncEnvelope envelope)
        {
            var packageSyncPreviewHelper = new PackageSyncPreviewHelper();
            return packageSyncPreviewHelper.GetPreview(envelope, this);
        }

        /// <summary>
        /// Loads, empties and saves the stored status list for a profile id and site path. This is
        /// the list that the certificate error path in Synchronize appends to.
        /// </summary>
        public void ResetSynchronizationStatus(long id, string sitePath)
        {
            var statusInfo = new SyncStatusInfoList();
            statusInfo.Load(sitePath, id.ToString());
            statusInfo.Clear();
            statusInfo.Save(sitePath, id.ToString());
        }
        #region SyncQueueService

        /// <summary>
        /// Creates a queue channel, makes one call with no retry, and closes the ChannelManager in
        /// finally. The other queue methods below follow the same pattern.
        /// </summary>
        public List<Job> GetList(string connectionString, string sitePath)
        {
            List<Job> objects = null;
            // Create
            ChannelManager<ISyncQueueServiceChannel> channelManager = null;

            try
            {
                // Call Web service
                var syncQueueServiceChannel = this.CreateSyncQueueServiceClient(out channelManager);
                objects = syncQueueServiceChannel.GetList(connectionString, sitePath);
                // Returning inside the try still runs the finally block, so the channel is closed
                // after the list has been received.
                return objects;
            }
            finally
            {
                // Stays null if channel creation failed before setting the out parameter, in which
                // case there is nothing to close.
                if (channelManager != null)
                {
                    channelManager.Close();
                }
            }
        }

        /// <summary>
        /// Removes a job from the queue for the given site, passing its JobState along.
        /// </summary>
        public void RemoveJobFromQueue(Guid id, JobState state, string connectionString, string sitePath)
        {
            // Create
            ChannelManager<ISyncQueueServiceChannel> channelManager = null;

            try
            {
                // Call Web service
                var syncQueueServiceChannel = this.CreateSyncQueueServiceClient(out channelManager);
                syncQueueServiceChannel.RemoveJobFromQueue(id, state, connectionString, sitePath);
            }
            finally
            {
                if (channelManager != null)
                {
                    channelManager.Close();
                }
            }
        }

        /// <summary>
        /// Moves a job to the given position in the site's queue.
        /// </summary>
        public void ChangePositionOfJob(Guid id, long position, string connectionString, string sitePath)
        {
            // Create
            ChannelManager<ISyncQueueServiceChannel> channelManager = null;

            try
            {
                // Call Web service
                var syncQueueServiceChannel = this.CreateSyncQueueServiceClient(out channelManager);
                syncQueueServiceChannel.ChangePositionOfJob(id, position, connectionString, sitePath);
            }
            finally
            {
                if (channelManager != null)
                {
                    channelManager.Close();
                }
            }
        }

        /// <summary>
        /// Updates a queued job's retry count and state for the given site.
        /// </summary>
        public void UpdateJobItem(Guid id, int retrycount, JobState state, string connectionString, string sitePath)
        {
            // Create
            ChannelManager<ISyncQueueServiceChannel> channelManager = null;

            try
            {
                // Call Web service
                var syncQueueServiceChannel = this.CreateSyncQueueServiceClient(out channelManager);
                syncQueueServiceChannel.UpdateJobItem(id, retrycount, state, connectionString, sitePath);
            }
            finally
            {
                if (channelManager != null)
                {
                    channelManager.Close();
                }
            }
        }
        /// <summary>
        /// Returns the service's answer directly; the channel is still closed by the finally block.
        /// </summary>
        public bool IsQueueEnabledAtEWSLevel()
        {
            // Create
            ChannelManager<ISyncQueueServiceChannel> channelManager = null;

            try
            {
                // Call Web service
                var syncQueueServiceChannel = this.CreateSyncQueueServiceClient(out channelManager);
                return syncQueueServiceChannel.IsQueueEnabledAtEWSLevel();
            }
            finally
            {
                if (channelManager != null)
                {
                    channelManager.Close();
                }
            }
        }
        #endregion

        /// <summary>
        /// Example: profile 7 at address "srv" with site path "/site" gives "7srv,/site,", with no
        /// separator after the id. A null profile gives an empty string, and a profile with no
        /// parent or local site gives just the id.
        /// </summary>
        private static string GetSynchronizationStatusKey(Profile profile)
        {
            var statusKey = new StringBuilder();
            if (profile != null)
            {
                statusKey.Append(profile.Id.ToString());
                if (profile.Parent != null && profile.Parent.LocalSite != null)
                {
                    statusKey.Append(
                        profile.Parent.LocalSite.Address + "," + 
                        profile.Parent.LocalSite.SitePath + ",");
                }
            }
            return statusKey.ToString();
        }

        /// <summary>
        /// Copies the service's status fields into the client's StatusEntry. StatusCode becomes
        /// Code, which GetSynchronizationStatus checks for the load-balance marker.
        /// </summary>
        private static StatusEntry CreateStatusEntry(SyncStatusInfo statusInfo)
        {
            return new StatusEntry()
            {
                Code = statusInfo.StatusCode,
                DateCreated = statusInfo.DateCreated,
                Message = statusInfo.StatusMessage,
                Error = statusInfo.ErrorMessage,
                StatusType = statusInfo.StatusType
            };
        }

        #region Service Client Creation Members

        /// <summary>
        /// Creates a new schedule service client for _endpoints.ScheduleService on every call.
        /// </summary>
        private ScheduleServiceClient CreateScheduleServiceClient()
        {
            return ServiceClientFactory.CreateScheduleServiceClient(_endpoints.ScheduleService);
        }

        /// <summary>
        /// Creates a new communication-schedule client on every call; it is also reachable from
        /// other types in this assembly.
        /// </summary>
        internal SyncCommunicationScheduleClient CreateSyncCommunicationScheduleClient()
        {
            return ServiceClientFactory.CreateSyncCommunicationScheduleClient(_endpoints.CommunicationScheduleService);
        }

        /// <summary>
        /// Returns the queue channel and hands back its ChannelManager through the out parameter;
        /// the caller is responsible for closing it.
        /// </summary>
        internal ISyncQueueServiceChannel CreateSyncQueueServiceClient(out ChannelManager<ISyncQueueServiceChannel> channelManager)
        {
            return ServiceClientFactory.CreateSyncQueueServiceClient(
                _endpoints.QueueService,
                out channelManager);
        }

        /// <summary>
        /// Does nothing for null. With isOneWay true the object is always aborted. Otherwise Close
        /// is used only when the state is not Faulted, Closing or Closed, and objects in those
        /// states are aborted instead, since Close on a faulted channel throws.
        /// </summary>
        internal void CloseCommunicationObject(ICommunicationObject communicationObject, bool isOneWay = false)
        {
            if (communicationObject != null)
            {
                if (communicationObject.State != CommunicationState.Faulted &&
                    communicationObject.State != CommunicationState.Closed &&
                    communicationObject.State != CommunicationState.Closing &&
                    !isOneWay)
                {
                    communicationObject.Close();
                }
                else
                {
                    communicationObject.Abort();
                }
            }
        }

 
        #endregion

    }
}
