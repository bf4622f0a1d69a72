using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Net;
using System.Web;
using Jallavik.ASM.AssetConfig;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.ASM.FileHandler
{
    /// <summary>
    /// A site that runs on several servers (DocumentManagerData.LoadBalanced) may hold a file on
    /// one server only: a server that lacks a requested file asks the site's other servers (the
    /// active rows of AssetServerTable) for it, marking its request so that they don't ask on.
    /// </summary>
    public static class LoadBalanceRequestFile
    {
        /// <summary>The query string key that marks a request one server makes of another.</summary>
        public const string RequestKey = "ekLoadBalanceRequest";

        public static bool isLoadBalanceFileRequest(HttpContext context)
        {
            return context != null && context.Request.QueryString[RequestKey] == "1";
        }

        /// <summary>The requested file from the first other server that has it; null when none has.</summary>
        public static byte[] GetFileFromNetwork(HttpContext context)
        {
            if (context == null || DocumentManagerData.Instance.LoadBalanced != 1)
            {
                return null;
            }
            string pathAndQuery = context.Request.Url.PathAndQuery;
            pathAndQuery += (pathAndQuery.IndexOf('?') < 0 ? "?" : "&") + RequestKey + "=1";
            foreach (string address in OtherServers())
            {
                try
                {
                    using (var client = new WebClient())
                    {
                        return client.DownloadData(new Uri(new Uri(address.Contains("://") ? address : "http://" + address), pathAndQuery));
                    }
                }
                catch (WebException)
                {
                }
            }
            return null;
        }

        public static string getMimeType(string extension)
        {
            return ConfigManager.GetMimeTypeForExt(extension);
        }

        private static List<string> OtherServers()
        {
            var servers = new List<string>();
            Database db = new DatabaseProviderFactory().CreateDefault();
            DbCommand cmd = db.GetSqlStringCommand("SELECT siteAddress FROM AssetServerTable WHERE active = 1 AND siteAddress <> @siteAddress");
            db.AddInParameter(cmd, "siteAddress", DbType.String, DocumentManagerData.Instance.UserDomain);
            using (IDataReader reader = db.ExecuteReader(cmd))
            {
                while (reader.Read())
                {
                    servers.Add(Convert.ToString(reader[0]));
                }
            }
            return servers;
        }
    }
}
