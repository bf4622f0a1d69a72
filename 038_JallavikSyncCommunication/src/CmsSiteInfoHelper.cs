using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Helper class containing CMS site information.
    /// To reduce external sound in the main E-Sync Service class
    /// All related code has been moved to this class.
    /// </summary>
    internal static class CmsSiteInfoHelper
    {
        /// <summary>
        /// Make a new list of remote site configurations
        /// </summary>
        /// <param name="existingSiteConfigList">Existing site config list (local).</param>
        /// <returns>List of remote configurations</returns>
        internal static List<RemoteSiteConfigurationData> MakeNewSiteConfigList(List<SiteConfigurationData> existingSiteConfigList)
        {
            DebugWriter.WriteLine("esync", "Executing MakeNewSiteConfigList() method.");
            var newSiteConfigList = new List<RemoteSiteConfigurationData>();

            try
            {
                foreach (var localSiteConfig in existingSiteConfigList)
                {
                    var remoteSiteConfig = new RemoteSiteConfigurationData();

                    remoteSiteConfig.AssetLibraryPath = localSiteConfig.AssetLibraryPath;
                    remoteSiteConfig.AssetsPath = localSiteConfig.AssetsPath;
                    remoteSiteConfig.ConnectionInfo = localSiteConfig.ConnectionInfo;
                    remoteSiteConfig.PrivateAssetsPath = localSiteConfig.PrivateAssetsPath;
                    remoteSiteConfig.PrivateCatalog = localSiteConfig.PrivateCatalog;
                    remoteSiteConfig.PublishCatalog = localSiteConfig.PublishCatalog;
                    remoteSiteConfig.SiteName = localSiteConfig.SiteName;
                    remoteSiteConfig.SitePath = localSiteConfig.SitePath;
                    remoteSiteConfig.UploadedFilesPath = localSiteConfig.UploadedFilesPath;
                    remoteSiteConfig.UploadedImagesPath = localSiteConfig.UploadedImagesPath;
                    remoteSiteConfig.WorkareaPath = localSiteConfig.WorkareaPath;
                    remoteSiteConfig.RemoteAddress = localSiteConfig.RemoteAddress;
                    remoteSiteConfig.RemoteWebSitePath = localSiteConfig.WebSitePath;

                    newSiteConfigList.Add(remoteSiteConfig);
                }
            }
            catch
            {
                throw;
            }

            return newSiteConfigList;
        }
    }
}
