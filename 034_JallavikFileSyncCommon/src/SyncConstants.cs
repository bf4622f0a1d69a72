/*
 * Holds the string constants shared by the sync code: scope names and two internal scope lists,
 * connection-string keywords, eSync status format strings, performance-counter names with help
 * texts, short status prefixes and file-sync markers. The scope lists are built once in static
 * readonly fields and exposed through internal getters, so every read returns the same List
 * object. Counter constants come in name and help pairs. The initiating-server and peer-server
 * sets reuse the same help texts and keep distinct names through their suffixes. Apart from the
 * two lists, nothing here holds state.
 */
using System.Collections.Generic;

namespace Jallavik.FileSync.Common
{
    #region SyncConstants

    public class SyncConstants
    {
        /// <summary>
        /// Every scope value is a lowercase word, so mixed-case input matches only if compared
        /// case-insensitively or lowercased first.
        /// </summary>
        public class Scopes
        {
            /// <summary>
            /// Jallavik is the master scope; it is the one entry that appears in the first list
            /// below but not in the second.
            /// </summary>
            public const string Jallavik = "jallavik";
            /// <summary>
            /// Workflow, Custom, History, Aspnet, Search and Notification are names only; neither
            /// list below includes them. Content through Collections appear in both lists.
            /// </summary>
            public const string Workflow = "workflow";
            public const string Custom = "custom";
            public const string History = "history";
            public const string Aspnet = "aspnet";
            public const string Search = "search";
            public const string Notification = "notification";

            public const string Content = "content";
            public const string Folder = "folder";
            public const string Groups = "groups";
            public const string PackageDefn = "packagedefn";
            public const string UGC = "ugc";
            public const string Users = "users";
            public const string Taxonomy = "taxonomy";
            public const string Menu = "menu";
            public const string Collections = "collections";

            /// <summary>
            /// Internal, so only this assembly can read the list. It holds 10 entries, Jallavik
            /// first and then the nine entity scopes in declaration order, while the other list
            /// holds 9.
            /// </summary>
            internal static List<string> AllRealMasterScopesWithOwnScopeModel
            {
                get { return _allRealMasterScopesWithOwnScopeModel; }
            }

            /// <summary>
            /// Same as the master list minus Jallavik; the two lists must be kept in step when a
            /// scope is added.
            /// </summary>
            internal static List<string> AllScopesWithScopeModelExceptOnesInMasterModel
            {
                get { return _allScopesWithScopeModelExceptOnesInMasterModel; }
            }

            /// <summary>
            /// Readonly fixes the reference but not the contents. The list is created once when the
            /// class initialises and the same instance is returned on every read, so Add or Remove
            /// on it changes what every later reader sees.
            /// </summary>
            private static readonly List<string> _allRealMasterScopesWithOwnScopeModel = new List<string>
                                                                                             {
                                                                                                 Jallavik, Content, Folder,
                                                                                                 Groups, PackageDefn,
                                                                                                 UGC, Users,
                                                                                                 Taxonomy, Menu,
                                                                                                 Collections
                                                                                             };

            /// <summary>
            /// Holds exactly the entries of the master list after Jallavik, in the same order.
            /// </summary>
            private static readonly List<string> _allScopesWithScopeModelExceptOnesInMasterModel = new List<string>
                                                                                                       {
                                                                                                           Content,
                                                                                                           Folder,
                                                                                                           Groups,
                                                                                                           PackageDefn,
                                                                                                           UGC, Users,
                                                                                                           Taxonomy,
                                                                                                           Menu,
                                                                                                           Collections
                                                                                                       };
        }

        /// <summary>
        /// These keywords are lowercase. In SQL Server connection strings 'initial catalog' and
        /// 'database' name the same setting, so code looking for the database name may need to
        /// check both.
        /// </summary>
        public class ConnStringParams
        {
            public const string InitialCatalog = "initial catalog";
            public const string Database = "database";
            public const string Server = "server";
        }

        /// <summary>
        /// Each format string has one {0} slot: string.Format(EsyncStarted, "content") gives 'eSync
        /// (content) Started'. The text around {0} is the same in all three, and only the trailing
        /// state word differs.
        /// </summary>
        public const string EsyncStarted = "eSync ({0}) Started";
        public const string EsyncCompleted = "eSync ({0}) Completed";
        public const string EsyncError = "eSync ({0}) Errored Out";

