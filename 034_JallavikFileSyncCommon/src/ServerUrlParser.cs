/*
 * Rewrites the service endpoint paths inside server URLs. MigrateFrom80To85Url moves older
 * endpoint paths to their "2" counterparts, and ReplaceUrl folds four retired endpoints into the
 * site communication endpoint. Each Get…ServiceUrl method first normalises with ReplaceUrl and
 * then swaps the site communication path for the one service it needs. All replacements go through
 * FailsafeReplace except that final swap, which is case-sensitive. The record-level methods apply
 * the string methods to both the local and the remote URL of a SyncServerInfo.
 */
using System;

namespace Jallavik.FileSync.Common
{
    public static class ServerUrlParser
    {
        // Migrates a 8.0, 8.1, 8.2, 8.5.0 URL to the 8.5.1 URL for the service.
        public static void MigrateWCFUrlsFrom80To85(SyncServerInfo record)
        {
            if (record == null)
            {
                return;
            }

            // Null URLs stay null, whereas MigrateFrom80To85Url would turn them into empty
            // strings.
            if (record.ServerUrl != null)
            {
                record.ServerUrl = ServerUrlParser.MigrateFrom80To85Url(record.ServerUrl);
            }
            if (record.RemoteServerUrl != null)
            {
                record.RemoteServerUrl = ServerUrlParser.MigrateFrom80To85Url(record.RemoteServerUrl);
            }
        }

        // Migrates a 8.0, 8.1, 8.2, 8.5.0 URL to the 8.5.1 URL for the service.
        public static string MigrateFrom80To85Url(string url)
        {
            // Null or empty input comes back as an empty string, never null.
            if (string.IsNullOrEmpty(url))
            {
                return "";
            }

            // Each search text has ".svc" right after the service name, so it does not match the
            // already migrated "...2.svc" form, and running the migration twice leaves the URL as
            // it was.
            url = FailsafeReplace(url, "Jallavik.Sync.SyncServices/FileSyncService.svc", "Jallavik.Sync.SyncServices/FileSyncService2.svc");
            url = FailsafeReplace(url, "Jallavik.ASM.JallavikServices/CmsHelperService.svc", "Jallavik.ASM.JallavikServices/CmsHelperService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.SyncServices/FileHelperSyncService.svc", "Jallavik.Sync.SyncServices/FileHelperSyncService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.SyncServices/SiteCommunicationService.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.SyncServices/SyncSearchService.svc", "Jallavik.Sync.SyncServices/SyncSearchService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.SyncServices/SyncScheduleService.svc", "Jallavik.Sync.SyncServices/SyncScheduleService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.Communication/SyncCommunicationScheduleService.svc", "Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.Communication/SyncLoadBalanceService.svc", "Jallavik.Sync.Communication/SyncLoadBalanceService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.Communication/SyncCommunicationService.svc", "Jallavik.Sync.Communication/SyncCommunicationService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.SyncServices/FileSyncHelperService.svc", "Jallavik.Sync.SyncServices/FileSyncHelperService2.svc");
            return url;
        }


        // Parses out any inactive services 
        // Replaced DataSyncService/DataSyncService.svc with SiteCommunicationService2/SiteCommunicationService2.svc
        // Replaced SyncCommunicationScheduleService2 with SiteCommunicationService2
        // Replaced SyncLoadBalanceService2 with SiteCommunicationService2
        // Replaced FileSyncService2 with SiteCommunicationService2

