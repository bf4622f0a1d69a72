using Jallavik.Cms.CoreService;
using Jallavik.FileSync.Common;
using SyncDirection = Jallavik.FileSync.Common.SyncDirection;
using System;
using System.Data.SqlClient;

namespace Jallavik.Sync.Communication.ESync
{
    public static class ExtensionMethods
    {
        /// <summary>
        /// Gets the name of the sync server and database.
        /// </summary>
        /// <param name="siteConfiguration">The CMS synchronization configuration.</param>
        /// <returns></returns>
        public static string GetSyncServerDatabaseName(this SiteConfiguration siteConfiguration)
        {
            var serverName = siteConfiguration.ServerName;
            // The builder throws if the connection string is malformed or contains an unknown
            // keyword, so a bad configuration surfaces here as an exception.
            var connStringParser = new SqlConnectionStringBuilder(siteConfiguration.DatabaseConnString);
            var databaseName = "";
            if (!string.IsNullOrEmpty(connStringParser.InitialCatalog))
            {
                databaseName = connStringParser.InitialCatalog;
            }
            // Falls back to the data source only when no initial catalog is set, so a connection
            // string with neither yields "server/" with an empty part after the slash.
            if (databaseName == "" && !string.IsNullOrEmpty(connStringParser.DataSource))
            {
                databaseName = connStringParser.DataSource;
            }
            // For example, server "web01" with catalog "Content" gives "web01/Content".
            return String.Format("{0}/{1}", serverName, databaseName);
        }

        /// <summary>
        /// Gets the server display name for sending server. The sending server depends on whether sync direction is file 
        /// system to database or its other way.
        /// </summary>
        /// <param name="profileAction">The profile action.</param>
        /// <returns></returns>
        public static string GetSendingServerDisplayName(this SyncProfileActions profileAction)
        {
            var syncProfile = profileAction.ToSyncProfileInstance();
            // Any non-default direction makes the remote site the sender; only the default enum
            // value treats the local site as sender.
            return profileAction.SyncDirection != default(SyncDirection)
                ? syncProfile.RemoteSiteConfig.GetSyncServerDatabaseName()
                : syncProfile.LocalSiteConfig.GetSyncServerDatabaseName();
        }

        /// <summary>
        /// Gets the server display name for receiving server. The receiving server depends on whether sync direction is file 
        /// system to database or its other way.
        /// </summary>
        /// <param name="profileAction">The profile action.</param>
        /// <returns></returns>
        public static string GetReceivingServerDisplayName(this SyncProfileActions profileAction)
        {
            var syncProfile = profileAction.ToSyncProfileInstance();
            // Mirror of the sending-side choice: the two methods always pick opposite site
            // configurations for the same action, so they must be kept in step.
            return profileAction.SyncDirection != default(SyncDirection)
                ? syncProfile.LocalSiteConfig.GetSyncServerDatabaseName()
                : syncProfile.RemoteSiteConfig.GetSyncServerDatabaseName();
        }
    }
}
