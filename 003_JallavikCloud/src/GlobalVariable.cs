/*
 * Holds the shared settings that the cloud deployment code reads. It has two command-line
 * templates that callers fill with string.Format, lists of directory and storage container names,
 * a list of assembly and related file names, file patterns to leave out of templates, and pairs of
 * MIME type and extension. Each long list is built by splitting one comma-separated literal, so
 * element order follows the literal and entries are neither trimmed nor de-duplicated; for
 * example, the assembly list has Microsoft.Practices.Unity.dll twice. All members are static, so
 * every caller in the assembly shares one copy and no call order is needed.
 */
namespace Jallavik.Cloud
{
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// The class is static and internal, so it cannot be instantiated and is reachable only inside
    /// this assembly. Its field initializers, including every Split call, run once when the type is
    /// first used. Apart from the const template, no field is readonly. Callers share the same List
    /// instances, and an Add or Remove made by one caller is seen by every later reader. The
    /// container lists fit together: ResourceContainer is the three PublicContainers names plus
    /// four names from PrivateContainers, and the public and private lists share no name. Each
    /// PrivateFolderPrefix entry also appears in both ResourceContainer and PrivateContainers.
    /// </summary>
    internal static class GlobalVariable
    {
        /// <summary>
        /// This is a composite format string with seven placeholders, filled by position: {0}
        /// subscription id, {1} role name, {2} site root, {3} deployment root, {4} copy-website
        /// value, {5} storage name and {6} storage key. Each value sits right after the option it
        /// belongs to. Only {2} and {3} are wrapped in quotes, so only those two can hold a path
        /// with spaces and still stay one argument. The string is const, so its text is compiled
        /// into each caller. Passing true for {4} gives "/copy-website:True", because string.Format
        /// writes a bool with ToString. Supplying fewer than seven arguments makes string.Format
        /// throw FormatException.
        /// </summary>
        internal const string COPY_BUILD_PACKAGE_TEMPLATE = @"/service-command:build /subscription-id:{0} /role-name:{1} /site-root:""{2}"" /deployment-root:""{3}"" /copy-website:{4} /storage-name:{5} /sotrage-key:{6}";
        /// <summary>
        /// Placeholders in order: {0} is the folder holding ServiceDefinition.csdef, {1} the output
        /// package path, {2} the role name prefix, {3} the site's physical directory, {4} the role
        /// properties file and {5} a suffix appended to the web role's second field. With {2} =
        /// "site" the package gets the roles "site_web" and "site_worker", and the worker always
        /// loads Jallavik.Azure.Worker.dll. Unlike the other template this is a mutable static
        /// field, so an assignment anywhere changes it for every later caller.
        /// </summary>
        internal static string CSPACK_ARGS = @"{0}\ServiceDefinition.csdef /out:{1} /role:{2}_web;{2}_web{5} /role:{2}_worker;{2}_worker;Jallavik.Azure.Worker.dll /sites:{2}_web;Web;{3} /sitePhysicalDirectories:{2}_web;{2}_web;{3} /rolePropertiesFile:{2}_web;""{4}"" /rolePropertiesFile:{2}_worker;""{4}""";

