/*
 * Builds one SiteConfigurationData per configured CMS site that may take part in load balancing,
 * pairing each CMS connection string with the site entry at the same position. Sites listed in
 * EwsMemoryState.SitesWithLBLicenseIssue are skipped. Site paths, catalog names, version data and
 * load-balancing flags are copied from the site entry. The local host name is attached as
 * RemoteAddress, and a web site root is derived from the web service URL.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// This Class provide the various helper methods for LoadBalancing
    /// </summary>
    internal static class LBSiteHelper
    {
        #region Methods - Internal

        /// <summary>
        /// This method return the instance of SiteConfigurationData for the all CMS Site which is valid for LoadBalancing
        /// </summary>
        /// <returns>List of SiteConfigurationData of all CMS site</returns>
        internal static List<SiteConfigurationData> GetAllValidCMSSiteConfigData()
        {
            // Filled only after every site has been processed; if any step throws, the caller gets
            // the exception and no partial list.
            List<SiteConfigurationData> siteConfigData = new List<SiteConfigurationData>();
            try
            {
                IReadCMSConfigInfo tyCMSConfigInfo = new ReadCMSConfigInfo();
                List<ConnectionStringSettings> connectionStrings = tyCMSConfigInfo.GetCMSConnectionStrings();
                var siteInfoList = tyCMSConfigInfo.GetCmsSites();
                // The loop is driven by the connection string count and indexes siteInfoList with
                // the same index, so both lists must line up by position and the site list must be
                // at least as long.
                for (int index = 0; index < connectionStrings.Count; index++)
                {
                    // A site is left out when any entry with a non-null SiteInfo matches it by
                    // IsSiteEqual; only the first match is used, for the log message.
                    var site = (from p in EwsMemoryState.SitesWithLBLicenseIssue where p.SiteInfo != null && p.SiteInfo.IsSiteEqual(siteInfoList[index]) select p.SiteInfo).FirstOrDefault();
                    if (site != null)
                    {
                        DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, string.Format("Skipping site '{0}' as it has invalid license.", site.SitePhysicalPath));
                        continue;
                    }
                    SiteConfigurationData data = new SiteConfigurationData();
                    data.AssetsPath = siteInfoList[index].AssetLocation;
                    data.PrivateAssetsPath = siteInfoList[index].PrivateAssetLocation;
                    data.ConnectionInfo = connectionStrings[index].ConnectionString;
                    data.SitePath = siteInfoList[index].SitePhysicalPath;
                    data.UploadedFilesPath = siteInfoList[index].UploadedFilesLocation;
                    data.WorkareaPath = siteInfoList[index].WorkareaPath;
                    data.UploadedImagesPath = siteInfoList[index].UploadedImagesPath;
                    data.SiteName = siteInfoList[index].SiteName;
                    data.AssetLibraryPath = siteInfoList[index].AssetLibraryPath;
                    data.PublishCatalog = siteInfoList[index].PubCatalogName;
                    data.PrivateCatalog = siteInfoList[index].PrivCatalogName;
                    data.RemoteAddress = Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName();
                    data.Version = siteInfoList[index].Version;
                    data.VersionInstallBuild = siteInfoList[index].VersionInstallBuild;
                    string WebSitePathTemp = siteInfoList[index].WebServicePath.Substring(0, siteInfoList[index].WebServicePath.LastIndexOf("/"));
                    data.WebSitePath = WebSitePathTemp.Substring(0, WebSitePathTemp.LastIndexOf("/"));
                    // Only the stored value 1 counts as enabled; 0 or any other number gives
                    // false.
                    data.IsSiteLoadBalanced = (siteInfoList[index].LoadBalanced == 1) ? true : false;
                    data.IsESyncLoadBalancingEnabled = (siteInfoList[index].ESyncLoadBalanced == 1) ? true : false;
                    siteConfigData.Add(data);
                }
            }
            catch (Exception ex)
            {
                // The error is logged here and then rethrown unchanged.
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            return siteConfigData;
        }

        #endregion Methods - Internal
    }
}
