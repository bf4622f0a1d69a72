/*
 * Data contract for the sync dialogs: the local connection, server name, local site paths,
 * multisite folders and local server IP address.
 */
using System.Collections.Generic;
using System.Net;
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncDialogsView
    {
        ConnectionInfo LocalConnection { get; set; }
        string ServerName { get; set; }
        List<string> LocalSitePaths { get; set; }
        List<FolderData> MultiSites { get; set; }
        IPAddress LocalServerIPAddress { get; set; }
    }
}
