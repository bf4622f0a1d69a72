/*
 * Defines the serializable data-contract types that report why a content or folder sync cannot
 * run, and what to do about it. An ImpedimentDetail pairs one Impediment code with one
 * ImpedimentSuggestion, plus a list of parent folder status entries for peer servers. The two
 * enums hold descriptive names and upper-case alias names. An alias shares its numeric value with
 * a descriptive member, so the two compare equal. The aliases add only CURRENTFOLDER_NOT_EXIST and
 * ERROR_OCCURRED as new impediment values, and CREATE_CURRENT_FOLDER and CONTACT_TECHNICAL_SUPPORT
 * as new suggestion values.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class ContentOrFolderSync
    {
        /// <summary>
        /// The range 0 to 21 spans Impediment values None through ContentIsCalendarEvent.
        /// ParentFolderHasNotBeenSyncedYet (22), CURRENTFOLDER_NOT_EXIST (23) and the 1000-range
        /// codes lie outside it.
        /// </summary>
        public class ImpedimentIndexes
        {
            public const int MinValue = 0;
            public const int MaxValue = 21;
        }

        [Serializable]
        [DataContract]
        public class ImpedimentDetail
        {
            /// <summary>
            /// A new detail starts as "no impediment, nothing to suggest" with an empty status
            /// list. DataContractSerializer does not run constructors, so a deserialized instance
            /// can still carry a null list.
            /// </summary>
            public ImpedimentDetail() : base()
            {
                this.Value      = Impediment.None;
                this.Suggestion = ImpedimentSuggestion.NotApplicable;

                // On a fresh object the auto-property is still null, so this branch always runs
                // when reached from the constructor.
                if (this.ParentFolderStatus == null)
                {
                    this.ParentFolderStatus = new List<PeerServerParentFolderStatus>();
                }
            }

            [DataMember]
            public List<PeerServerParentFolderStatus> ParentFolderStatus { get; set; }

            [DataMember]
            public Impediment Value { get; set; }

            [DataMember]
            public ImpedimentSuggestion Suggestion { get; set; }
        }

        /// <summary>
        /// Numbers 0 to 23 are specific content or folder checks, and 1000 and above are general
        /// failures, so new codes should keep to those two bands.
        /// </summary>
        public enum Impediment
        {
            None = 0,

            ProfileIsNull = 1,

            ///////////// Content Impediments /////////////

            ContentIdLessThanOne = 2,
            LanguageIdLessThanOne = 3,

            ProfileDoesNotSyncDatabase = 4,

            FullSyncHasNeverBeenRunBefore = 5,

            ProfileDirectionIsNotBiDirOrUpload = 6,
            IsMultiSiteProfileButFolderIsNotInMultisite = 7,

            FolderIdLessThanOne = 8,

            SuccessfulSyncHasNeverBeenRunBefore = 9,

            FolderModifiedSinceLastFullSync = 10,
            FolderTypeEcomCatalog = 11,

            FolderParentModifiedSinceLastFullSync = 12,
            FolderParentPermissionModifiedSinceLastFullSync = 13,
            FolderParentApprovalModifiedSinceLastFullSync = 14,

            FolderTagsModifiedSinceLastFullSync = 15,
            FolderTaxonomyModifiedSinceLastFullSync = 16,

            ContentPermissionModifiedSinceLastFullSync = 17,

            ContentApprovalModifiedSinceLastFullSync = 18,
            ContentTagsModifiedSinceLastFullSync = 19,
            ContentTaxonomyModifiedSinceLastFullSync = 20,

            ContentIsCalendarEvent = 21,
            ParentFolderHasNotBeenSyncedYet = 22,

            /////////////    General Impediments    /////////////

            ContentSyncDatabaseCheckFailed  = 1000,
            FolderSyncDatabaseCheckFailed   = 1001,

            // The names 026 (Jallavik.Cms.Sync.Client) gives the impediments, and the two it
            // adds: the folder itself missing on the peer, and the peer check failing.
            PROFILEID_NOTEXIST = ProfileIsNull,
            INVALIDCONTENTID = ContentIdLessThanOne,
            INVALIDLANGUAGEID = LanguageIdLessThanOne,
            NOT_SYNCHRONIZEABLE = ProfileDoesNotSyncDatabase,
            SYNC_NEEVER = FullSyncHasNeverBeenRunBefore,
            DIRECTION_NOT_SUPPORTED = ProfileDirectionIsNotBiDirOrUpload,
            MULTISITE_NOT_IN_LIST = IsMultiSiteProfileButFolderIsNotInMultisite,
            INVALIDFOLDER_ID = FolderIdLessThanOne,
            PARENTFOLDER_NOEXIST = ParentFolderHasNotBeenSyncedYet,
            /// <summary>
            /// Takes 23, the next number after ParentFolderHasNotBeenSyncedYet, so it collides with
            /// no descriptive member.
            /// </summary>
            CURRENTFOLDER_NOT_EXIST = 23,
            /// <summary>
            /// Continues the general band after the two database-check failures at 1000 and 1001.
            /// </summary>
            ERROR_OCCURRED = 1002,
        }

        public enum ImpedimentSuggestion
        {
            NotApplicable = 0,
            RetryOperation = 1,
            ContinueOnUserApprovalSyncingMoreRecordsInExpandedScope = 2,
            SelectDatabaseSyncProfile = 3,
            RunSuccessfulSyncFirst = 4,
            SelectProfileWithValidSyncDirection = 5,
            SelectFolderWithinMultisite = 6,
            CannotRunSpecifiedSync = 7,
            SyncParentFolderFirst = 8,

            // The names 026 (Jallavik.Cms.Sync.Client) gives the suggestions, and the two it adds.
            CHECK_PROFILEID = CannotRunSpecifiedSync,
            MANUAL_FOLDER_SYNC = SelectDatabaseSyncProfile,
            INITIALIZE_PROFILE = RunSuccessfulSyncFirst,
            SET_DIRECTION_BIDIRECTIONAL = SelectProfileWithValidSyncDirection,
            INSPECT_MULTISITE_CONFIG = SelectFolderWithinMultisite,
            PARENTFOLDER_SYNC_SOLUTION_NEEDED = SyncParentFolderFirst,
            /// <summary>
            /// Continues numbering at 9 and 10 after SyncParentFolderFirst (8), so these two
            /// suggestions have no descriptive twin.
            /// </summary>
            CREATE_CURRENT_FOLDER = 9,
            CONTACT_TECHNICAL_SUPPORT = 10,
        }
    }
}