        public static string ReplaceUrl(string url)
        {
            if (string.IsNullOrEmpty(url))
            {
                return "";
            }

            url = FailsafeReplace(url, "Jallavik.DbSync.Service/DataSyncService.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
            url = FailsafeReplace(url, "Jallavik.Sync.Communication/SyncLoadBalanceService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
            // FileSyncService2 is itself produced by MigrateFrom80To85Url, so a URL passed through
            // that method and then this one ends on SiteCommunicationService2.svc.
            url = FailsafeReplace(url, "Jallavik.Sync.SyncServices/FileSyncService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");

            return url;
        }

        /// <summary>
        /// searchedText must be non-empty, because String.Replace throws on an empty search value.
        /// </summary>
        public static string FailsafeReplace(string text, string searchedText, string replacerText)
        {
            // Try first replace: do direct.
            text = text.Replace(searchedText, replacerText);
            if (text.ToLower().IndexOf(searchedText.ToLower()) > -1)
            {
                // Last resort: Try to fix any bad server url configurations: search and contain but case does not match...
                text = text.ToLower().Replace(searchedText.ToLower(), replacerText.ToLower());
            }
            return text;
        }

        public static void ParseServerUrlForSiteCommService(SyncServerInfo syncServerInfo)
        {
            if (syncServerInfo == null)
            {
                return;
            }

            // As in MigrateWCFUrlsFrom80To85, null URLs are left null here.
            if (syncServerInfo.ServerUrl != null)
            {
                syncServerInfo.ServerUrl = ReplaceUrl(syncServerInfo.ServerUrl);
            }
            if (syncServerInfo.RemoteServerUrl != null)
            {
                syncServerInfo.RemoteServerUrl = ReplaceUrl(syncServerInfo.RemoteServerUrl);
            }
        }

        // The input connection string will be a Site Communication Service URL, unavoidably.
        public static string GetSiteCommServiceUrl(string siteUrl)
        {
            if (string.IsNullOrEmpty(siteUrl))
            {
                return "";
            }

            // Only ReplaceUrl is applied, so a URL for any endpoint outside the four retired ones
            // comes back with its path unchanged.
            siteUrl = ReplaceUrl(siteUrl);

            return siteUrl;
        }

        // The input connection string will be a Site Communication Service URL, unavoidably.
        public static string GetLoadBalServiceUrl(string siteUrl)
        {
            if (string.IsNullOrEmpty(siteUrl))
            {
                return ""; ;
            }

            siteUrl = ReplaceUrl(siteUrl);

            // This Replace is case-sensitive, so it only takes effect when the URL holds the site
            // communication path in exactly this casing; a URL lowercased by FailsafeReplace keeps
            // its site communication path.
            siteUrl = siteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.Communication/SyncLoadBalanceService2.svc");

            return siteUrl;
        }

        // The input connection string will be a Site Communication Service URL, unavoidably.
        public static string GetSearchServiceUrl(string siteUrl)
        {
            if (string.IsNullOrEmpty(siteUrl))
            {
                return ""; ;
            }

            siteUrl = ReplaceUrl(siteUrl);

            // A ".../SyncSearchService2.svc" URL is untouched by ReplaceUrl and comes back
            // unchanged, while ".../FileSyncService2.svc" is first turned into the site
            // communication path and then into the search path.
            siteUrl = siteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.SyncServices/SyncSearchService2.svc");

            return siteUrl;
        }

        // The input connection string will be a Site Communication Service URL, unavoidably.
        public static string GetDataSyncServiceUrl(string siteUrl)
        {
            if (string.IsNullOrEmpty(siteUrl))
            {
                return "";
            }

            siteUrl = ReplaceUrl(siteUrl);

            // ReplaceUrl turns a data sync URL into the site communication path and this line
            // turns it back, so both forms end up at DataSyncService.svc in the DbSync.Service
            // folder.
            siteUrl = siteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.DbSync.Service/DataSyncService.svc");

            return siteUrl;
        }

        // The input connection string will be a Site Communication Service URL, unavoidably.
        public static string GetFileSyncServiceUrl(string siteUrl)
        {
            if (string.IsNullOrEmpty(siteUrl))
            {
                return "";
            }

            siteUrl = ReplaceUrl(siteUrl);

            // ReplaceUrl maps FileSyncService2.svc to the site communication path and this line
            // maps it back, so a file sync URL survives the normalisation.
            siteUrl = siteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.SyncServices/FileSyncService2.svc");

            return siteUrl;
        }

        // The input connection string will be a Site Communication Service URL, unavoidably.
        public static string GetFileHelperSyncServiceUrl(string siteUrl)
        {
            if (string.IsNullOrEmpty(siteUrl))
            {
                return "";
            }

            siteUrl = ReplaceUrl(siteUrl);

            // Any of the five inputs that ReplaceUrl leaves as the site communication path ends up
            // at FileHelperSyncService2.svc.
            siteUrl = siteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.SyncServices/FileHelperSyncService2.svc");

            return siteUrl;
        }
    }
}
