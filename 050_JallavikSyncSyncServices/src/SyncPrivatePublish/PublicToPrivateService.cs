/*
 * Carries out a public-to-private action for one database. Folder security changes are handed to
 * MoveSpecificFolders. Content actions search the index for matching file paths and move those
 * files. Each content outcome is recorded through UpdateAction, and an IO failure is then
 * rethrown.
 */
namespace Jallavik.Sync.SyncServices.SyncPrivatePublish
{
    using System.Collections.Generic;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.DataConfiguration;
    using Jallavik.Sync.SyncServices.MSIndexService;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.InterceptionExtension;


    [Tag("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class PublicToPrivateService : ActionService
	{        
        public PublicToPrivateService(IUnityContainer ewsContainer)
            : base(ewsContainer)
        {
            _ewsContainer = ewsContainer;
        }

        public override void DoWork(ServiceSpecificConfigData serviceConfig, ContentActionKey serviceData)
        {
            // The settings are looked up by the configured database name, and only the content
            // branch uses them, for the publish catalog.
            SiteDbSettings currentDbSettings = _siteDbCommonData.SiteDbConfigList.Find(serviceConfig.Database);

            // This branch returns early, so UpdateAction is not called here for folder changes.
            if (serviceData.PerformAction == Jallavik.ASM.AssetConfig.ActionToPerform.FolderSecurityChange)
            {
                SearchParam searchParam = new SearchParam();
                searchParam.FolderId = serviceData.FolderId;
                searchParam.SearchType = SearchPublicPrivateType.PublicToPrivateFolder;
                MoveSpecificFolders(searchParam, serviceConfig, serviceData);

                return;
            }

            SearchParam Param = new SearchParam();
            // The cast throws InvalidCastException if a content action does not arrive as a
            // ContentKey.
            Param.ContentId = ((ContentKey)serviceData).ContentID;
            Param.ContentLanguage = ((ContentKey)serviceData).ContentLanguage;
            Param.FolderId = serviceData.FolderId;
            Param.SearchType = SearchPublicPrivateType.PublicToPrivateContent;
            Param.Catalog = currentDbSettings.PublishCatalog;

            IndexProvider provider = new Jallavik.Sync.SyncServices.MSIndexService.IndexProvider(Param);
            List<string> idList = provider.GetFilePaths();

            try
            {
                MoveFiles(idList, true);
                // A zero failed flag with an empty message marks the action as done.
                ActionResultData data = default(ActionResultData);
                data.database = serviceConfig.Database;
                data.actionID = serviceData.ActionID;
                data.failed = 0;
                data.message = "";
                UpdateAction(data);
            }
            catch (System.IO.IOException e)
            {
                // Only IOException is caught, so any other exception leaves the action without a
                // recorded result. The failure is stored before the rethrow, so the caller still
                // sees the exception.
                ActionResultData data = default(ActionResultData);
                data.database = serviceConfig.Database;
                data.actionID = serviceData.ActionID;
                data.failed = 1;
                data.message = e.Message;
                UpdateAction(data);
                throw;
            }
        }
    }
}
