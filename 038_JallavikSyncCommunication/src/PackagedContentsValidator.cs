/*
 * Filters the criteria of a content sync envelope before the sync runs, removing entries whose
 * folders cannot be placed on the destination. ValidateContentFolderParents fills in each folder's
 * parent chain and asks PackagedFoldersValidator.GetPeerServerParentFolderStatus whether those
 * parents exist remotely. ValidateContentFoldersForMultiSite checks each folder against the
 * profile's multisite folder. Both edit envelope.CriteriaList in place and save one status entry
 * naming the removed criteria. Each returns ProceedNormally when nothing is removed,
 * ProceedWithReducedEntityRows when some criteria remain, or CancelEntitySync when none remain.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.FileSync.Common;
using Jallavik.Sync.Common;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.Entities;

namespace Jallavik.Sync.Communication
{
    internal static class PackagedContentsValidator
    {
        /// <summary>
        /// Criteria with FolderId of zero or less are never checked or removed. Each other criteria
        /// is removed if any parent is reported missing, or if the status lookup returns null.
        /// </summary>
        internal static EntitySyncValidationResult ValidateContentFolderParents(ContentSyncEnvelope envelope)
        {
            bool blockUserFromProceeding = false;
            bool folderParentsReturnedNull = false;
            List<ContentSyncCriteria> removedCriteria = new List<ContentSyncCriteria>();
            for(int index = 0; index < envelope.CriteriaList.Count; index++)
            {
                if(envelope.CriteriaList[index].FolderId > 0)
                { // RE: Sync content of folder id = 0 means Syncing ALL content.  Need ALL folder ids.

                    // The looked-up parent chain is written back onto the criteria, so later
                    // checks on the same envelope reuse it instead of querying again.
                    if (envelope.CriteriaList[index].ParentFolderIds == null || envelope.CriteriaList[index].ParentFolderIds.Count == 0)
                    {
                        envelope.CriteriaList[index].ParentFolderIds = FolderParentRetriever.GetFolderParents(envelope.CriteriaList[index].FolderId, envelope.SyncProfile.ConnectionInfo, envelope.SyncProfile.SitePath);
                    }
                    // If the chain is still null or empty here, GetPeerServerParentFolderStatus
                    // returns null without a remote call, so the criteria is removed as "unable to
                    // check".
                    List<PeerServerParentFolderStatus> parentFolderStatus = PackagedFoldersValidator.GetPeerServerParentFolderStatus(envelope.CriteriaList[index].ParentFolderIds, envelope.SyncProfile);

                    // A non-null but empty status list matches neither branch, so the criteria is
                    // kept.
                    if (parentFolderStatus != null && parentFolderStatus.Count > 0)
                    {
                        // Entries with no FolderId, or with Exists unset, never cause removal;
                        // only an explicit Exists == false does.
                        if(parentFolderStatus.Exists(p => p.FolderId.HasValue == true && p.Exists.HasValue == true && p.Exists.Value == false))
                        {   // requested folder id went missing - skip this content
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
                // Only one status is saved for the whole removed set: if any criteria hit the null
                // case, the "unable to check" code is used even when others were removed for
                // missing parents.
                if (folderParentsReturnedNull)
                {
                    DebugWriter.WriteLine("esync", "Unable to check for remote folder existence. Will skip contents: " + removedList, 1, 75);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.UnableToCheckForFolderExistenceRemotely, envelope.RequestState.StatusInfo, StatusType.ValidationCheckFailed, removedList, "");
                }
                else
                {
                    DebugWriter.WriteLine("esync", "Some of the content's folder's parent folders do not exist remotely. Will skip contents: " + removedList, 1, 80);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.ContentParentFolderDoesNotExistRemotely, envelope.RequestState.StatusInfo, StatusType.ValidationCheckFailed, removedList, "");
                }

                // Removal happens after the loop so the index-based walk over CriteriaList is not
                // disturbed.
                envelope.CriteriaList.RemoveAll(p => removedCriteria.Contains(p));
                if (envelope.CriteriaList.Count == 0)
                {
                    return EntitySyncValidationResult.CancelEntitySync;
                }
                return EntitySyncValidationResult.ProceedWithReducedEntityRows;
            }

            return EntitySyncValidationResult.ProceedNormally;
        }

        internal static EntitySyncValidationResult ValidateContentFoldersForMultiSite(ContentSyncEnvelope envelope)
        {
            // With no multisite folder id, or one of zero or less, no criteria are checked and the
            // result is ProceedNormally.
            if (envelope.SyncProfile.ParentMultiSiteFolderId != null && envelope.SyncProfile.ParentMultiSiteFolderId > 0)
            {   // Multisite enabled
                bool isFolderInMultisite = false;
                List<ContentSyncCriteria> removedCriteria = new List<ContentSyncCriteria>();
                for (int index = 0; index < envelope.CriteriaList.Count; index++)
                {
                    // Unlike the parent check, every criteria is tested here, including FolderId
                    // 0.
                    isFolderInMultisite = LegacySyncDBProvider.IsFolderInMultisite(envelope.CriteriaList[index].FolderId, envelope.SyncProfile.ParentMultiSiteFolderId.Value);
                    if (!isFolderInMultisite)
                    {
                        removedCriteria.Add(envelope.CriteriaList[index]);
                    }
                }

                if (removedCriteria.Count > 0)
                {
                    string removedList = string.Join(",", removedCriteria);
                    // Saved as a Warning rather than ValidationCheckFailed, and nothing is written
                    // to DebugWriter on this path.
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
