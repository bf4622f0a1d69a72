using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication.ContentServiceReference;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Helper class: Handler of the sync CMS strategy.
    /// To reduce external sound in the main E-Sync Service class,
    /// All related code has been moved to this class.
    /// </summary>
    internal static class SyncCmsStrategyHandler
    {
        /// <summary>
        /// Fires the pre-sync strategies in the CMS. This allows the 
        /// CMS to perform customized tasks before the sync runs.
        /// </summary>
        /// <param name="direction">The direction of the sync (inbound, outbound, or bi-directional).</param>
        /// <param name="localWebUrl">The CMS Web URL of the local server.</param>
        /// <param name="remoteWebUrl">The CMS Web URL of the remote server.</param>
        internal static void FirePreSyncStrategiesInCMS(SyncDirection direction,
            string localWebUrl, string remoteWebUrl)
        {
            string contentServicePath = @"/workarea/webservices/contentservice.asmx";

            if (SyncEnumeration.FirePreSyncCall)
            {
                ContentServiceSoapClient serverProxy = null;

                try
                {
                    var urlList = new List<string>();

                    switch (direction)
                    {
                        case SyncDirection.Push:
                            urlList.Add(remoteWebUrl.TrimEnd(new[]{'/'}) + contentServicePath);
                            break;
                        case SyncDirection.Pull:
                            urlList.Add(localWebUrl.TrimEnd(new[]{'/'}) + contentServicePath);
                            break;
                        default:
                            urlList.Add(remoteWebUrl.TrimEnd(new[]{'/'}) + contentServicePath);
                            urlList.Add(localWebUrl.TrimEnd(new[]{'/'}) + contentServicePath);
                            break;
                    }

                    if (urlList.Count > 0)
                    {
                        foreach (var fullUrl in urlList)
                        {
                            DebugWriter.WriteLine("info", "BEGIN:FirePreSyncStrategiesInCMSAsync:" + fullUrl, 2);
                            serverProxy = new ContentServiceSoapClient("ContentSoap", new EndpointAddress(fullUrl));
                            serverProxy.FirePreSyncStrategiesAsync();
                            serverProxy.Close();
                            DebugWriter.WriteLine("info", "END:FirePreSyncStrategiesInCMSAsync:" + fullUrl, 2);
                        }
                    }
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }
    }
}
