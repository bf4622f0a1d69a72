using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.Hosting;
using Jallavik.Cms.Caching.Provider;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.URLAliasing;

namespace Jallavik.Cms.UrlAliasing.Tests
{
    /// <summary>
    /// The site in an application domain of its own, configured from 029's Web.config as the site
    /// runs it. What the site reads from the HTTP request and from SQL Server (the request
    /// information, the alias rows, the aliasing settings) is not here: the copy of Web.config the
    /// domain reads maps those three to the in-memory ones below, and nothing else.
    /// </summary>
    public sealed class SiteDomain : IDisposable
    {
        private readonly AppDomain domain;
        private readonly string configFile;

        public SiteDomain()
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
            WebConfig = File.ReadAllText(Path.Combine(root, "029_JallavikCmsUXSiteWeb/Web.config"));
            string webConfig = WebConfig;
            foreach (var inner in new[]
            {
                new[] { "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory", typeof(TestRequestInfoProvider).FullName },
                new[] { "Jallavik.Cms.Settings.UrlAliasing.AliasProvider, Jallavik.Cms.BusinessObjects", typeof(InMemoryAliases).FullName },
                new[] { "Jallavik.Cms.Settings.UrlAliasing.AliasSettingsProvider, Jallavik.Cms.BusinessObjects", typeof(InMemoryAliasSettings).FullName },
            })
            {
                string mapTo = "mapTo=\"" + inner[0] + "\"";
                if (!webConfig.Contains(mapTo))
                {
                    throw new InvalidOperationException("Web.config maps nothing to " + inner[0]);
                }
                webConfig = webConfig.Replace(mapTo, "mapTo=\"" + inner[1] + ", " + typeof(SiteDomain).Assembly.GetName().Name + "\"");
            }
            configFile = Path.Combine(Path.GetTempPath(), "027-site-" + Guid.NewGuid().ToString("N") + ".config");
            File.WriteAllText(configFile, webConfig);
            domain = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = bin, ConfigurationFile = configFile });
            Site = (Site)domain.CreateInstanceAndUnwrap(typeof(Site).Assembly.FullName, typeof(Site).FullName);
            Site.Start(root, Path.GetFileName(Path.GetDirectoryName(bin.TrimEnd('/', '\\'))));
        }

        public Site Site { get; private set; }

        /// <summary>029's Web.config as it is.</summary>
        public string WebConfig { get; private set; }

        public void Dispose()
        {
            AppDomain.Unload(domain);
            File.Delete(configFile);
        }
    }

    /// <summary>The calls the tests make in the site's domain.</summary>
    public class Site : MarshalByRefObject
    {

        /// <summary>
        /// Finds the parts that Web.config names where the build put them (as the start lays out
        /// the site's bin), then has ObjectFactory, the cache, the caches' inner container and the
        /// aliasing helpers read their sections and settings before HttpRuntime is first used:
        /// under Mono that use hands ConfigurationManager over to the web configuration system.
        /// </summary>
        public void Start(string root, string configuration)
        {
            Jallavik.Cms.Tests.BuiltParts.Find(root, configuration);
            foreach (string section in new[] { "jallavik.framework.services/framework", "objectFactory", "jallavik.cacheProvider", "jallavik.framework.services/unity" })
            {
                ConfigurationManager.GetSection(section);
            }
            var container = ObjectFactory.Container;
            var provider = CacheProviderManager.Provider;
            foreach (string type in new[]
            {
                "Jallavik.Cms.BusinessObjects.Caching.CacheServiceFactory, Jallavik.Cms.ObjectFactory",
                "Jallavik.Cms.Settings.UrlAliasing.Utilities, Jallavik.Cms.BusinessObjects",
                "Jallavik.Cms.UrlAliasing.Utilities, Jallavik.Cms.URLAliasing",
            })
            {
                RuntimeHelpers.RunClassConstructor(Type.GetType(type, true).TypeHandle);
            }
            AppDomain.CurrentDomain.SetData(".appPath", "/var/www/site/");
            AppDomain.CurrentDomain.SetData(".appVPath", "/");
        }

        /// <summary>
        /// Sends a request for the path (with its query) through the site's alias module and
        /// returns the path and query the request goes on with.
        /// </summary>
        public string Request(string pathAndQuery)
        {
            string[] parts = pathAndQuery.Split(new[] { '?' }, 2);
            var context = new HttpContext(new Worker(parts[0].TrimStart('/'), parts.Length > 1 ? parts[1] : ""));
            UrlAliasModule.RewriteToTarget(context);
            string query = context.Request.QueryString.ToString();
            return context.Request.Path + (query.Length > 0 ? "?" + query : "");
        }

        public void Reset(EkEnumeration.QueryStringActionType queryStringAction)
        {
            InMemoryAliases.Lookups = 0;
            InMemoryAliasSettings.QueryStringAction = queryStringAction;
            ObjectFactory.GetCacheManager().Clear();
        }

        public int Lookups
        {
            get { return InMemoryAliases.Lookups; }
        }
    }

    /// <summary>A request of the site at "/", its files under /var/www/site; the page is the whole path.</summary>
    public class Worker : SimpleWorkerRequest
    {
        private readonly string path;

        public Worker(string page, string query) : base("/", "/var/www/site/", page, query, TextWriter.Null)
        {
            path = "/" + page;
        }

        public override string GetUriPath()
        {
            return path;
        }

        public override string GetFilePath()
        {
            return path;
        }

        public override string GetPathInfo()
        {
            return "";
        }

        public override string MapPath(string virtualPath)
        {
            return "/var/www/site" + virtualPath;
        }
    }

    /// <summary>The site's request: the site at "/", English content.</summary>
    public class TestRequestInfoProvider : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation { SitePath = "/", ContentLanguage = 1033, DefaultContentLanguage = 1033 };
        }
    }

    /// <summary>
    /// The site's alias rows in memory (the site keeps them in SQL Server): a manual alias of a
    /// content item and an automatic alias of a folder's content, both handling a request's query
    /// as the site's settings say. Counts the lookups.
    /// </summary>
    public class InMemoryAliases : IAliasManager
    {
        public static int Lookups;

        private static readonly List<AliasData> Rows = new List<AliasData>
        {
            new AliasData { Id = 1, Alias = "about-us.aspx", TargetURL = "about.aspx?id=30", TargetId = 30, TargetType = EkEnumeration.TargetType.Content, Type = EkEnumeration.AliasRuleType.Manual, LanguageId = 1033, IsEnabled = true, IsDefault = true, QueryStringAction = EkEnumeration.QueryStringActionType.Default },
            new AliasData { Id = 2, Alias = "products/widget.aspx", TargetURL = "linkit.aspx?LinkIdentifier=id&amp;ItemID=31", TargetId = 31, TargetType = EkEnumeration.TargetType.Content, Type = EkEnumeration.AliasRuleType.Folder, LanguageId = 1033, IsEnabled = true, QueryStringAction = EkEnumeration.QueryStringActionType.Default },
        };

        public EkRequestInformation RequestInformation { get; set; }

        public AliasData GetTarget(Uri url, long LanguageId)
        {
            Lookups++;
            string alias = url.AbsolutePath.TrimStart('/');
            AliasData row = Rows.FirstOrDefault(r => r.Alias == alias && r.LanguageId == LanguageId && r.IsEnabled);
            return row == null ? new AliasData() : new AliasData { Id = row.Id, Alias = row.Alias, TargetURL = row.TargetURL, TargetId = row.TargetId, TargetType = row.TargetType, Type = row.Type, LanguageId = row.LanguageId, IsEnabled = true, QueryStringAction = row.QueryStringAction };
        }

        public AliasData Add(AliasData data) { throw new NotSupportedException(); }
        public AliasData Update(AliasData data) { throw new NotSupportedException(); }
        public void Delete(long AliasId) { throw new NotSupportedException(); }
        public void DeleteAll() { throw new NotSupportedException(); }
        public AliasData GetItem(long AliasId) { throw new NotSupportedException(); }
        public List<AliasData> GetList(AliasCriteria criteria) { throw new NotSupportedException(); }
        public List<AliasData> GetListRef(ref AliasCriteria criteria) { throw new NotSupportedException(); }
        public AliasData GetAlias(long TargetId, int LanguageId, EkEnumeration.TargetType targetType) { throw new NotSupportedException(); }
        public void SetDefault(long TargetId, int LanguageId, EkEnumeration.TargetType targetType, long defaultAliasId) { throw new NotSupportedException(); }
        public bool IsValidJallavikAlias(string AliasName) { throw new NotSupportedException(); }
        public void UpdateAliasForContentExpire(long theTargetId, int theLanguageId, bool isRestored = false) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// The site's aliasing settings in memory (the site keeps them in SQL Server): manual and
    /// automatic aliases on, aliases over templates (the template check reads SQL Server), pages
    /// ".aspx" and folder addresses ("/").
    /// </summary>
    public class InMemoryAliasSettings : IAliasSettingsManager
    {
        public static EkEnumeration.QueryStringActionType QueryStringAction;

        public EkRequestInformation RequestInformation { get; set; }

        public AliasSettings Get(long siteID)
        {
            return new AliasSettings { SiteID = siteID, IsAliasingEnabled = true, IsManualAliasingEnabled = true, IsFolderAliasingEnabled = true, OverrideTemplate = true, QueryStringAction = QueryStringAction };
        }

        public AliasSettings Get()
        {
            return Get(0);
        }

        public List<string> GetAllExtensionsOnly(long siteID)
        {
            return new List<string> { ".aspx", "/" };
        }

        public List<string> GetAllExtensionsOnly()
        {
            return GetAllExtensionsOnly(0);
        }

        public void Update(AliasSettingName settingName, string settingvalue, long siteID) { throw new NotSupportedException(); }
        public AliasSettings Update(AliasSettings settings) { throw new NotSupportedException(); }
        public string Get(AliasSettingName settingName, long siteID) { throw new NotSupportedException(); }
        public FileExtension AddFileExtension(FileExtension extension) { throw new NotSupportedException(); }
        public void DeleteExtension(long extensionId) { throw new NotSupportedException(); }
        public FileExtension GetExtension(long extensionId) { throw new NotSupportedException(); }
        public List<FileExtension> GetAllExtensions() { throw new NotSupportedException(); }
        public List<FileExtension> GetAllExtensions(long siteID) { throw new NotSupportedException(); }
        public void ClearCache(string segmentkey) { throw new NotSupportedException(); }
    }
}
