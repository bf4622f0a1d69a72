using System;
using System.Linq;
using System.ServiceModel;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Communication.SyncSearchServiceReference;
using Jallavik.Sync.Communication.SyncScheduleServiceReference;
using Jallavik.Sync.Entities;
using Jallavik.WindowsServices.Common;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// The SyncCommunicationServiceCommon class is responsible for handling all of the calls to other remote machine methods calls.
    /// </summary>
    [ExceptionCallHandler("Log Policy")]
    [Tag("Logger")]
    public class SyncCommunicationServiceCommon : MarshalByRefObject, ISyncCommunicationServiceCommon, IDisposable
    {

        #region Properties

        /// <summary>
        /// For remote usage.  Passed in from the syncservice in the Common.cs file
        /// </summary>
        public static IUnityContainer _ewsContainer;

        #endregion Properties

        #region Events

        /// <summary>
        /// Action delegate is called when a server is being invoked.  Use += To attach to the events within
        /// this class.
        /// </summary>
        public static event Action<EndpointAddress, string, DateTime> ServerBeingCalledEvent;

        /// <summary>
        /// This will raise the ServerBeingCalled event to all subscribers.
        /// </summary>
        /// <param name="address">address called</param>
        /// <param name="method">method name</param>
        /// <param name="time">time</param>
        public void RaiseServerBeingCalledEvent(EndpointAddress address, string method, DateTime time)
        {
            // Listeners are optional, so with no subscriber nothing happens.
            if (ServerBeingCalledEvent != null)
            {
                // A throwing listener is only written to the console, so a failing subscriber
                // cannot stop the remote call that follows. If a subscriber throws, any
                // subscribers after it in the invocation list are not called.
                try
                {
                    ServerBeingCalledEvent(address, method, time);
                }
                catch (Exception exc)
                {
                    ConsoleWriter.WriteLine(exc);
                }
            }
        }
        #endregion Events

        /// <summary>
        /// Ctr - Used to hook myself up for use with things.. remote.
        /// </summary>
        public SyncCommunicationServiceCommon()
        {
            // This is skipped until some instance has run Init, because the container is static
            // and starts as null. After that, each new instance registers itself in the shared
            // container.
            if (null != _ewsContainer)
                _ewsContainer.RegisterInstance<SyncCommunicationServiceCommon>(this, new TransientLifetimeManager());
        }

        /// <summary>
        /// Initializes the service
        /// </summary>
        /// <param name="container">a unity container</param>
        public virtual void Init(IUnityContainer container)
        {
            // The flag is static, so only the first Init call in the process takes effect.
            // Containers passed to later calls are ignored, even if they differ.
            if (true == _initCalled)
                return;

            try
            {
                _ewsContainer = container;
                // Calls made through the container are wrapped in a transparent proxy. This relies
                // on the class deriving from MarshalByRefObject, and it lets the "Log Policy"
                // exception handler run.
                container.Configure<Interception>().SetInterceptorFor<SyncCommunicationServiceCommon>(new TransparentProxyInterceptor());
                DebugWriter.WriteLine("Init() called");
            }
            finally
            {
                // The flag is set in finally, so a failed first attempt still counts as done and a
                // retry returns early. The container may already be stored by then even if
                // interception setup threw.
                _initCalled = true;
            }
        }

        /// <summary>
        /// Used for detecting changes on the remote file system for hash mode syncing.
        /// </summary>
        /// <param name="replicaId">Guid</param>
        /// <param name="replicaRootPath">Remote root path</param>
        /// <param name="filter">File System Scope Filter</param>
        /// <param name="options">File and folder options</param>
        /// <param name="profile">Sync Profile</param>
        /// <param name="folderToSync">Folder to sync</param>
        public void DetectHashModeChangesOnFileSystemReplica(
            Guid replicaId, string replicaRootPath, Microsoft.Synchronization.Files.Extended.FileSyncScopeFilter filter,
            Microsoft.Synchronization.Files.Extended.FileSyncOptions options,
            BasicSyncProfile profile, FolderToSync folderToSync)
        {
            // The hash-mode and classic variants take different Sync Framework filter and option
            // types, Files.Extended and Files, so they cannot share one method.
            HashModeFileSyncChangeDetectionManager.DetectChangesOnFileSystemReplica(replicaId, replicaRootPath, filter, options, profile, folderToSync);
        }
        /// <summary>
        /// Used for detecting changes on the remote file system for classic mode syncing.
        /// </summary>
        /// <param name="replicaId">Guid</param>
        /// <param name="replicaRootPath">Remote root path</param>
        /// <param name="filter">File System Scope Filter</param>
        /// <param name="options">File and folder options</param>
        /// <param name="profile">Sync Profile</param>
        /// <param name="folderToSync">Folder to sync</param>
        public void DetectClassicChangesOnFileSystemReplica(
            Guid replicaId, string replicaRootPath, Microsoft.Synchronization.Files.FileSyncScopeFilter filter,
            Microsoft.Synchronization.Files.FileSyncOptions options,
            BasicSyncProfile profile, FolderToSync folderToSync)
        {
            ClassicFileSyncChangeDetectionManager.DetectChangesOnFileSystemReplica(replicaId, replicaRootPath, filter, options, profile, folderToSync);
        }

        /// <summary>
        /// Re-Indexes all search profiles during the sync process so that all of the updated content will
        /// be search-able by its new metadata.
        /// </summary>
        /// <param name="profile">Profile for determining the direction to sync.</param>
        /// <exception cref="SearchServiceException">SearchServiceException</exception>
        public void ReIndexSearchDocuments(ISyncProfileActions profile)
        {
            DebugWriter.WriteLine("Executing ReIndexSearchDocuments() method.");

            // Both URLs are resolved before any call, so a bad remote URL fails before the local
            // site is called.
            string localSearchUrl = ServerUrlParser.GetSearchServiceUrl(profile.SiteUrl);
            string remoteSearchUrl = ServerUrlParser.GetSearchServiceUrl(profile.RemoteUrl);

            // The direction decides which sites are called. Local calls only the local site, Both
            // calls only the remote site, and Remote calls both, local first and then remote.
            if (profile.SyncOriginalDirection == SyncDirection.Remote ||
                profile.SyncOriginalDirection == SyncDirection.Local)
            {
                ChannelManager<ISearchServiceChannel> scm = new ChannelManager<ISearchServiceChannel>();
                try
                {
                    ISearchServiceChannel channel = scm.GetNonStreamedChannel(localSearchUrl);
                    // The argument passed in is a sync profile copy and not the access point directly, so that
                    // the state is saved off and called method signatures don't have to change.
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    RaiseServerBeingCalledEvent(channel.RemoteAddress, "ReIndexSearchDocuments()", DateTime.UtcNow);
                    // The copy is taken with the profile's current RequestState, so changes made
                    // to the profile after this point do not reach the remote side.
                    channel.ReIndexSearchDocuments(profile.GetBasicSyncProfileCopy(profile.RequestState));
                }
                finally
                {
                    // scm is assigned just above and is never null here, so Close always runs
                    // after the attempt.
                    if (null != scm)
                        scm.Close();
                }
            }

            // If the local call throws, the exception leaves the method here and the remote site
            // is not called.
            if (profile.SyncOriginalDirection == SyncDirection.Remote ||
                profile.SyncOriginalDirection == SyncDirection.Both)
            {
                ChannelManager<ISearchServiceChannel> scm = new ChannelManager<ISearchServiceChannel>();
                // This is set before the copy is taken so that the remote call gets a profile
                // flagged as remote. It is not reset afterwards, so the caller's profile still
                // reads as remote once this method returns.
                profile.IsRemoteSite = true;
                try
                {
                    ISearchServiceChannel channel = scm.GetNonStreamedChannel(remoteSearchUrl);
                    // The argument passed in is a sync profile copy and not the access point directly, so that
                    // the state is saved off and called method signatures don't have to change.
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    RaiseServerBeingCalledEvent(channel.RemoteAddress, "ReIndexSearchDocuments()", DateTime.UtcNow);
                    channel.ReIndexSearchDocuments(profile.GetBasicSyncProfileCopy(profile.RequestState));
                }
                finally
                {
                    if (null != scm)
                        scm.Close();
                }
            }
        }

        /// <summary>
        /// Used for refreshing the content schedules, after changes have been made to the content.
        /// </summary>
        /// <param name="profile">BasicSyncProfile</param>
        public void RefreshContentSchedules(BasicSyncProfile profile)
        {
            DebugWriter.WriteLine("Executing RefreshContentSchedules() method.");

            string scheduleServicePathAndFileName = "/Jallavik.Sync.SyncServices/SyncScheduleService2.svc";

            // This throws UriFormatException if the URL is not absolute. The check happens before
            // any remote call is made.
            Uri localEndpointUri = new Uri(profile.SiteUrl);
            Uri remoteEndpointUri = new Uri(profile.RemoteUrl);

            string installPath = localEndpointUri.Scheme + @"://" + localEndpointUri.Authority + scheduleServicePathAndFileName;
            string remoteEndpoint = remoteEndpointUri.Scheme + @"://" + remoteEndpointUri.Authority + scheduleServicePathAndFileName;

            // The direction rules match ReIndexSearchDocuments. Local calls only the local site,
            // Both calls only the remote site, and Remote calls both in that order.
            if (profile.SyncOriginalDirection == SyncDirection.Remote ||
                profile.SyncOriginalDirection == SyncDirection.Local)
            {
                ChannelManager<IScheduleServiceChannel> scm = new ChannelManager<IScheduleServiceChannel>();
                try
                {
                    // The source server name goes with the local endpoint, and the remote server
                    // name goes with the remote endpoint.
                    IScheduleServiceChannel channel = scm.GetCustomChannel(installPath, profile.SourceServerName, false);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    RaiseServerBeingCalledEvent(channel.RemoteAddress, "RefreshContentSchedules()", DateTime.UtcNow);
                    channel.RefreshContentSchedules();
                }
                finally
                {
                    // The channel manager is closed even if the call throws. An exception still
                    // stops the remote call from being made.
                    scm.Close();
                }
            }

            if (profile.SyncOriginalDirection == SyncDirection.Remote ||
                profile.SyncOriginalDirection == SyncDirection.Both)
            {
                ChannelManager<IScheduleServiceChannel> scm = new ChannelManager<IScheduleServiceChannel>();
                try
                {
                    IScheduleServiceChannel channel = scm.GetCustomChannel(remoteEndpoint, profile.RemoteServerName, false);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    RaiseServerBeingCalledEvent(channel.RemoteAddress, "RefreshContentSchedules()", DateTime.UtcNow);
                    channel.RefreshContentSchedules();
                }
                finally
                {
                    scm.Close();
                }
            }
        }

        #region IDisposable

        /// <summary>
        /// Dispose
        /// </summary>
        public virtual void Dispose()
        {
            //Dispose in inherited classes should override this when there is something to dispose.
        }
        #endregion

        private static bool _initCalled = false;
    }
}