        // Excluded in deployment
        internal static List<string> ExcludeDirectory = new List<string>() { "assets", "privateassets", "uploadedfiles", "uploadedimages", "ektsyncstatus", "azuredeploy" };
        // Resource container hosted on Azure storage
        internal static List<string> ResourceContainer = new List<string>() { "assets", "uploadedfiles", "uploadedimages", "privateassets", "dmdata", "assetlibrary", "workarea" };
        // Collection of public container
        internal static List<string> PublicContainers = new List<string>() { "assets", "uploadedfiles", "uploadedimages" };
        // Collection of private container
        internal static List<string> PrivateContainers = new List<string>() { "ektronwad-sync-template", "ektronwad-sync-workarea", "ektronwad-sync-metadata", "ektrondeploy", "privateassets", "dmdata", "assetlibrary", "workarea", "jallavik-log" };
        // Collection of container name with this prefix would be restricted blob
        internal static List<string> PrivateFolderPrefix = new List<string>() { "privateassets", "dmdata", "assetlibrary" };
        // Current CMS dll collections, will be replaced with new dll during deployment
        internal static List<string> CurrentCMSDllList =
            @"adodb.dll,AntiXSSLibrary.dll,App_SubCode_WSCSCode.dll,App_SubCode_WSVBCode.dll,AssetManagement.dll,AxInterop.CSHTMLCONTROLVCLib.dll,Cisso.dll,Cms.Extensions.GoogleGeoCoder.dll,Cms.Extensions.LatestChanges.dll,Cms.Extensions.SmartFormAutoTweet.dll,CookieEncryption.dll,CppCodeProvider.dll,DMSMenu.dll,EcmaScript.NET.modified.dll,EkRadEditor.Net2.dll,EkRadSpell.Net2.dll,Jallavik.ASM.AssetConfig.dll,Jallavik.ASM.AssetSecurity.dll,Jallavik.ASM.Caching.dll,Jallavik.ASM.Common.dll,Jallavik.ASM.Common.xml,Jallavik.ASM.Documents.dll,Jallavik.ASM.EkDavProtocol.dll,Jallavik.ASM.BrameRia.dll,Jallavik.ASM.ExceptionHandling.dll,Jallavik.ASM.FileHandler.dll,Jallavik.ASM.Logging.dll,Jallavik.ASM.ObjectBuilder.dll,Jallavik.ASM.ObjectBuilder.xml,Jallavik.ASM.OleStorage.dll,Jallavik.ASM.PluginManager.dll,Jallavik.ASM.SgmlReaderDll.dll,Jallavik.Cms.Api.dll,Jallavik.Cms.BusinessApi.dll,Jallavik.Cms.BusinessApi.xml,Jallavik.Cms.BusinessApi.XmlSerializers.dll,Jallavik.Cms.BusinessObjects.Caching.dll,Jallavik.Cms.BusinessObjects.dll,Jallavik.Cms.Commerce.dll,Jallavik.Cms.Commerce.Providers.dll,Jallavik.Cms.Common.dll,Jallavik.Cms.Common.xml,Jallavik.Cms.CommonUI.dll,Jallavik.Cms.CommonUI.xml,Jallavik.Cms.Community.dll,Jallavik.Cms.Content.dll,Jallavik.Cms.Content.dll.config,Jallavik.Cms.Content.xml,Jallavik.Cms.Content.XmlSerializers.dll,Jallavik.Cms.Controls.Connection.dll,Jallavik.Cms.Controls.dll,Jallavik.Cms.Controls.dll.refresh,Jallavik.Cms.Controls.Explorer.dll,Jallavik.Cms.Controls.XML,Jallavik.Cms.DataAccess.dll,Jallavik.Cms.DataAccess.xml,Jallavik.Cms.DataRW.dll,Jallavik.Cms.DataRW.xml,Jallavik.Cms.DataSets.dll,Jallavik.Cms.TellaraLDAP.dll,Jallavik.Cms.TellaraLDAP.xml,Jallavik.Cms.Font.dll,Jallavik.Cms.Font.xml,Jallavik.Cms.Framework.dll,Jallavik.Cms.Framework.UI.Controls.dll,Jallavik.Cms.Framework.UI.Controls.ZenteTo.dll,Jallavik.Cms.Framework.UI.dll,Jallavik.Cms.Framework.UI.Registration.dll,Jallavik.Cms.Framework.UI.Services.dll,Jallavik.Cms.Instrumentation.dll,Jallavik.Cms.Library.dll,Jallavik.Cms.Library.xml,Jallavik.Cms.License.dll,Jallavik.Cms.License.xml,Jallavik.Cms.Modules.dll,Jallavik.Cms.Modules.xml,Jallavik.Cms.ObjectFactory.dll,Jallavik.Cms.Personalization.dll,Jallavik.Cms.Providers.dll,Jallavik.Cms.RulesEngine.dll,Jallavik.Cms.RulesEngine.xml,Jallavik.Cms.Search.dll,Jallavik.Cms.Search.Strategies.dll,Jallavik.Cms.Search.XmlSerializers.dll,Jallavik.Cms.Site.dll,Jallavik.Cms.Site.xml,Jallavik.Cms.Sync.Client.dll,Jallavik.Cms.Sync.dll,Jallavik.Cms.ToolBar.dll,Jallavik.Cms.ToolBar.xml,Jallavik.Cms.URLAliasing.dll,Jallavik.Cms.URLRewriter.dll,Jallavik.Cms.User.dll,Jallavik.Cms.User.xml,Jallavik.Cms.WebCalendar.dll,Jallavik.Cms.WebSearch.dll,Jallavik.Cms.WebSearch.XML,Jallavik.Cms.Widget.dll,Jallavik.Cms.xml,Jallavik.ContentDesigner.dll,Jallavik.ContentDesigner.xml,Jallavik.DbSync.Core.dll,Jallavik.DbSync.Runtime.dll,Jallavik.Editors.JavascriptEditor.dll,Microsoft.Practices.EnterpriseLibrary.Caching.dll,Microsoft.Practices.EnterpriseLibrary.Common.dll,Microsoft.Practices.EnterpriseLibrary.Data.dll,Microsoft.Practices.EnterpriseLibrary.Data.xml,Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.dll,Jallavik.Facebook.dll,Jallavik.FileSync.Common.dll,Jallavik.FileSync.Common.XmlSerializers.dll,Jallavik.Newtonsoft.Json.dll,Jallavik.RadEditor.dll,Jallavik.RadSpell.dll,Jallavik.Seesmic.dll,Jallavik.SharpZipLib2.dll,Jallavik.Sync.Validation.dll,Microsoft.Practices.Unity.dll,Microsoft.Practices.Unity.Interception.dll,Jallavik.WcfServiceHostFactory.dll,Jallavik.WcfServices.dll,Jallavik.WebEditorNet2.dll,Jallavik.Workflow.dll,Jallavik.Workflow.Image.dll,JallavikAsyncProcessorWS.dll,JallavikCrypto.dll,eWebDiffCtrl.dll,ExtensionServer.dll,GCheckout.dll,IKVM.GNU.Classpath.dll,IKVM.OpenJDK.ClassLibrary.dll,IKVM.Runtime.dll,ImageGallery.dll,ImageGalleryInterop.dll,Interop.CSHTMLCONTROLVCLib.dll,Interop.DSOFile.dll,InteropCSHTMLDiff.dll,log4net.dll,Microsoft.Practices.EnterpriseLibrary.Common.dll,Microsoft.Practices.EnterpriseLibrary.Data.dll,Microsoft.Practices.EnterpriseLibrary.Logging.Database.dll,Microsoft.Practices.EnterpriseLibrary.Logging.dll,Microsoft.Practices.EnterpriseLibrary.Validation.dll,Microsoft.Practices.ObjectBuilder.dll,Microsoft.Practices.ServiceLocation.dll,Microsoft.Practices.Unity.Configuration.dll,Microsoft.Practices.Unity.dll,Microsoft.Practices.Unity.Interception.dll,Net.SourceForge.WURFL.dll,Newtonsoft.Json.dll,OpenPOP.dll,Payflow_dotNET.dll,RadAjax.Net2.dll,RadAjax.Net2.xml,RadCalendar.Net2.dll,RadCalendar.Net2.xml,RadChart.Net2.dll,RadChart.Net2.xml,RadComboBox.Net2.dll,RadComboBox.Net2.xml,RadInput.Net2.dll,RadInput.Net2.xml,RadTabStrip.Net2.dll,RadTabStrip.Net2.xml,RadToolbar.Net2.dll,RadToolbar.Net2.xml,RadTreeView.Net2.dll,RadTreeView.Net2.xml,saxon9.dll,saxon9api.dll,saxon9api.netmodule,SharpZipLib2.dll,Telerik.Web.Design.dll,Telerik.Web.UI.dll,TidyATLInterop.dll,TidyNet.dll,WebsitesScreenshot.dll,Yahoo.Yui.Compressor.dll,Microsoft.ApplicationServer.Caching.Client.dll,Microsoft.ApplicationServer.Caching.Client.xml,Microsoft.ApplicationServer.Caching.Core.dll,Microsoft.ApplicationServer.Caching.Core.xml,Microsoft.ServiceBus.dll,Microsoft.ServiceBus.xml,Microsoft.Web.DistributedCache.dll,Microsoft.WindowsAzure.CloudDrive.dll,Microsoft.WindowsAzure.CloudDrive.xml,Microsoft.WindowsAzure.Diagnostics.dll,Microsoft.WindowsAzure.Diagnostics.xml,Microsoft.WindowsAzure.StorageClient.dll,Microsoft.WindowsAzure.StorageClient.xml,Microsoft.WindowsFabric.Common.dll,Microsoft.WindowsFabric.Data.Common.dll,Jallavik.Cloud.Azure.dll"
            .Split(',').ToList<string>();