        /// <summary>
        /// Holds names for Windows performance counters in one category. Each counter constant is
        /// followed by a Help constant with its description, so a new counter needs both. Counter
        /// names in one category must be distinct, which is why initiating and peer variants differ
        /// by suffix. DefaultMachineName '.' is the System.Diagnostics shorthand for the local
        /// computer.
        /// </summary>
        internal class PerfCounters
        {
            /// <summary>
            /// The category name and help string describe the category as a whole, not any single
            /// counter.
            /// </summary>
            internal const string CategoryName = "Jallavik Windows Service - Performance Counters";
            internal const string CategoryHelp = "Performance Counters for the Jallavik Windows Service";

            #region Windows EWS Service Level Performance Counters

            // Total no. of Exceptions

            internal const string TotalExceptions = "Jallavik Windows Service Exceptions Total";
            internal const string TotalExceptionsHelp = "The total number of Jallavik Windows Service Exceptions.";
            /// <summary>
            /// RecreatePerfCounters is not a counter and has no Help partner. Its value equals its
            /// own name, unlike the descriptive counter names around it.
            /// </summary>
            internal const string RecreatePerfCounters = "RecreatePerfCounters";

            // The machine name (for Collection purposes)

            internal const string DefaultMachineName = ".";

            // Total number of database write operations

            internal const string TotalDatabaseWriteOperations = "EWS - Database Write Operations Total";
            /// <summary>
            /// The database read and write totals share the 'EWS - ' prefix with the timer and
            /// thread counters. File-sync counters use 'File Sync - ' and the remote WCF counter
            /// uses 'eSync - '.
            /// </summary>
            internal const string TotalDatabaseWriteOperationsHelp = "The total number of database write operations performed by the Jallavik Windows service.";

            // Total number of database read operations

            internal const string TotalDatabaseReadOperations = "EWS - Database Read Operations Total";
            internal const string TotalDatabaseReadOperationsHelp = "The total number of database read operations performed by the Jallavik Windows service.";
            #endregion

            #region FileSync Level Performance Counters

            /// <summary>
            /// These two totals have no initiating or peer variant, unlike the counters that
            /// follow.
            /// </summary>
            internal const string TotalTempFilesDeleted = "File Sync - Temporary Files Deleted Total";
            internal const string TotalTempFilesDeletedHelp = "The total number of temporary files deleted by the EWS so far.";
            internal const string TotalFilesIndexedForHashCode = "File Sync - Site Files Indexed for Hash Code Total";
            internal const string TotalFilesIndexedForHashCodeHelp = "The total number of site files indexed for hash codes by the EWS so far.";
            
            #endregion

            #region Initiating Server Performance Counters

            #region Local FileSync Level Performance Counters - Initiating Server

            // EWS - Completed Work Counter 
            internal const string InitiatingServerLocalFileSyncCompletedWork = "File Sync - Completed Work on Initiating Server";
            /// <summary>
            /// Completed work is read against the total-work counter below. For example, 30 done
            /// out of 120 means 25% progress. Only the initiating server has this pair.
            /// </summary>
            internal const string InitiatingServerLocalFileSyncCompletedWorkHelp = "The counter indicates the amount of work completed out of the total work to be done.";

            // EWS - Total Work Counter 
            internal const string InitiatingServerLocalFileSyncTotalWork = "File Sync - Total Work on Initiating Server";
            internal const string InitiatingServerLocalFileSyncTotalWorkHelp = "This counter indicates the total work to be done by file sync.";

            // EWS - Total Changes (Applied)  
            internal const string InitiatingServerLocalFileSyncAppliedChangeCounter = "File Sync - Changes Applied (Total) on Initiating Server";
            internal const string InitiatingServerLocalFileSyncAppliedChangeCounterHelp = "This counter is incremented when a file change has been applied";

            // Total Changes (Detecting Change - VS)   
            internal const string InitiatingServerLocalFileSyncDetectingChangeCounter = "File Sync - Detecting Changes (Total) on Initiating Server";
            /// <summary>
            /// Detecting increments once per directory before its pass starts, and Detected once
            /// per finished pass. A root with two subfolders therefore adds 3 to Detecting, per the
            /// help text.
            /// </summary>
            internal const string InitiatingServerLocalFileSyncDetectingChangeCounterHelp = "This counter is incremented for every directory during a change detection pass, including the root directory. This is incremented before change detection begins for that folder.";

            // Total Changes (Detected - VS)  
            internal const string InitiatingServerLocalFileSyncDetectedChangeCounter = "File Sync - Changes Detected (Total) on Initiating Server";
            internal const string InitiatingServerLocalFileSyncDetectedChangeCounterHelp = "This counter is incremented when a change detection pass is complete.";

            // EWS - Copying File (Total)

            internal const string InitiatingServerLocalFileSyncCopyingFileCounter = "File Sync - Copying File (Total) on Initiating Server";
            /// <summary>
            /// Copying increments repeatedly during a single file copy, so its total is not a count
            /// of files.
            /// </summary>
            internal const string InitiatingServerLocalFileSyncCopyingFileCounterHelp = "This counter is incremented periodically to show progress while a file is being copied.";

