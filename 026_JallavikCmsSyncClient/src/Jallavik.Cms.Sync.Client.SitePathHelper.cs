/*
 * Normalizes the folder paths of a site configuration in place, in two shapes: the local site data
 * nested in a ScheduleInfo, and a standalone SiteConfiguration. Each folder path is passed to
 * WebSitePathHelper.FixFolderPath together with the site path, and the site path itself goes
 * through FixSitePath last. This order means every folder path is fixed against the site path as
 * it was before normalization.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{ 
	public static class SitePathHelper    
	{
		/// <summary>
		/// Mutates triggerAction.LocalSiteConfigData directly; a null ScheduleInfo or null
		/// LocalSiteConfigData throws NullReferenceException on the first line.
		/// </summary>
		public static void FixScheduleInfoLocalSiteConfigDataPaths(ScheduleInfo triggerAction)
		{
			triggerAction.LocalSiteConfigData.AssetLibraryPath = WebSitePathHelper.FixFolderPath(triggerAction.LocalSiteConfigData.AssetLibraryPath, triggerAction.LocalSiteConfigData.SitePath);
			triggerAction.LocalSiteConfigData.AssetsPath = WebSitePathHelper.FixFolderPath(triggerAction.LocalSiteConfigData.AssetsPath, triggerAction.LocalSiteConfigData.SitePath);
			triggerAction.LocalSiteConfigData.PrivateAssetsPath = WebSitePathHelper.FixFolderPath(triggerAction.LocalSiteConfigData.PrivateAssetsPath, triggerAction.LocalSiteConfigData.SitePath);
			triggerAction.LocalSiteConfigData.UploadedFilesPath = WebSitePathHelper.FixFolderPath(triggerAction.LocalSiteConfigData.UploadedFilesPath, triggerAction.LocalSiteConfigData.SitePath);
			triggerAction.LocalSiteConfigData.UploadedImagesPath = WebSitePathHelper.FixFolderPath(triggerAction.LocalSiteConfigData.UploadedImagesPath, triggerAction.LocalSiteConfigData.SitePath);
			triggerAction.LocalSiteConfigData.WorkareaPath = WebSitePathHelper.FixFolderPath(triggerAction.LocalSiteConfigData.WorkareaPath, triggerAction.LocalSiteConfigData.SitePath);
			
			// The site path is left as it is when a multisite folder id is present, so only
			// non-multisite schedules get a normalized site path.
			if (string.IsNullOrEmpty(triggerAction.MultiSiteFolderId))
			{
				triggerAction.LocalSiteConfigData.SitePath = WebSitePathHelper.FixSitePath(triggerAction.LocalSiteConfigData.SitePath);
			}

		}

        public static void FixSiteConfigurationPaths(SiteConfiguration configuration)
        {
            configuration.AssetLibraryPath = WebSitePathHelper.FixFolderPath(configuration.AssetLibraryPath, configuration.SitePath);
            configuration.AssetsPath = WebSitePathHelper.FixFolderPath(configuration.AssetsPath, configuration.SitePath);
            configuration.PrivateAssetsPath = WebSitePathHelper.FixFolderPath(configuration.PrivateAssetsPath, configuration.SitePath);
            configuration.UploadedFilesPath = WebSitePathHelper.FixFolderPath(configuration.UploadedFilesPath, configuration.SitePath);
            configuration.UploadedImagesPath = WebSitePathHelper.FixFolderPath(configuration.UploadedImagesPath, configuration.SitePath);
            configuration.WorkareaPath = WebSitePathHelper.FixFolderPath(configuration.WorkareaPath, configuration.SitePath);
            // Must stay after the folder-path lines, which read the SitePath value from before
            // normalization.
            configuration.SitePath = WebSitePathHelper.FixSitePath(configuration.SitePath);
        }
	}
}
