/*
 * Checks on the destination whether a folder's parent folders exist, and uses that answer to
 * filter folder sync criteria. GetPeerServerParentFolderStatus builds a cache key from the parent
 * ids and the remote connection and site path. On a cache miss it sends a binary-serialized
 * "CheckPeerServerFolderIdExistence" request either straight to an in-process service or over a
 * channel to the remote URL. Non-null answers are cached in a static helper shared by all callers
 * in the process. ValidateFolderParents and ValidateFoldersForMultiSite mirror the content
 * validators: they prune envelope.CriteriaList in place, save one status entry for what was
 * removed, and return whether the sync proceeds, proceeds reduced, or is cancelled.
 */
using Jallavik.FileSync.Common;
using Jallavik.Sync.Common;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.Entities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Jallavik.Sync.Communication
{
    internal static class PackagedFoldersValidator
    {
        /// <summary>
        /// Static, so cached answers are shared by every envelope and profile validated in this
        /// process; entries are told apart only by the key built below.
        /// </summary>
        private static DataCacheHelper<string, List<PeerServerParentFolderStatus>> _peerServerParentFolderStatusCacheManager =
                                 new DataCacheHelper<string, List<PeerServerParentFolderStatus>>(null, 2);
        /// <summary>
        /// Returns null when there are no parent ids, when the service returns no data, or when
        /// that data deserializes to null. Exceptions from the remote call are not caught here.
        /// </summary>
        internal static List<PeerServerParentFolderStatus> GetPeerServerParentFolderStatus(List<long> parentFolderIds, BasicSyncProfile profile)
        {   // On destination WCF only - which may be local or remote.
            if (parentFolderIds == null || parentFolderIds.Count == 0)
            {
                return null;
            }
            else
            {
                // Key example: parent ids [5, 12] give "5,12," followed by the lowercased secure
                // connection string and the lowercased remote site path. The same ids in another
                // order give a different key.
                var sb = new StringBuilder();

                for (int index = 0; index < parentFolderIds.Count; index++)
                {
                    sb.Append(parentFolderIds[index].ToString());
                    sb.Append(',');
                }
                
                sb.Append(ConnStringParser.GetSecureString(profile.RemoteConnectionInfo).ToLower());
                sb.Append(profile.RemoteSitePath.ToLower());

                // The preallocated list is only a placeholder; GetCachedItem replaces it through
                // the ref argument on a hit.
                List<PeerServerParentFolderStatus> cachedData = new List<PeerServerParentFolderStatus>();

                if(_peerServerParentFolderStatusCacheManager.GetCachedItem(sb.ToString(), ref cachedData))
                {
                    return cachedData;
                }

                byte[] serializedData = null;

                // The order of these three values must match what CheckPeerServerFolderIdExistence
                // on the peer reads from the deserialized array.
                object[] methodData =
                {
                    parentFolderIds,
                    profile.RemoteConnectionInfo,
                    profile.RemoteSitePath
                };

                string serviceUrl = ServerUrlParser.GetSiteCommServiceUrl(profile.RemoteUrl);

                DebugWriter.WriteLine("esync", string.Format("Executing CheckPeerServerFolderIdExistence() on URL: {0}", serviceUrl), 1, 49);

                // A local URL skips the channel and calls the service class directly, so no
                // channel is opened and the remote call counter is not incremented.
                if (EnvironmentHelper.IsLocalServerCall(serviceUrl))
                {
                    serializedData = new Jallavik.Sync.SyncServices.SiteCommunicationService().ExecuteActionOnPeerService("CheckPeerServerFolderIdExistence", BinaryObjectSerializer<object>.Serialize(methodData));
                }
                else
                {
                    // The factory is closed in finally so the channel is released even when the
                    // call throws; the exception still propagates to the caller.
                    ChannelManager<ISiteCommunicationChannel> factory = new ChannelManager<ISiteCommunicationChannel>();
                    try
                    {
                        ISiteCommunicationChannel channel = factory.GetNonStreamedChannel(serviceUrl);
                        serializedData = channel.ExecuteActionOnPeerService("CheckPeerServerFolderIdExistence", BinaryObjectSerializer<object>.Serialize(methodData));
                        // Counted only after the call returns without throwing.
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    }
                    finally
                    {
                        factory.Close();
                    }
                }
                if (serializedData != null)
                {
                    var returnData = BinaryObjectSerializer<List<PeerServerParentFolderStatus>>.Deserialize(serializedData);
                    if (returnData != null)
                    {   // don't cache nulls.  Makes things buggy on target restarts - since source must retry to check.  A cache will quash the retry.
                        _peerServerParentFolderStatusCacheManager.AddToCache(sb.ToString(), returnData);
                    }

                    return returnData;
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Works like ValidateContentFolderParents and applies the same skip rule for FolderId of
        /// zero or less. A missing parent is forgiven when that parent is itself being synced in
        /// the same envelope.
        /// </summary>
        internal static EntitySyncValidationResult ValidateFolderParents(FolderSyncEnvelope envelope)
        {
            bool blockUserFromProceeding = false;
            bool folderParentsReturnedNull = false;
            List<FolderSyncCriteria> removedCriteria = new List<FolderSyncCriteria>();

            for (int index = 0; index < envelope.CriteriaList.Count; index++)
            {
                if (envelope.CriteriaList[index].FolderId > 0)
                { // RE: Sync content of folder id = 0 means Syncing ALL content.  Need ALL folder ids.

                    if (envelope.CriteriaList[index].ParentFolderIds == null || envelope.CriteriaList[index].ParentFolderIds.Count == 0)
                    {
                        envelope.CriteriaList[index].ParentFolderIds = FolderParentRetriever.GetFolderParents(envelope.CriteriaList[index].FolderId, envelope.SyncProfile.ConnectionInfo, envelope.SyncProfile.SitePath);
                    }
                    List<PeerServerParentFolderStatus> parentFolderStatus = GetPeerServerParentFolderStatus(envelope.CriteriaList[index].ParentFolderIds, envelope.SyncProfile);

                    if (parentFolderStatus != null && parentFolderStatus.Count > 0)
                    {
                        // Example: criteria for folders 7 and 9, where 7 is 9's parent and the
                        // remote reports 7 missing. Folder 9 is kept because 7 appears in
                        // CriteriaList. This test runs against the list as it is before the
                        // removals made after the loop.
                        if(parentFolderStatus.Exists(
                                                    p => p.FolderId.HasValue == true 
                                                    && p.Exists.HasValue == true 
                                                    && p.Exists.Value == false && !envelope.CriteriaList.Exists(f => f.FolderId.Equals(p.FolderId)))
                          )
                        {   // Folder must be missing on remote: id not found on local or at the root when check returned 'does not exist'
                            blockUserFromProceeding = true;
                            removedCriteria.Add(envelope.CriteriaList[index]);
                        }
                    }
                    else if (parentFolderStatus == null)
                    {   // void case of exception on calling system - show user
                        folderParentsReturnedNull = true;
                        blockUserFromProceeding = true;
                        removedCriteria.Add(envelope.CriteriaList[index]);
                    }
                }
            }

            if (blockUserFromProceeding)
            {
                string removedList = string.Join(",", removedCriteria);
                // As with content, any null lookup makes the whole removed set report the "unable
                // to check" code. Missing parents use FatalRemoteParentFolderDoesNotExist here
                // instead of the content code.
                if (folderParentsReturnedNull)
                {
                    DebugWriter.WriteLine("esync", "Unable to check for remote folder existence. Will skip folders: " + removedList, 1, 146);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.UnableToCheckForFolderExistenceRemotely, envelope.RequestState.StatusInfo, StatusType.ValidationCheckFailed, removedList, "");
                }
                else
                {
                    DebugWriter.WriteLine("esync", "Some of the folder's parent folders do not exist remotely. Will skip folders: " + removedList, 1, 151);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.FatalRemoteParentFolderDoesNotExist, envelope.RequestState.StatusInfo, StatusType.ValidationCheckFailed, removedList, "");
                }

                envelope.CriteriaList.RemoveAll(p => removedCriteria.Contains(p));
                if (envelope.CriteriaList.Count == 0)
                {
                    return EntitySyncValidationResult.CancelEntitySync;
                }
                return EntitySyncValidationResult.ProceedWithReducedEntityRows;
            }

            return EntitySyncValidationResult.ProceedNormally;
        }

        /// <summary>
        /// Same flow as ValidateContentFoldersForMultiSite, applied to folder criteria. It saves
        /// the same MultisiteEnabledButContentIsNotMultisiteFolder code as a Warning.
        /// </summary>
        internal static EntitySyncValidationResult ValidateFoldersForMultiSite(FolderSyncEnvelope envelope)
        {
            if (envelope.SyncProfile.ParentMultiSiteFolderId != null && envelope.SyncProfile.ParentMultiSiteFolderId > 0)
            {   // Multisite enabled
                bool isFolderInMultisite = false;
                List<FolderSyncCriteria> removedCriteria = new List<FolderSyncCriteria>();

                for (int index = 0; index < envelope.CriteriaList.Count; index++)
                {
                    // Each call goes to LegacySyncDBProvider, one lookup per criteria, with no
                    // caching.
                    isFolderInMultisite = LegacySyncDBProvider.IsFolderInMultisite(envelope.CriteriaList[index].FolderId, envelope.SyncProfile.ParentMultiSiteFolderId.Value);
                    if (!isFolderInMultisite)
                    {
                        removedCriteria.Add(envelope.CriteriaList[index]);
                    }
                }

                if (removedCriteria.Count > 0)
                {
                    string removedList = string.Join(",", removedCriteria);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.MultisiteEnabledButContentIsNotMultisiteFolder, envelope.RequestState.StatusInfo, StatusType.Warning, removedList, "");

                    envelope.CriteriaList.RemoveAll(p => removedCriteria.Contains(p));
                    if (envelope.CriteriaList.Count == 0)
                    {
                        return EntitySyncValidationResult.CancelEntitySync;
                    }
                    return EntitySyncValidationResult.ProceedWithReducedEntityRows;
                }
            }

            return EntitySyncValidationResult.ProceedNormally;
        }
    }
}
