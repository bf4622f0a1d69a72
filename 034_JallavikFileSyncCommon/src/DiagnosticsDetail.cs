namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// Represents diagnostics details.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DiagnosticsDetail
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DiagnosticsDetail" /> class.
        /// </summary>
        public DiagnosticsDetail()
        {
            // Both dictionaries start empty rather than null, so callers can add named values
            // straight away without a null check on a fresh instance.
            this.TextValues = new Dictionary<string, string>();
            // Each extended value maps a name to a list of rows, and each row is its own set of
            // name and value pairs.
            this.ExtendedValues = new Dictionary<string, List<Dictionary<string, string>>>();
        }

        /// <summary>
        /// Gets or sets the item sub type.
        /// </summary>
        /// <value>
        /// The item sub type.
        /// </value>
        [DataMember]
        public VisualizedItemSubType ItemSubType { get; set; }

        /// <summary>
        /// Gets or sets the item type.
        /// </summary>
        /// <value>
        /// The item type.
        /// </value>
        [DataMember]
        public VisualizedItemType ItemType { get; set; }

        /// <summary>
        /// Gets or sets the name of the server.
        /// </summary>
        /// <value>
        /// The name of the server.
        /// </value>
        [DataMember]
        public string ServerName { get; set; }

        /// <summary>
        /// Gets or sets the text value.
        /// </summary>
        /// <value>
        /// The text value.
        /// </value>
        [DataMember]
        public string TextValue { get; set; }

        /// <summary>
        /// Gets or sets named text values.
        /// </summary>
        /// <value>
        /// Named text values.
        /// </value>
        [DataMember]
        public Dictionary<string, string> TextValues { get; set; }

        /// <summary>
        /// Gets or sets extended values.
        /// </summary>
        /// <value>
        /// Extended values.
        /// </value>
        [DataMember]
        public Dictionary<string, List<Dictionary<string, string>>> ExtendedValues { get; set; }
        
        /// <summary>
        /// Gets or sets the numeric value.
        /// </summary>
        /// <value>
        /// The numeric value.
        /// </value>
        [DataMember]
        public int? NumericValue { get; set; }

        /// <summary>
        /// Gets or sets the bool value.
        /// </summary>
        /// <value>
        /// The bool value.
        /// </value>
        [DataMember]
        public bool? BoolValue { get; set; }

        /// <summary>
        /// Gets or sets the time stamp.
        /// </summary>
        /// <value>
        /// The time stamp.
        /// </value>
        [DataMember]
        public DateTime? TimeStamp { get; set; }

        /// <summary>
        /// Class that defines constants used to store the Named Values
        /// </summary>
        public class Constants
        {
            /// <summary>
            /// Const storage variables for the FileWatcherHandledEvent Name Value
            /// </summary>
            public const string LBFileWatcherEventHandler_FileWatcherEventHandledEvent_FileName = "LBFileWatcherEventHandler_FileWatcherEventHandledEvent_FileName";
            /// <summary>
            /// Const storage variables for the FileWatcherHandledEvent Change Type
            /// </summary>
            public const string LBFileWatcherEventHandler_FileWatcherEventHandledEvent_ChangeType = "LBFileWatcherEventHandler_FileWatcherEventHandledEvent_ChangeType";
            /// <summary>
            /// Const storage variables for the Server Name
            /// </summary>
            public const string LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent_ServerName = "LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent_ServerName";
            /// <summary>
            /// Const for Server completed Name
            /// </summary>
            public const string LoadBalancerQueueWorkHandler_LoadBalancerSyncCompletedEvent_ServerName = "LoadBalancerQueueWorkHandler_LoadBalancerSyncCompletedEvent_ServerName";
            /// <summary>
            /// Const storage variables for the Server synceditems path
            /// </summary>
            public const string LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent_SyncedItems = "LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent_SyncedItems";
            /// <summary>
            /// Const storage variables for Client Name
            /// </summary>
            public const string SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent_ClientName = "SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent_ClientName";
            /// <summary>
            /// Const storage varibles for SyncLoadBalanceService status
            /// </summary>
            public const string SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent_Status = "SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent_Status";
            /// <summary>
            /// Const storage variables for server name that the current cms instance is talking to 
            /// </summary>
            public const string DrareZa_ServerName = "DrareZa_ServerName";
        }
    }
}