            // EWS - Total Changes (Applying)   

            internal const string InitiatingServerLocalFileSyncApplyingChangeCounter = "File Sync - Applying Changes (Total) on Initiating Server";
            /// <summary>
            /// Applying increments before a change is tried and Applied after it has been applied.
            /// For example, 10 applying and 8 applied leaves 2 changes tried but not applied.
            /// </summary>
            internal const string InitiatingServerLocalFileSyncApplyingChangeCounterHelp = "This counter is incremented when a file change is about to be tried";

            #endregion

            #region Remote File Sync Level Related Performance Counters - Initiating Server

            // Total File Upload Client Calls - In case of downloads (even the POST for batch download is applicable)

            internal const string InitiatingServerRemoteFileSyncTotalFileUploadClientCalls = "File Sync - File Upload Calls (Total) from Initiating Server";
            /// <summary>
            /// These two and the skipped and conflict names below end in 'from Initiating Server',
            /// while the local counters above end in 'on Initiating Server'.
            /// </summary>
            internal const string InitiatingServerRemoteFileSyncTotalFileUploadClientCallsHelp = "This counter indicates the total number of upload calls to the remote EWS server";

            // Total File Upload Client Preview Calls - In case of downloads

            internal const string InitiatingServerRemoteFileSyncTotalFileUploadClientPreviewCalls = "File Sync - File Upload Preview Calls (Total) from Initiating Server";
            internal const string InitiatingServerRemoteFileSyncTotalFileUploadClientPreviewCallsHelp = "This counter indicates the total number of upload preview calls";

            // EWS - Skipped File Detected 

            internal const string InitiatingServerLocalFileSyncSkippedFileDetectedCounter = "File Sync - Files Skipped Change Detection (Total) from Initiating Server";
            /// <summary>
            /// Skipped-file counts items left out of change detection, while the skipped-change
            /// counter below counts changes that were skipped.
            /// </summary>
            internal const string InitiatingServerLocalFileSyncSkippedFileDetectedCounterHelp = "This counter increments when a file or folder is not analyzed during change detection";

            // EWS - Total Changes (Skipped)

            internal const string InitiatingServerLocalFileSyncSkippedChangeCounter = "File Sync - Changes Skipped (Total) from Initiating Server";
            internal const string InitiatingServerLocalFileSyncSkippedChangeCounterHelp = "The counter increments when a change is skipped";

            #endregion

            #region Overall File Sync Level Performance Counters - Initiating Server

            // EWS - Conflicts Detected

            internal const string InitiatingServerFileSyncItemConflictCounter = "File Sync - Conflicts Detected (Total) from Initiating Server";
            /// <summary>
            /// The help text is the same word for word as the peer conflict counter's; only the
            /// suffix of the name separates them.
            /// </summary>
            internal const string InitiatingServerFileSyncItemConflictCounterHelp = "This counter increments when a conflict is detected (locally or remotely)";

            #endregion

            #endregion

            #region Peer Server Performance Counters

            #region Local FileSync Level Performance Counters - Peer Server

            // EWS - Total Changes (Detecting Change - VS)   
            internal const string PeerServerLocalFileSyncDetectingChangeCounter = "File Sync - Detecting Changes (Total) on Peer Server";
            /// <summary>
            /// Peer counters repeat the initiating help texts. There is no peer completed-work or
            /// total-work pair, so a progress fraction exists only on the initiating side.
            /// </summary>
            internal const string PeerServerLocalFileSyncDetectingChangeCounterHelp = "This counter is incremented for every directory during a change detection pass, including the root directory. This is incremented before change detection begins for that folder.";

            // EWS - Total Changes (Detected - VS)  
            internal const string PeerServerLocalFileSyncDetectedChangeCounter = "File Sync - Changes Detected (Total) on Peer Server";
            internal const string PeerServerLocalFileSyncDetectedChangeCounterHelp = "This counter is incremented when a change detection pass is complete.";

            // EWS - Copying File (Total)
            internal const string PeerServerLocalFileSyncCopyingFileCounter = "File Sync - Copying File (Total) on Peer Server";
            internal const string PeerServerLocalFileSyncCopyingFileCounterHelp = "This counter is incremented periodically to show progress while a file is being copied.";

            // EWS - Total Changes (Applying)  
            internal const string PeerServerLocalFileSyncApplyingChangeCounter = "File Sync - Applying Changes (Total) on Peer Server";
            internal const string PeerServerLocalFileSyncApplyingChangeCounterHelp = "This counter is incremented when a file change is about to be tried";

