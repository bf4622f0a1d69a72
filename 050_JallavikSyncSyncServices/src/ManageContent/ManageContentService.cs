/*
 * Polls the work queue for this server and hands each queued action to a background task. The
 * constructor registers the publish, forum-notification and PDF-write action services in the Unity
 * container under names, with transparent-proxy interception. It then resolves one instance of
 * each into fields that all tasks share. GetContentNeedWork reads get_worktobedone for the
 * configured server, turns the rows into action keys using that database's site settings, closes
 * the reader, and starts a task for each key based on its PerformAction. Each task wrapper logs
 * its own exceptions through the Log Policy.
 */
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.EnterpriseLibrary.PolicyInjection;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;
using Jallavik.ASM.AssetConfig;
using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.SyncServices.Forums;
using Jallavik.Sync.SyncServices.Publish;
using Jallavik.Sync.SyncServices.PdfFileManagerWrite;
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Jallavik.Cms;

namespace Jallavik.Sync.SyncServices.ManageContent
{
    /// <summary>
    /// The Logger tag and the exception call handler attribute mark this class for Enterprise
    /// Library policy injection, with exceptions routed to the Log Policy.
    /// </summary>
    [Tag("Logger")]
    [Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection.ExceptionCallHandlerAttribute("Log Policy")]
    public class ManageContentService : JallavikService
    {

        /// <summary>
        /// Site settings keyed by database name. They supply the physical path, asset locations,
        /// SMTP settings and site path added to each action key.
        /// </summary>
        private SiteDbConfigurationList siteDbSetList;
        private IActionService _publishService;
        private IActionService _forumNotificationService;
        private IActionService _pdfManagerWriteService;

        //rev DE058047
        public ManageContentService(IUnityContainer container, ManageContentData manageContentData)
            : base(container, manageContentData)
        {
            // Each service is registered under a name and given a transparent-proxy interceptor
            // before it is resolved below. The resolved instances are therefore proxies that the
            // interception pipeline can wrap.
            _ewsContainer.RegisterType<IActionService, PublishService>("Publish");
            _ewsContainer.Configure<Interception>().SetInterceptorFor<PublishService>("Publish", new TransparentProxyInterceptor());

            _ewsContainer.RegisterType<IActionService, ForumNotificationService>("ForumNotification");
            _ewsContainer.Configure<Interception>().SetInterceptorFor<ForumNotificationService>("ForumNotification", new TransparentProxyInterceptor());

            _ewsContainer.RegisterType<IActionService, PdfFileManagerWriteService>("PdfFileManagerWrite");
            _ewsContainer.Configure<Interception>().SetInterceptorFor<PdfFileManagerWriteService>("PdfFileManagerWrite", new TransparentProxyInterceptor());

            //DE32359
            siteDbSetList = _siteDbCommonData.SiteDbConfigList;

            // The action services are resolved here once and reused by every task started from
            // GetContentNeedWork. Their instances must therefore cope with concurrent DoWork
            // calls.
            _forumNotificationService = _ewsContainer.Resolve<IActionService>("ForumNotification");
            _publishService = _ewsContainer.Resolve<IActionService>("Publish");
            _forumNotificationService = _ewsContainer.Resolve<IActionService>("ForumNotification");
            _pdfManagerWriteService = _ewsContainer.Resolve<IActionService>("PdfFileManagerWrite");
        }

        /// <summary>
        /// Each call fetches the pending actions for configData.ServerID, starts them without
        /// waiting for them to finish, and then pauses for 100 ms before returning.
        /// </summary>
        public void GetContentNeedWork(ServiceSpecificConfigData configData)
        {
            ContentActionKeyList contentActionKeys = null;
            IDataReader reader = null;
            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database database = factory.Create(configData.Database);
            DbCommand cmd = database.GetStoredProcCommand("get_worktobedone");
            try
            {
                // A database with no matching site settings produces no action keys, so its rows
                // are fetched but nothing is dispatched.
                SiteDbSettings dbSettings = siteDbSetList.Find(configData.Database);
                DateTime todaysDate = DateTime.UtcNow;
                database.AddInParameter(cmd, "inServerId", DbType.String, configData.ServerID);
                reader = database.ExecuteReader(cmd);
 
                //rev DE58944
                if (reader.GetType() == typeof(SqlDataReader))
                {
                    if (((SqlDataReader)reader).HasRows)
                    {
                        // The list is built from the reader here, inside the try, because the
                        // finally block closes the reader before the keys are dispatched.
                        if (dbSettings != null)
                            contentActionKeys = new ContentActionKeyList(reader, dbSettings.PhysicalPath, configData.Database, dbSettings.AssetLocation, dbSettings.PrivateAssetLocation, dbSettings.SMTPServer, dbSettings.SMTPPort, dbSettings.SMTPUsername, dbSettings.SMTPPassword, dbSettings.WebConfigSitePath);
                    }
                }
                else
                {
                    if (dbSettings != null)
                        contentActionKeys = new ContentActionKeyList(reader, dbSettings.PhysicalPath, configData.Database, dbSettings.AssetLocation, dbSettings.PrivateAssetLocation, dbSettings.SMTPServer, dbSettings.SMTPPort, dbSettings.SMTPUsername, dbSettings.SMTPPassword, dbSettings.WebConfigSitePath);
                }
                
           
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine("warning", ex.ToString(), 1, 95);
                throw;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader = null;
                }
                if (cmd != null && cmd.Connection != null && cmd.Connection.State == ConnectionState.Open)
                {
                    cmd.Connection.Close();
                }

            }

