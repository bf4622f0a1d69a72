
/*
 * Collects relative WCF endpoint paths for two sets of services, format strings for full endpoint
 * addresses, and fixed key and file-name strings. The two relative-path sets mirror each other:
 * most 85 paths end in '2' before '.svc', and the 80 paths do not. The full-address templates take
 * a host name in {0} and point at port 8732.
 */
namespace Jallavik.FileSync.Common
{
    public class ServerInfoConstants
    {
        /// <summary>
        /// Paths carry no scheme, host or port, so a caller must put a base address in front of
        /// them. DataSyncUrl85 and DataSyncUrl80 hold the same string, so choosing either reaches
        /// the same path.
        /// </summary>
        public class WcfUrls
        {
            // 8.5
            public const string DataSyncUrl85 = "Jallavik.DbSync.Service/DataSyncService.svc";
            public const string SyncCommSchedServiceUrl85 = "Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc";
            public const string SyncLoadBalServiceUrl85 = "Jallavik.Sync.Communication/SyncLoadBalanceService2.svc";
            public const string SiteCommServiceUrl85 = "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc";
            public const string FileSyncServiceUrl85 = "Jallavik.Sync.SyncServices/FileSyncService2.svc";
            public const string CmsHelperServiceUrl85 = "Jallavik.ASM.JallavikServices/CmsHelperService2.svc";
            public const string FileHelperSyncServiceUrl85 = "Jallavik.Sync.SyncServices/FileHelperSyncService2.svc";
            public const string SyncSearchServiceUrl85 = "Jallavik.Sync.SyncServices/SyncSearchService2.svc";
            public const string SyncScheduleServiceUrl85 = "Jallavik.Sync.SyncServices/SyncScheduleService2.svc";
            public const string SyncCommunicationServiceUrl85 = "Jallavik.Sync.Communication/SyncCommunicationService2.svc";
            public const string FileSyncHelperServiceUrl85 = "Jallavik.Sync.SyncServices/FileSyncHelperService2.svc";
            /// <summary>
            /// Along with DataSyncUrl85, this is one of two 85 paths without the '2' suffix, and it
            /// is the only path in this class with no 80 counterpart.
            /// </summary>
            public const string SyncQueueServiceUrl85 = "Jallavik.Sync.Communication/SyncQueueService.svc";

            // 8.0
            public const string DataSyncUrl80 = "Jallavik.DbSync.Service/DataSyncService.svc";
            public const string FileSyncServiceUrl80 = "Jallavik.Sync.SyncServices/FileSyncService.svc";
            public const string CmsHelperServiceUrl80 = "Jallavik.ASM.JallavikServices/CmsHelperService.svc";
            public const string FileHelperSyncServiceUrl80 = "Jallavik.Sync.SyncServices/FileHelperSyncService.svc";
            public const string SiteCommServiceUrl80 = "Jallavik.Sync.SyncServices/SiteCommunicationService.svc";
            public const string SyncSearchServiceUrl80 = "Jallavik.Sync.SyncServices/SyncSearchService.svc";
            public const string SyncScheduleServiceUrl80 = "Jallavik.Sync.SyncServices/SyncScheduleService.svc";
            public const string SyncCommSchedServiceUrl80 = "Jallavik.Sync.Communication/SyncCommunicationScheduleService.svc";
            public const string SyncLoadBalServiceUrl80 = "Jallavik.Sync.Communication/SyncLoadBalanceService.svc";
            public const string SyncCommunicationServiceUrl80 = "Jallavik.Sync.Communication/SyncCommunicationService.svc";
            public const string FileSyncHelperServiceUrl80 = "Jallavik.Sync.SyncServices/FileSyncHelperService.svc";       
        }

        public class ServiceUrls
        {
            public const string SiteCommunicationServiceUrl = "http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc";
            public const string SyncCommunicationScheduleServiceUrl = "http://{0}:8732/Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc";
        }

        /// <summary>
        /// These strings equal their member names. Because they are const, callers compile the
        /// value in, and a changed value takes effect only in code rebuilt against it.
        /// </summary>
        public const string RemoteServerUrl = "RemoteServerUrl";
        public const string RemoteServerName = "RemoteServerName";
        public const string RelationshipToken = "RelationshipToken";
        public const string Migrated = "Migrated";

        /// <summary>
        /// Neither name has an extension; the 85 name is the 80 name with '85' appended.
        /// </summary>
        public const string ServerInfo80XmlFileName = "ServerInfo";
        public const string ServerInfo85XmlFileName = "ServerInfo85";
    }
}