            // EWS - Total Changes (Applied)  

            internal const string PeerServerLocalFileSyncAppliedChangeCounter = "File Sync - Changes Applied (Total) on Peer Server";
            internal const string PeerServerLocalFileSyncAppliedChangeCounterHelp = "This counter is incremented when a file change has been applied";

            #endregion

            #region Remote File Sync Level Related Performance Counters - Peer Server

            // Total File Download Requests - In case of downloads (Including POST for batch download)

            internal const string PeerServerFileSyncTotalFileDownloadRequests = "File Sync - File Download Requests (Total) on Peer Server";
            /// <summary>
            /// Download and upload request counters exist only for the peer; the initiating side
            /// counts upload client calls and preview calls instead.
            /// </summary>
            internal const string PeerServerFileSyncTotalFileDownloadRequestsHelp = "The total number of file download requests on the peer server";

            // Total File Upload Requests - In case of downloads (Including POST for batch download)

            internal const string PeerServerFileSyncTotalFileUploadRequests = "File Sync - File Upload Requests (Total) on Peer Server";
            internal const string PeerServerFileSyncTotalFileUploadRequestsHelp = "The total number of file upload requests on the peer server";

            // EWS - Skipped File Detected 

            internal const string PeerServerLocalFileSyncSkippedFileDetectedCounter = "File Sync - Files Skipped Change Detection (Total) from Peer Server";
            /// <summary>
            /// These names match the initiating skip counters except for the 'Peer Server' suffix,
            /// which keeps the two sets distinct in the category.
            /// </summary>
            internal const string PeerServerLocalFileSyncSkippedFileDetectedCounterHelp = "This counter increments when a file or folder is not analyzed during change detection";

            // EWS - Total Changes (Skipped)

            internal const string PeerServerLocalFileSyncSkippedChangeCounter = "File Sync - Changes Skipped (Total) from Peer Server";
            internal const string PeerServerLocalFileSyncSkippedChangeCounterHelp = "The counter increments when a change is skipped";

            #endregion

            #region Overall File Sync Level Performance Counters - Peer Server

            // EWS - Conflicts Detected

            internal const string PeerServerFileSyncItemConflictCounter = "File Sync - Conflicts Detected (Total) from Peer Server";
            internal const string PeerServerFileSyncItemConflictCounterHelp = "This counter increments when a conflict is detected (locally or remotely)";

            #endregion

            #endregion

            #region eSync Level Performance Counters

            #region Remote WCF Call Specific Performance Counters

            // EWS - Total Remote Calls Made
            internal const string RemoteWCFCallsMadeCounter = "eSync - Total Number of Remote WCF calls made from the service";
            /// <summary>
            /// The help text says this counts remote WCF calls started from the service itself.
            /// </summary>
            internal const string RemoteWCFCallsMadeCounterHelp = "The total number of remote WCF calls initiated from the service";

            #endregion

            #region Windows Service Timer Creation Performance Counters

            // EWS - Total Timers Created

            internal const string NumberOfTimersCreatedCounter = "EWS - Approximate Total Number of Timers alive currently";
            /// <summary>
            /// The timer and thread counters describe objects currently alive, so they show a
            /// current level rather than a growing sum like the Total counters above.
            /// </summary>
            internal const string NumberOfTimersCreatedCounterHelp = "The approximate total number of timer objects currently alive within the service";

            #endregion

            #region Windows Service Thread Creation Performance Counters

            // EWS - Total Threads Created

            internal const string NumberOfThreadsCreatedCounter = "EWS - Approximate Total Number of Threads alive currently";
            internal const string NumberOfThreadsCreatedCounterHelp = "The approximate total number of threads currently alive within the service.";

            #endregion

            #endregion
        }

        /// <summary>
        /// Short prefixes, one per counter kind: APC# applying, AC# applied, DC# detecting, DCD#
        /// detected, CF# copying. The trailing '#' keeps any prefix from being the start of
        /// another; DC# does not match the start of DCD#.
        /// </summary>
        public class StatusDisplayConstants
        {
            public const string ApplyingChange = "APC#";
            public const string AppliedChange = "AC#";
            public const string DetectingChange = "DC#";
            public const string DetectedChange = "DCD#";
            public const string CopyingFile = "CF#";
        }

        /// <summary>
        /// Two upper-case marker strings with underscores and one fixed message. None of the three
        /// takes format arguments.
        /// </summary>
        public class FileSync
        {
            public const string FileDoesNotExist = "FILE_DOES_NOT_EXIST";
            public const string HashGenerationError = "HASH_GENERATION_ERROR";
            public const string WarningErrorMessage = "This is a Microsoft File Sync Framework bug which can be ignored";
        }
    }

    #endregion
}