            if (contentActionKeys != null && contentActionKeys.Count > 0)
            {
                foreach (ContentActionKey contentKey in contentActionKeys)
                {
                    // A new PublishMetaData is created inside the loop for each key, so each
                    // lambda captures its own instance.
                    PublishMetaData pubData = new PublishMetaData(configData, contentKey);
                    // Actions other than publish, Forum_Notify and PDF_Manager_Write are skipped
                    // by this switch.
                    switch (contentKey.PerformAction)
                    {
                        case ActionToPerform.publish:
                            {

                                // Tasks are started and not awaited. PreferFairness asks the
                                // scheduler to run earlier tasks sooner, so actions start roughly
                                // in queue order.
                                Task.Factory.StartNew(() => DoPublish(pubData),
                                                     TaskCreationOptions.PreferFairness);

                                break;
                            }
                        case ActionToPerform.Forum_Notify:
                            {
                                Task.Factory.StartNew(() => DoNotifyWatch(pubData),
                                                       TaskCreationOptions.PreferFairness);
                                break;
                            }
                        case ActionToPerform.PDF_Manager_Write:
                            {
                                Task.Factory.StartNew(() => DoPdfWrite(pubData),
                                                    TaskCreationOptions.PreferFairness);
                                break;
                            }
                    }

                }
            }
            contentActionKeys = null;
            // Short pause after the tasks are started, before the method returns.
            Thread.Sleep(100);
          
        }

        #region Action Functions

        /// <summary>
        /// Each task wrapper casts its state back to PublishMetaData and catches every exception,
        /// passing it to the Log Policy. An exception escaping a started task would not otherwise
        /// reach any caller, since none awaits it.
        /// </summary>
        private void DoPdfWrite(Object stateInfo)
        {
            try
            {
                PublishMetaData pubData = (PublishMetaData)stateInfo;
                _pdfManagerWriteService.DoWork(pubData.ConfigData, pubData.ContentKey);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "Log Policy");
            }
        }

        private void DoPublish(Object stateInfo)
        {
            try
            {
                PublishMetaData pubData = (PublishMetaData)stateInfo;
                pubData.ContentKey.FolderId = -1; //the publish service will look up on its own
                // The publish work runs only when FileSyncUtils reports that all copied files for
                // the key exist. Otherwise the call returns without doing anything.
                if (FileSyncUtils.CheckAllCopiedFilesExists(_siteDbCommonData, pubData.ConfigData.Database, pubData.ContentKey))
                {
                    _publishService.DoWork(pubData.ConfigData, pubData.ContentKey);
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "Log Policy");
            }
        }

        private void DoNotifyWatch(Object stateInfo)
        {
            try
            {
                PublishMetaData pubData = (PublishMetaData)stateInfo;
                _forumNotificationService.DoWork(pubData.ConfigData, pubData.ContentKey);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "Log Policy");
            }
        }
        #endregion

    }

    /// <summary>
    /// Pairs the service config with one action key so both reach a background task as a single
    /// state object. The key is shared by reference, so DoPublish's change to FolderId is seen by
    /// the publish service.
    /// </summary>
    public class PublishMetaData
    {
        private ServiceSpecificConfigData _configData;
        private ContentActionKey _contentKey;

        public PublishMetaData(ServiceSpecificConfigData configData, ContentActionKey contentKey)
        {
            _configData = configData;
            _contentKey = contentKey;
        }
        public ServiceSpecificConfigData ConfigData
        {
            get { return _configData; }
            set { _configData = value; }
        }

        public ContentActionKey ContentKey
        {
            get { return _contentKey; }
            set { _contentKey = value; }
        }
    }

    /// <summary>
    /// Holds one taxonomy action's id, old and new category, language and visibility value as plain
    /// get/set properties.
    /// </summary>
    class TaxonomyData
    {
        private int _action_id;
        private string _old_taxcategory;
        private string _new_taxcategory;
        private int _language_id;
        private int _visible;

        public int ActionID
        {
            get { return _action_id; }
            set { _action_id = value; }
        }
        public string OldTaxCategory
        {
            get { return _old_taxcategory; }
            set { _old_taxcategory = value; }
        }
        public string NewTaxCategory
        {
            get { return _new_taxcategory; }
            set { _new_taxcategory = value; }
        }
        public int LanguageID
        {
            get { return _language_id; }
            set { _language_id = value; }
        }
        public int Visible
        {
            get { return _visible; }
            set { _visible = value; }
        }

    }


}
