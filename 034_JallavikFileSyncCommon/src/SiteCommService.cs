/*
 * Groups constant action-name strings into nested classes: a one-way class holding a single name,
 * a request class holding the rest, and inside that a class of nine notification names. Every
 * value equals its member name except the two RemoteDebugger names, which use underscores. Several
 * names match value objects elsewhere in this document, such as CheckPeerServerFolderIdExistence
 * with CheckFolderIdExistenceParameter and CheckFolderIdExistenceResult, and GetAliasTargetDetails
 * with GetAliasTargetDetailsParameter and GetAliasTargetDetailsResult.
 */
using System.ServiceModel;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    #region SiteCommService

    public class SiteCommService
    {
        public class ExecuteOneWayActionOnPeerService
        {
            public const string HandleFileSyncJunkFiles = "HandleFileSyncJunkFiles";
        }

        /// <summary>
        /// Because these are const, each value is copied into every compiled caller, so changing a
        /// string only reaches callers that are rebuilt against the new value.
        /// </summary>
        public class ExecuteActionOnPeerService
        {
            public const string GetUrlEntityTypeHandler = "GetUrlEntityTypeHandler";
            /// <summary>
            /// Here the value differs from the member name: words are split by underscores, so a
            /// string lookup must use RemoteDebugger_SQL_Request, not the member name.
            /// </summary>
            public const string RemoteDebuggerSQLRequest = "RemoteDebugger_SQL_Request";
            /// <summary>
            /// Follows the same underscore form as the SQL request name above, not the member name.
            /// </summary>
            public const string RemoteDebuggerSiteDbRequest = "RemoteDebugger_SiteDb_Request";
            public const string GetAliasTargetDetails = "GetAliasTargetDetails";
            public const string UpdateEntitySyncStatusInDBBeforeSyncRun = "UpdateEntitySyncStatusInDBBeforeSyncRun";
            public const string UpdateEntitySyncStatusInDBAfterSyncRun = "UpdateEntitySyncStatusInDBAfterSyncRun";
            public const string CheckPeerServerFolderIdExistence = "CheckPeerServerFolderIdExistence";
            /// <summary>
            /// UGC and taxonomy scopes each have a Contents, Users and Groups action, matching
            /// Scopes.UGC and Scopes.Taxonomy in SyncConstants.
            /// </summary>
            public const string GetContentsForUGCScope = "GetContentsForUGCScope";
            public const string GetUsersForUGCScope = "GetUsersForUGCScope";
            public const string GetGroupsForUGCScope = "GetGroupsForUGCScope";
            public const string GetContentsForTaxonomyScope = "GetContentsForTaxonomyScope";
            public const string GetUsersForTaxonomyScope = "GetUsersForTaxonomyScope";
            public const string GetGroupsForTaxonomyScope = "GetGroupsForTaxonomyScope";
            public const string LoadParallelEntityScopeModel = "LoadParallelEntityScopeModel";
            /// <summary>
            /// Package scopes have Contents, Folders and Library actions, while the menu and
            /// collection scopes below have only a Contents action.
            /// </summary>
            public const string GetPackageContents = "GetPackageContents";
            public const string GetPackageFolders = "GetPackageFolders";
            public const string GetPackageLibrary = "GetPackageLibrary";
            public const string GetContentsForMenuScope = "GetContentsForMenuScope";
            public const string GetContentsForCollectionScope = "GetContentsForCollectionScope";
            public const string CheckSyncAlreadyInProgress = "CheckSyncAlreadyInProgress";
            public const string GetContentRelUrlByAssetId = "GetContentRelUrlByAssetId";
            public const string DeleteSpecifiedFiles = "DeleteSpecifiedFiles";
            public const string CreateFile = "CreateFile";
            public const string TargetFileOlderThanSourceFile = "TargetFileOlderThanSourceFile";
            public const string IsAnybodySyncingSameSetOfFoldersOnRemoteServer = "IsAnybodySyncingSameSetOfFoldersOnRemoteServer";
            /// <summary>
            /// The three Fire names, for eSync, database sync and folder sync, line up with the
            /// three groups in ESyncNotificationStrategy.
            /// </summary>
            public const string FireESyncStrategies = "FireESyncStrategies";
            public const string FireDatabaseSyncStrategies = "FireDatabaseSyncStrategies";
            public const string FireFolderSyncStrategies = "FireFolderSyncStrategies";
            public const string GetHashCodesForFiles = "GetHashCodesForFiles";
            public const string GetHashCodesForFileSync = "GetHashCodesForFileSync";
            public const string SetHashCodesForRemoteFiles = "SetHashCodesForRemoteFiles";
            public const string IsRemotePathFolder = "IsRemotePathFolder";
            public const string SetFileAttributesForRemoteFilesAction = "SetFileAttributesForRemoteFilesAction";
            public const string GetFileAttributesForFileSync = "GetFileAttributesForFileSync";

            /// <summary>
            /// These nine names form a grid of three sync kinds (ESync, DatabaseSync, FolderSync)
            /// by three outcomes (Start, Complete, Error). Adding a kind means adding all three
            /// outcome names so the grid stays complete.
            /// </summary>
            public class ESyncNotificationStrategy
            {
                public const string OnAfterESyncRunStartFromPeer = "OnAfterESyncRunStartFromPeer";
                public const string OnAfterESyncRunCompleteFromPeer = "OnAfterESyncRunCompleteFromPeer";
                public const string OnAfterESyncRunErrorFromPeer = "OnAfterESyncRunErrorFromPeer";
                public const string OnAfterDatabaseSyncRunStartFromPeer = "OnAfterDatabaseSyncRunStartFromPeer";
                public const string OnAfterDatabaseSyncRunCompleteFromPeer = "OnAfterDatabaseSyncRunCompleteFromPeer";
                public const string OnAfterDatabaseSyncRunErrorFromPeer = "OnAfterDatabaseSyncRunErrorFromPeer";
                public const string OnAfterFolderSyncRunStartFromPeer = "OnAfterFolderSyncRunStartFromPeer";
                public const string OnAfterFolderSyncRunCompleteFromPeer = "OnAfterFolderSyncRunCompleteFromPeer";
                public const string OnAfterFolderSyncRunErrorFromPeer = "OnAfterFolderSyncRunErrorFromPeer";
            }
        }
    }

    #endregion
}
