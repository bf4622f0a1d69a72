/*
 * A static facade that gets a proxy from ServiceProxyFactory or a provider from
 * DataProviderFactory on each call and forwards to it. It covers certificates, sites, staging
 * state and history. GetFriendlyConflictsMessage works only locally: it turns a conflict XML
 * payload into readable text.
 */
using System.Diagnostics.CodeAnalysis;
namespace Jallavik.Cms.Sync.Client
{
    using System;
    using System.Collections.Generic;

	using Jallavik.DbSync.Core;
	using Jallavik.FileSync.Common;

    public class ServerInformation
    {
        public static List<string> GetCertificates()
        {
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            return proxy.GetCertificates();
        }

        public static List<SiteConfiguration> GetSites(string server, string certificate)
        {
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            return proxy.GetSites(server, certificate);
        }

        public static bool IsStaged()
        {
            ISyncDataProvider syncDataProvider = DataProviderFactory.Create();
            return syncDataProvider.IsStaged();
        }

        public static List<SyncHistoryData> GetSynchronizationHistory()
        {
            ISyncDataProvider syncDataProvider = DataProviderFactory.Create();

            return syncDataProvider.GetHistoryData();
        }
       
        /// <summary>
        /// Deserializes the XML into a ConflictRowList and asks Message.FriendlyMessage for the
        /// text; the empty string is returned if either step throws.
        /// </summary>
        public static string GetFriendlyConflictsMessage(string xml)
        {
            string friendlyMessage = string.Empty;

            try
            {
                ConflictRowList rows = Serializer.Deserialize<ConflictRowList>(xml);
                friendlyMessage = DbSync.Core.Message.FriendlyMessage(rows);
            }
            catch (Exception exception)
            {
                // The exception and the raw XML are written together, and the exception is not
                // rethrown.
                ConsoleWriter.WriteLine(exception, xml);
            }

            return friendlyMessage;
        }
    }
}