        /// <summary>
        /// The list has fifteen entries. Most are wildcard patterns such as *.config or orig_*,
        /// while ekdavlog.txt is an exact file name. The literal has no spaces or line breaks, so
        /// each element is the pattern exactly as written, with no trimming needed. The list only
        /// stores these patterns. How * is matched, and whether letter case counts, is decided by
        /// whatever code reads it. Adding or removing a pattern here changes the set for every
        /// later reader in the process.
        /// </summary>
        internal static List<string> TemplateExtensionExcludeList =
            @"*.netmodule,*.refresh,*.config,*.sln,*.suo,*.cer,*.pvk,*.pfx,ekdavlog.txt,*.svn,*.tekt,*._svn,*.log,orig_*,*metaconfig.doc"
            .Split(',').ToList<string>();

        /// <summary>
        /// Each element has the form type|extension. For example, splitting "application/pdf|.pdf"
        /// on '|' gives "application/pdf" and ".pdf". The literal is verbatim and is split only on
        /// commas, so every element after a line break begins with that break and the indentation.
        /// Entries that share a line, such as text/x-ms-odc|.odc, begin with spaces. A reader
        /// therefore has to Trim before comparing. The last element ends at the closing quote, so
        /// no empty trailing entry appears. Extensions repeat: .mp3 is paired with six types and
        /// .xls with two, so a lookup by extension returns whichever match its search reaches
        /// first. One type starts with a capital A, which an ordinal comparison treats as
        /// different.
        /// </summary>
        internal static List<string> ContentType =
            @"application/fractals|.fif,application/futuresplash|.spl,application/hta|.hta,application/mac-binhex40|.hqx,
            application/ms-vsi|.vsi,application/msaccess|.accdb,application/msaccess.addin|.accda,application/msaccess.cab|.accdc,
            application/msaccess.exec|.accde,application/msaccess.ftemplate|.accft,application/msaccess.runtime|.accdr,
            application/msaccess.template|.accdt,application/msaccess.webapplication|.accdw,application/msonenote|.one,
            application/msword|.doc,application/opensearchdescription+xml|.osdx,application/pdf|.pdf,
            application/pkcs10|.p10,application/pkcs7-mime|.p7c,application/pkcs7-signature|.p7s,
            application/pkix-cert|.cer,
            application/pkix-crl|.crl,
            application/postscript|.ps,
            application/vnd.adobe.acrobat-security-settings|.acrobatsecuritysettings,
            application/vnd.adobe.pdfxml|.pdfxml,
            application/vnd.adobe.pdx|.pdx,
            application/vnd.adobe.xdp+xml|.xdp,
            application/vnd.adobe.xfd+xml|.xfd,
            application/vnd.adobe.xfdf|.xfdf,
            application/vnd.fdf|.fdf,
            application/vnd.ms-excel|.xls,
            application/vnd.ms-excel.12|.xlsx,
            application/vnd.ms-excel.addin.macroEnabled.12|.xlam,
            application/vnd.ms-excel.sheet.binary.macroEnabled.12|.xlsb,
            application/vnd.ms-excel.sheet.macroEnabled.12|.xlsm,
            application/vnd.ms-excel.template.macroEnabled.12|.xltm,
            application/vnd.ms-mediapackage|.mpf,
            application/vnd.ms-officetheme|.thmx,
            application/vnd.ms-package.relationships+xml|.rels,
            application/vnd.ms-pki.certstore|.sst,
            application/vnd.ms-pki.pko|.pko,
            application/vnd.ms-pki.seccat|.cat,
            application/vnd.ms-pki.stl|.stl,
            application/vnd.ms-powerpoint|.ppt,
            application/vnd.ms-powerpoint.12|.pptx,
            application/vnd.ms-powerpoint.addin.macroEnabled.12|.ppam,
            application/vnd.ms-powerpoint.presentation.macroEnabled.12|.pptm,
            application/vnd.ms-powerpoint.slide.macroEnabled.12|.sldm,
            application/vnd.ms-powerpoint.slideshow.macroEnabled.12|.ppsm,
            application/vnd.ms-powerpoint.template.macroEnabled.12|.potm,
            application/vnd.ms-publisher|.pub,
            application/vnd.ms-visio.viewer|.vdx,
            application/vnd.ms-word.document.12|.docx,
            application/vnd.ms-word.document.macroEnabled.12|.docm,
            application/vnd.ms-word.template.12|.dotx,
            application/vnd.ms-word.template.macroEnabled.12|.dotm,
            application/vnd.ms-wpl|.wpl,
            application/vnd.ms-xpsdocument|.xps,
            application/vnd.oasis.opendocument.presentation|.odp,
            application/vnd.oasis.opendocument.spreadsheet|.ods,
            application/vnd.oasis.opendocument.text|.odt,
            application/vnd.openxmlformats-officedocument.presentationml.presentation|.pptx,
            application/vnd.openxmlformats-officedocument.presentationml.slide|.sldx,
            application/vnd.openxmlformats-officedocument.presentationml.slideshow|.ppsx,
            application/vnd.openxmlformats-officedocument.presentationml.template|.potx,
            application/vnd.openxmlformats-officedocument.spreadsheetml.sheet|.xlsx,
            application/vnd.openxmlformats-officedocument.spreadsheetml.template|.xltx,
            application/vnd.openxmlformats-officedocument.wordprocessingml.document|.docx,
            application/vnd.openxmlformats-officedocument.wordprocessingml.template|.dotx,
            application/vnd.visio|.vsd,
            Application/vnd.visio.webdrawing|.vdw,
            application/x-compress|.z,
            application/x-compressed|.tgz,
            application/x-gzip|.gz,
            application/x-java-jnlp-file|.jnlp,
            application/x-jtx+xps|.jtx,
            application/x-latex|.latex,
            application/x-lzh-compressed|.lzh,
            application/x-mix-transfer|.nix,
            application/x-mplayer2|.asx,
            application/x-ms-application|.application,
            application/x-ms-license|.slupkg-ms,
            application/x-ms-vsto|.vsto,
            application/x-ms-wmd|.wmd,
            application/x-ms-wmz|.wmz,
            application/x-ms-xbap|.xbap,
            application/x-msexcel|.xls,
            application/x-mspowerpoint|.ppt,
            application/x-mspowerpoint.12|.pptx,
            application/x-mspowerpoint.macroEnabled.12|.pptm,
            application/x-pkcs12|.p12,
            application/x-pkcs7-certificates|.p7b,
            application/x-pkcs7-certreqresp|.p7r,
            application/x-shockwave-flash|.swf,
            application/x-skype|.skype,
            application/x-stuffit|.sit,
            application/x-tar|.tar,
            application/x-troff-man|.man,
            application/x-wlpg-detect|.wlpginstall,
            application/x-wlpg3-detect|.wlpginstall3,
            application/x-wmplayer|.asx,
            application/x-x509-ca-cert|.cer,
            application/x-zip-compressed|.zip,
            application/xaml+xml|.xaml,
            application/xml|.xml,
            application/ymsgr|.ymg,
            application/zip|.zip,
            audio/3gpp|.3gp,
            audio/3gpp2|.3g2,
            audio/aiff|.aiff,
            audio/basic|.au,
            audio/mid|.mid,
            audio/midi|.mid,
            audio/mp3|.mp3,
            audio/mp4|.m4a,
            audio/mpeg|.mp3,
            audio/mpegurl|.m3u,
            audio/mpg|.mp3,
            audio/vnd.dlna.adts|.adts,
            audio/wav|.wav,
            audio/x-aiff|.aiff,
            audio/x-mid|.mid,
            audio/x-midi|.mid,
            audio/x-mp3|.mp3,
            audio/x-mpeg|.mp3,
            audio/x-mpegurl|.m3u,
            audio/x-mpg|.mp3,
            audio/x-ms-wax|.wax,
            audio/x-ms-wma|.wma,
            audio/x-wav|.wav,
            image/bmp|.bmp,
            image/gif|.gif,
            image/jpeg|.jpg,
            image/jps|.jps,
            image/mpo|.mpo,
            image/pjpeg|.jpg,
            image/png|.png,
            image/pns|.pns,
            image/tiff|.tiff,
            image/x-icon|.ico,
            image/x-png|.png,
            midi/mid|.mid,
            model/vnd.dwfx+xps|.dwfx,
            model/vnd.easmx+xps|.easmx,
            model/vnd.edrwx+xps|.edrwx,
            model/vnd.eprtx+xps|.eprtx,
            pkcs10|.p10,
            pkcs7-mime|.p7m,
            pkcs7-signature|.p7s,
            pkix-cert|.cer,
            pkix-crl|.crl,
            text/calendar|.ics,
            text/css|.css,
            text/dlm|.dlm,
            text/html|.htm,
            text/plain|.txt,
            text/scriptlet|.wsc,
            text/vnd-ms.click2record+xml|.c2r,
            text/x-component|.htc,
            text/x-ms-contact|.contact,
            text/x-ms-iqy|.iqy,            text/x-ms-odc|.odc,            text/x-ms-rqy|.rqy,            text/x-vcard|.vcf,            text/xml|.xml,            video/3gpp|.3gp,            video/3gpp2|.3g2,            video/avi|.avi,
            video/mp4|.mp4,            video/mpeg|.mpeg,            video/mpg|.mpeg,            video/msvideo|.avi,
            video/quicktime|.mov,            video/vnd.dlna.mpeg-tts|.tts,            video/x-mpeg|.mpeg,
            video/x-mpeg2a|.mpeg,            video/x-ms-asf|.asx,            video/x-ms-asf-plugin|.asx,
            video/x-ms-wm|.wm,            video/x-ms-wmv|.wmv,            video/x-ms-wmx|.wmx,
            video/x-ms-wvx|.wvx,            video/x-msvideo|.avi,            vnd.ms-pki.certstore|.sst,
            vnd.ms-pki.pko|.pko,            vnd.ms-pki.seccat|.cat,            vnd.ms-pki.stl|.stl,
            x-pkcs12|.p12,            x-pkcs7-certificates|.p7b,            x-pkcs7-certreqresp|.p7r,
            x-x509-ca-cert|.cer"
            .Split(',').ToList<string>();
    }
}
