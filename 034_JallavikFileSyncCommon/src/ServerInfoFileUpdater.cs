/*
 * Brings server info records in line with site configuration data by matching them on connection
 * string and rewriting their site path and connection string. For each non-null site entry,
 * UpdateServerInfoFromSiteDbConfig first finds the records whose local connection string matches
 * and updates their local fields, then does the same for the remote connection string and remote
 * fields. Records are changed in place; none are added or removed.
 */
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.FileSync.Common
{
    public class ServerInfoFileUpdater
    {

        /// <summary>
        /// A null or empty entry list returns with no changes; otherwise serverInfoList must not be
        /// null, since Where is called on it.
        /// </summary>
        public static void UpdateServerInfoFromSiteDbConfig(SyncServerInfoList serverInfoList, List<SiteConfigurationData> siteConfigEntries)
        {
            if (siteConfigEntries == null || siteConfigEntries.Count == 0)
            {
                return;
            }

            for (int x = 0; x < siteConfigEntries.Count; x++)
            {
                if (siteConfigEntries[x] != null)
                {

                    // Because && binds tighter than ||, a record matches when the strings compare
                    // equal, or when ConnStringParser.GetValue gives equal results for both the
                    // "initial catalog"/"database" keys and the "server" key. A record whose
                    // string differs elsewhere can therefore still match, and it then takes the
                    // entry's string.
                    List<SyncServerInfo> matches1 = serverInfoList.Where(p => ConfigStringComparer.AreEqual(p.ConnectionInfo, siteConfigEntries[x].ConnectionInfo)
                        || //AKA: Connection strings do not match.
                        ConnStringParser.GetValue(p.ConnectionInfo, "initial catalog", "database") == ConnStringParser.GetValue(siteConfigEntries[x].ConnectionInfo, "initial catalog", "database")
                        &&  // AND
                        ConnStringParser.GetValue(p.ConnectionInfo, "server") == ConnStringParser.GetValue(siteConfigEntries[x].ConnectionInfo, "server") // Database Name or server name changed.
                   ).ToList<SyncServerInfo>();

                    // Each field is written only when it differs under ConfigStringComparer, so a
                    // value already equal under that comparer keeps its current form.
                    for (int y = 0; y < matches1.Count; y++)
                    {
                        if (!ConfigStringComparer.AreEqual(matches1[y].SitePath, siteConfigEntries[x].SitePath))
                        {
                            matches1[y].SitePath = siteConfigEntries[x].SitePath;
                        }
                        if (!ConfigStringComparer.AreEqual(matches1[y].ConnectionInfo, siteConfigEntries[x].ConnectionInfo))
                        {
                            matches1[y].ConnectionInfo = siteConfigEntries[x].ConnectionInfo;
                        }
                    }

                    // The same rule is applied to the remote side; a record can match both here
                    // and above and have both sides rewritten.
                    List<SyncServerInfo> matches2 = serverInfoList.Where(p => ConfigStringComparer.AreEqual(p.RemoteConnectionInfo, siteConfigEntries[x].ConnectionInfo)
                        || //AKA: Connection strings do not match.
                        ConnStringParser.GetValue(p.RemoteConnectionInfo, "initial catalog", "database") == ConnStringParser.GetValue(siteConfigEntries[x].ConnectionInfo, "initial catalog", "database")
                        &&  // AND
                        ConnStringParser.GetValue(p.RemoteConnectionInfo, "server") == ConnStringParser.GetValue(siteConfigEntries[x].ConnectionInfo, "server") // Database Name or server name changed.
                   ).ToList<SyncServerInfo>();

                    for (int y = 0; y < matches2.Count; y++)
                    {
                        // The entry's SitePath is stored as the remote site address.
                        if (!ConfigStringComparer.AreEqual(matches2[y].RemoteSiteAddress, siteConfigEntries[x].SitePath))
                        {
                            matches2[y].RemoteSiteAddress = siteConfigEntries[x].SitePath;
                        }
                        if (!ConfigStringComparer.AreEqual(matches2[y].RemoteConnectionInfo, siteConfigEntries[x].ConnectionInfo))
                        {
                            matches2[y].RemoteConnectionInfo = siteConfigEntries[x].ConnectionInfo;
                        }
                    }
                }
            }
        }
    }
}
