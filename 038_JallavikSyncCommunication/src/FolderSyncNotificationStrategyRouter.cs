/*
 * Relays the start, completion and error of a single-folder file sync run to the notification
 * strategy handler, first to local strategies and then to peer strategies. Each method wraps its
 * work between a SiteSyncStart and a SiteSyncEnd status record and builds two objects from the
 * parameter. The first is a FolderSyncProfile holding the folder paths, the converted base site
 * folder and the parameter's filter. The second is a SyncProfile whose FileSyncConfig flag for the
 * synced folder is switched on, and both go to the handler. SetFileSyncConfigProperties is shared
 * by all three events, so start, completion and error mark the same folder flag.
 */
namespace Jallavik.Sync.Communication
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.CoreService;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;

    #endregion Using Directives

    internal static class FolderSyncNotificationStrategyRouter
    {
        #region Methods

        #region OnAfterFolderSyncRunStart

        /// <summary>
        /// Only this start event copies the SyncProfile back into parameter.Profile; the
        /// FolderSyncProfile is never written back anywhere.
        /// </summary>
        internal static void OnAfterFolderSyncRunStartFromLocal(BaseFolderSyncNotificationStrategyParam parameter, List<Jallavik.Cms.Extensibility.SyncCommandEventArgs> commandArgs)
        {
            try
            {
                // This sits inside the try, so the SiteSyncEnd record in finally is attempted even
                // when a later step throws.
                SyncStatusInfoList.SaveSyncInformation(parameter.Profile, SyncStatusCode.SiteSyncStart, parameter.Profile.RequestState.StatusInfo, StatusType.Insert);
                // Built straight from the parameter rather than from the stored profile;
                // BaseSiteFolder is the FolderToSync value passed through APIEnumConverter.
                var apiProfile = new FolderSyncProfile()
                {
                    LocalFolderPath = parameter.LocalFolderPath,
                    RemoteFolderPath = parameter.RemoteFolderPath,
                    BaseSiteFolder = APIEnumConverter.Convert(parameter.FolderToSync)
                };

                // The parameter must be either the classic or the hash-mode subclass. For any
                // other subclass, the as cast in the else branch yields null and reading p.Filter
                // throws NullReferenceException, after which only the finally block runs.
                if (parameter is ClassicFolderSyncNotificationStrategyParam)
                {
                    var p = parameter as ClassicFolderSyncNotificationStrategyParam;
                    // Each branch passes its own subclass's Filter, so the filter given to Merge
                    // comes from whichever mode the run used.
                    APITypeConverter.Merge(apiProfile, p.Filter);
                }
                else
                {
                    var p = parameter as HashModeFolderSyncNotificationStrategyParam;
                    APITypeConverter.Merge(apiProfile, p.Filter);
                }

                var syncProfile = parameter.Profile.ToSyncProfileInstance();
                // Must follow ToSyncProfileInstance because it edits the instance just created.
                // For example, FolderToSync.Templates sets FileSyncConfig.SyncTemplates to true
                // and leaves the other flags as the conversion produced them.
                SetFileSyncConfigProperties(parameter.FolderToSync, syncProfile);

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    ESyncNotificationStrategyLocalHandler.OnAfterFolderSyncRunStartFromLocal(apiProfile, syncProfile, commandArgs, parameter.Profile);
                    // Runs only after the local handlers, writing back whatever they left on
                    // syncProfile; it is skipped when the local branch is skipped.
                    parameter.Profile.UpdateState(syncProfile);
                }

                // Always called, with the same apiProfile and syncProfile instances the local call
                // received.
                ESyncNotificationStrategyLocalHandler.OnAfterFolderSyncRunStartFromPeer(apiProfile, syncProfile, commandArgs, parameter.Profile);
            }
            finally
            {
                // Nothing is caught, so a handler exception still reaches the caller after this
                // end record is saved.
                SyncStatusInfoList.SaveSyncInformation(parameter.Profile, SyncStatusCode.SiteSyncEnd, parameter.Profile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        /// <summary>
        /// Switches on exactly one FileSyncConfig flag matching the folder and never clears any
        /// flag; a FolderToSync value not listed in the switch leaves the profile unchanged.
        /// </summary>
        private static void SetFileSyncConfigProperties(FolderToSync folderToSync, SyncProfile apiProfile)
        {
            switch (folderToSync)
            {
                case FolderToSync.AssetLibrary:
                    apiProfile.FileSyncConfig.SyncAssetLibrary = true;
                    break;

                case FolderToSync.Assets:
                    apiProfile.FileSyncConfig.SyncAssets = true;
                    break;

                case FolderToSync.PrivateAssets:
                    apiProfile.FileSyncConfig.SyncPrivateAssets = true;
                    break;

                case FolderToSync.Templates:
                    apiProfile.FileSyncConfig.SyncTemplates = true;
                    break;

                case FolderToSync.UploadedFiles:
                    apiProfile.FileSyncConfig.SyncUploadedFiles = true;
                    break;

                case FolderToSync.UploadedImages:
                    apiProfile.FileSyncConfig.SyncUploadedImages = true;
                    break;

                case FolderToSync.WorkArea:
                    apiProfile.FileSyncConfig.SyncWorkArea = true;
                    break;
            }
        }

        #endregion OnAfterFolderSyncRunStart

        #region OnAfterFolderSyncRunComplete

        internal static void OnAfterFolderSyncRunCompleteFromLocal(BaseFolderSyncNotificationStrategyParam parameter)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(parameter.Profile, SyncStatusCode.SiteSyncStart, parameter.Profile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = new FolderSyncProfile()
                {
                    LocalFolderPath = parameter.LocalFolderPath,
                    RemoteFolderPath = parameter.RemoteFolderPath,
                    BaseSiteFolder = APIEnumConverter.Convert(parameter.FolderToSync)
                };

                if (parameter is ClassicFolderSyncNotificationStrategyParam)
                {
                    var p = parameter as ClassicFolderSyncNotificationStrategyParam;
                    APITypeConverter.Merge(apiProfile, p.Filter);
                }
                else
                {
                    var p = parameter as HashModeFolderSyncNotificationStrategyParam;
                    APITypeConverter.Merge(apiProfile, p.Filter);
                }

                var syncProfile = parameter.Profile.ToSyncProfileInstance();
                SetFileSyncConfigProperties(parameter.FolderToSync, syncProfile);

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // Completion passes no command arguments and writes nothing back to
                    // parameter.Profile.
                    ESyncNotificationStrategyLocalHandler.OnAfterFolderSyncRunCompleteFromLocal(apiProfile, syncProfile, parameter.Profile);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterFolderSyncRunCompleteFromPeer(apiProfile, syncProfile, parameter.Profile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(parameter.Profile, SyncStatusCode.SiteSyncEnd, parameter.Profile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterFolderSyncRunComplete

        #region OnAfterFolderSyncRunError

        internal static void OnAfterFolderSyncRunErrorFromLocal(Exception thrownException, BaseFolderSyncNotificationStrategyParam parameter)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(parameter.Profile, SyncStatusCode.SiteSyncStart, parameter.Profile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = new FolderSyncProfile()
                {
                    LocalFolderPath = parameter.LocalFolderPath,
                    RemoteFolderPath = parameter.RemoteFolderPath,
                    BaseSiteFolder = APIEnumConverter.Convert(parameter.FolderToSync)
                };

                if (parameter is ClassicFolderSyncNotificationStrategyParam)
                {
                    var p = parameter as ClassicFolderSyncNotificationStrategyParam;
                    APITypeConverter.Merge(apiProfile, p.Filter);
                }
                else
                {
                    var p = parameter as HashModeFolderSyncNotificationStrategyParam;
                    APITypeConverter.Merge(apiProfile, p.Filter);
                }

                var syncProfile = parameter.Profile.ToSyncProfileInstance();
                SetFileSyncConfigProperties(parameter.FolderToSync, syncProfile);

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // The exception from the failed run is handed unchanged to both the local and
                    // the peer error handler.
                    ESyncNotificationStrategyLocalHandler.OnAfterFolderSyncRunErrorFromLocal(thrownException, apiProfile, syncProfile, parameter.Profile);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterFolderSyncRunErrorFromPeer(thrownException, apiProfile, syncProfile, parameter.Profile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(parameter.Profile, SyncStatusCode.SiteSyncEnd, parameter.Profile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterFolderSyncRunError

        #endregion Methods
    }
}
