/*
 * Reads file sync settings once from the application's appSettings and exposes them as read-only
 * static properties. Each field starts with a built-in default, and the static constructor
 * replaces that default only when the matching key is present, so a missing key keeps the default.
 * The logFileSyncEvents value is split on '|', and each recognised name switches on one flag of a
 * single shared ProviderLoggingEvents object. Because the fields are readonly and set only in the
 * static constructor, any later change to configuration has no effect on values already read.
 */
using System;
using System.Configuration;

namespace Jallavik.FileSync.Common
{
    public static class SyncEnumeration
    {
        /// <summary>
        /// Default false is kept unless the skipDataSyncChanges key is present.
        /// </summary>
        static readonly bool _skipDataSyncChanges = false;

        static readonly bool _skipFileSyncChanges = false;

        static readonly bool _disableFileSyncProvider = false;

        /// <summary>
        /// Initial value of the sync option, used when the fileSyncOption key is missing or does
        /// not match exactly.
        /// </summary>
        static readonly EkFileSyncOptions _fileSyncOption = EkFileSyncOptions.ExplicitDetectChanges;

        /// <summary>
        /// The default is a comma-separated list of file names used when currentCMSDllList is
        /// absent. A configured value replaces the whole list rather than adding to it.
        /// </summary>
        static readonly string _currentCMSDllList = @"adodb.dll,AntiXSSLibrary.dll,App_SubCode_WSCSCode.dll,App_SubCode_WSVBCode.dll,AssetManagement.dll,AxInterop.CSHTMLCONTROLVCLib.dll,Cisso.dll,Cms.Extensions.GoogleGeoCoder.dll,Cms.Extensions.LatestChanges.dll,Cms.Extensions.SmartFormAutoTweet.dll,CookieEncryption.dll,CppCodeProvider.dll,DMSMenu.dll,EcmaScript.NET.modified.dll,EkRadEditor.Net2.dll,EkRadSpell.Net2.dll,Jallavik.ASM.AssetConfig.dll,Jallavik.ASM.AssetSecurity.dll,Jallavik.ASM.Caching.dll,Jallavik.ASM.Common.dll,Jallavik.ASM.Common.xml,Jallavik.ASM.Documents.dll,Jallavik.ASM.EkDavProtocol.dll,Jallavik.ASM.BrameRia.dll,Jallavik.ASM.ExceptionHandling.dll,Jallavik.ASM.FileHandler.dll,Jallavik.ASM.Logging.dll,Jallavik.ASM.ObjectBuilder.dll,Jallavik.ASM.ObjectBuilder.xml,Jallavik.ASM.OleStorage.dll,Jallavik.ASM.PluginManager.dll,Jallavik.ASM.SgmlReaderDll.dll,Jallavik.Cms.Api.dll,Jallavik.Cms.BusinessApi.dll,Jallavik.Cms.BusinessApi.xml,Jallavik.Cms.BusinessApi.XmlSerializers.dll,Jallavik.Cms.BusinessObjects.Caching.dll,Jallavik.Cms.BusinessObjects.dll,Jallavik.Cms.Commerce.dll,Jallavik.Cms.Commerce.Providers.dll,Jallavik.Cms.Common.dll,Jallavik.Cms.Common.xml,Jallavik.Cms.CommonUI.dll,Jallavik.Cms.CommonUI.xml,Jallavik.Cms.Community.dll,Jallavik.Cms.Content.dll,Jallavik.Cms.Content.dll.config,Jallavik.Cms.Content.xml,Jallavik.Cms.Content.XmlSerializers.dll,Jallavik.Cms.Controls.Connection.dll,Jallavik.Cms.Controls.dll,Jallavik.Cms.Controls.dll.refresh,Jallavik.Cms.Controls.Explorer.dll,Jallavik.Cms.Controls.XML,Jallavik.Cms.DataAccess.dll,Jallavik.Cms.DataAccess.xml,Jallavik.Cms.DataRW.dll,Jallavik.Cms.DataRW.xml,Jallavik.Cms.DataSets.dll,Jallavik.Cms.TellaraLDAP.dll,Jallavik.Cms.TellaraLDAP.xml,Jallavik.Cms.Font.dll,Jallavik.Cms.Font.xml,Jallavik.Cms.Framework.dll,Jallavik.Cms.Framework.UI.Controls.dll,Jallavik.Cms.Framework.UI.Controls.ZenteTo.dll,Jallavik.Cms.Framework.UI.dll,Jallavik.Cms.Framework.UI.Registration.dll,Jallavik.Cms.Framework.UI.Services.dll,Jallavik.Cms.Instrumentation.dll,Jallavik.Cms.Library.dll,Jallavik.Cms.Library.xml,Jallavik.Cms.License.dll,Jallavik.Cms.License.xml,Jallavik.Cms.Modules.dll,Jallavik.Cms.Modules.xml,Jallavik.Cms.ObjectFactory.dll,Jallavik.Cms.Personalization.dll,Jallavik.Cms.Providers.dll,Jallavik.Cms.RulesEngine.dll,Jallavik.Cms.RulesEngine.xml,Jallavik.Cms.Search.dll,Jallavik.Cms.Search.Strategies.dll,Jallavik.Cms.Search.XmlSerializers.dll,Jallavik.Cms.Site.dll,Jallavik.Cms.Site.xml,Jallavik.Cms.Sync.Client.dll,Jallavik.Cms.Sync.dll,Jallavik.Cms.ToolBar.dll,Jallavik.Cms.ToolBar.xml,Jallavik.Cms.URLAliasing.dll,Jallavik.Cms.URLRewriter.dll,Jallavik.Cms.User.dll,Jallavik.Cms.User.xml,Jallavik.Cms.WebCalendar.dll,Jallavik.Cms.WebSearch.dll,Jallavik.Cms.WebSearch.XML,Jallavik.Cms.Widget.dll,Jallavik.Cms.xml,Jallavik.ContentDesigner.dll,Jallavik.ContentDesigner.xml,Jallavik.DbSync.Core.dll,Jallavik.DbSync.Runtime.dll,Jallavik.Editors.JavascriptEditor.dll,Microsoft.Practices.EnterpriseLibrary.Caching.dll,Microsoft.Practices.EnterpriseLibrary.Common.dll,Microsoft.Practices.EnterpriseLibrary.Data.dll,Microsoft.Practices.EnterpriseLibrary.Data.xml,Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.dll,Jallavik.Facebook.dll,Jallavik.FileSync.Common.dll,Jallavik.FileSync.Common.XmlSerializers.dll,Jallavik.Newtonsoft.Json.dll,Jallavik.RadEditor.dll,Jallavik.RadSpell.dll,Jallavik.Seesmic.dll,Jallavik.SharpZipLib2.dll,Jallavik.Sync.Validation.dll,Microsoft.Practices.Unity.dll,Microsoft.Practices.Unity.Interception.dll,Jallavik.WcfServiceHostFactory.dll,Jallavik.WcfServices.dll,Jallavik.WebEditorNet2.dll,Jallavik.Workflow.dll,Jallavik.Workflow.Image.dll,JallavikAsyncProcessorWS.dll,JallavikCrypto.dll,eWebDiffCtrl.dll,ExtensionServer.dll,GCheckout.dll,IKVM.GNU.Classpath.dll,IKVM.OpenJDK.ClassLibrary.dll,IKVM.Runtime.dll,ImageGallery.dll,ImageGalleryInterop.dll,Interop.CSHTMLCONTROLVCLib.dll,Interop.DSOFile.dll,InteropCSHTMLDiff.dll,log4net.dll,Microsoft.Practices.EnterpriseLibrary.Common.dll,Microsoft.Practices.EnterpriseLibrary.Data.dll,Microsoft.Practices.EnterpriseLibrary.Logging.Database.dll,Microsoft.Practices.EnterpriseLibrary.Logging.dll,Microsoft.Practices.EnterpriseLibrary.Validation.dll,Microsoft.Practices.ObjectBuilder.dll,Microsoft.Practices.ServiceLocation.dll,Microsoft.Practices.Unity.Configuration.dll,Microsoft.Practices.Unity.dll,Microsoft.Practices.Unity.Interception.dll,Net.SourceForge.WURFL.dll,Newtonsoft.Json.dll,OpenPOP.dll,Payflow_dotNET.dll,RadAjax.Net2.dll,RadAjax.Net2.xml,RadCalendar.Net2.dll,RadCalendar.Net2.xml,RadChart.Net2.dll,RadChart.Net2.xml,RadComboBox.Net2.dll,RadComboBox.Net2.xml,RadInput.Net2.dll,RadInput.Net2.xml,RadTabStrip.Net2.dll,RadTabStrip.Net2.xml,RadToolbar.Net2.dll,RadToolbar.Net2.xml,RadTreeView.Net2.dll,RadTreeView.Net2.xml,saxon9.dll,saxon9api.dll,saxon9api.netmodule,SharpZipLib2.dll,Telerik.Web.Design.dll,Telerik.Web.UI.dll,TidyATLInterop.dll,TidyNet.dll,WebsitesScreenshot.dll,Yahoo.Yui.Compressor.dll";

        /// <summary>
        /// A comma-separated mix of wildcard patterns and exact names. As with the list above, a
        /// configured templateExtensionExcludeList replaces it entirely.
        /// </summary>
        static readonly string _templateExtensionExcludeList = @"*.config,*.sln,*.suo,*.cer,*.pvk,*.pfx,ekdavlog.txt,*.svn,*.tekt,*._svn,*.log,orig_*,*metaconfig.doc";

        static readonly bool _firePreSyncCall = false;

        /// <summary>
        /// Created here so the static constructor can switch individual flags on; this class only
        /// ever sets flags to true, never back to false.
        /// </summary>
        static readonly ProviderLoggingEvents _providerLoggingEvents = new ProviderLoggingEvents();

        /// <summary>
        /// This constructor reads the sync settings from configuration
        /// and sets up which provider events get logged.
        /// </summary>
        static SyncEnumeration()
        {
            // A key that is present but empty still passes this check, so an empty configured
            // value replaces the default with an empty string.
            if (ConfigurationManager.AppSettings["currentCMSDllList"] != null)
            {
                _currentCMSDllList = Convert.ToString(ConfigurationManager.AppSettings["currentCMSDllList"]);
            }

            if (ConfigurationManager.AppSettings["templateExtensionExcludeList"] != null)
            {
                _templateExtensionExcludeList = Convert.ToString(ConfigurationManager.AppSettings["templateExtensionExcludeList"]);
            }

            // Convert.ToBoolean accepts true or false in any letter case, with surrounding
            // whitespace ignored. A value such as 1 or yes throws FormatException, which escapes
            // the static constructor as a TypeInitializationException and makes every member of
            // this class unusable.
            if (ConfigurationManager.AppSettings["skipDataSyncChanges"] != null)
            {
                _skipDataSyncChanges = Convert.ToBoolean(ConfigurationManager.AppSettings["skipDataSyncChanges"]);
            }

            if (ConfigurationManager.AppSettings["firePreSyncCall"] != null)
            {
                _firePreSyncCall = Convert.ToBoolean(ConfigurationManager.AppSettings["firePreSyncCall"]);
            }

            if (ConfigurationManager.AppSettings["skipFileSyncChanges"] != null)
            {
                _skipFileSyncChanges = Convert.ToBoolean(ConfigurationManager.AppSettings["skipFileSyncChanges"]);
            }

            if (ConfigurationManager.AppSettings["disableFileSyncProvider"] != null)
            {
                _disableFileSyncProvider = Convert.ToBoolean(ConfigurationManager.AppSettings["disableFileSyncProvider"]);
            }

            // Only the exact lowercase value full matches here; any other value, including Full,
            // leaves the field at its initializer value.
            if (ConfigurationManager.AppSettings["fileSyncOption"] != null 
                && ConfigurationManager.AppSettings["fileSyncOption"] == "full")
            {
                _fileSyncOption = EkFileSyncOptions.ExplicitDetectChanges;
            }

            // The single empty entry lets the loop run once and match no case, so with no
            // logFileSyncEvents key every logging flag is left untouched.
            string[] eventTypes = new string[] { "" };
            if (ConfigurationManager.AppSettings["logFileSyncEvents"] != null)
            {
                // For example, Applying|Skipped splits into Applying and Skipped, so those two
                // flags are switched on. A trailing bar, as in Applying|, adds an empty entry that
                // matches nothing.
                eventTypes = Convert.ToString(ConfigurationManager.AppSettings["logFileSyncEvents"]).Split('|');
            }

            foreach (string eventType in eventTypes)
            {
                // Matching is exact and case-sensitive, with no trimming, so " Detected" or
                // "detected" is silently ignored. Repeating a name just sets the same flag again.
                switch (eventType)
                {
                    case "Applying":
                        _providerLoggingEvents.Applying = true;
                        break;
                    case "Applied":
                        _providerLoggingEvents.Applied = true;
                        break;
                    case "Detecting":
                        _providerLoggingEvents.Detecting = true;
                        break;
                    case "Detected":
                        _providerLoggingEvents.Detected = true;
                        break;
                    case "Skipped":
                        _providerLoggingEvents.Skipped = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Returned as the raw comma-separated string; splitting and pattern matching are left to
        /// callers.
        /// </summary>
        public static string TemplateExtensionExcludeList
        {
            get { return _templateExtensionExcludeList; }
        }

        public static string CurrentCMSDllList
        {
            get { return _currentCMSDllList; }
        }

        /// <summary>
        /// False unless firePreSyncCall is configured as a boolean true.
        /// </summary>
        public static bool FirePreSyncCall
        {
            get { return _firePreSyncCall; }
        }

        /// <summary>
        /// The single instance configured in the static constructor, with only the flags named in
        /// logFileSyncEvents switched on here.
        /// </summary>
        public static ProviderLoggingEvents ProviderLoggingEvent
        {
            get { return _providerLoggingEvents; }
        }

        /// <summary>
        /// Holds the initializer value or the value chosen by the full check in the static
        /// constructor.
        /// </summary>
        public static EkFileSyncOptions FileSyncOptions
        {
            get { return _fileSyncOption; }
        }

        public static bool SkipDataSyncChanges
        {
            get { return _skipDataSyncChanges; }
        }

        public static bool SkipFileSyncChanges
        {
            get { return _skipFileSyncChanges; }
        }

        /// <summary>
        /// False unless disableFileSyncProvider is configured as a boolean true.
        /// </summary>
        public static bool DisableFileSyncProvider
        {
            get { return _disableFileSyncProvider; }
        }
    }
}
