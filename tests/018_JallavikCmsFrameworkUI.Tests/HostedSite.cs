using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Hosting;
using Jallavik.Cms.BusinessObjects.Settings.Registration;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Tests.Site
{
    /// <summary>
    /// The site as ./start.sh lays it out, in a folder of the test's: 029's files (Global.asax, the
    /// work area's templates) and the test's pages, a bin/ of links to every built part and stand-in
    /// (the test's own output first), and 029's Web.config with the request information and the
    /// registration store (SQL Server in the site) mapped to the in-memory ones below. ASP.NET serves
    /// it in an application domain of its own; requests go through HttpRuntime. (One source, built
    /// into the test projects of 018, 013 and 017.)
    /// </summary>
    public class HostedSite : MarshalByRefObject
    {
        /// <summary>A page that shows a value of the session (?key=), for a test to read.</summary>
        public const string SessionPage = @"<%@ Page Language=""C#"" %><%= Session[Request.QueryString[""key""]] %>";

        /// <summary>The site's folder.</summary>
        public string Folder { get; private set; }

        /// <summary>
        /// Starts the site, with the given pages (site path, content) besides 029's files, and the
        /// given changes (text, replacement) to its Web.config.
        /// </summary>
        public static HostedSite Start(string[] webConfigChanges, params string[] pages)
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/');
            string configuration = Path.GetFileName(Path.GetDirectoryName(bin));
            string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
            string site = Path.Combine(root, "029_JallavikCmsUXSiteWeb");
            // A site's domain stays until the process ends (Mono 6.8 may crash unloading a domain
            // whose timers still run, or whose folder goes): the folders of ended test runs go here.
            foreach (string old in Directory.GetDirectories(Path.GetTempPath(), "hosted-site-*"))
            {
                string[] owner = Path.GetFileName(old).Split('-');
                try
                {
                    if (!Directory.Exists("/proc/" + owner[2]))
                    {
                        Directory.Delete(old, true);
                    }
                }
                catch (IOException)
                {
                    // Another run took it away first.
                }
            }
            string dir = Path.Combine(Path.GetTempPath(), "hosted-site-" + System.Diagnostics.Process.GetCurrentProcess().Id + "-" + Guid.NewGuid().ToString("N"));
            foreach (string file in Directory.GetFiles(site, "*", SearchOption.AllDirectories).Where(f => !f.StartsWith(Path.Combine(site, "src") + "/")))
            {
                string copy = Path.Combine(dir, file.Substring(site.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(copy));
                File.Copy(file, copy);
            }
            for (int i = 0; i + 1 < pages.Length; i += 2)
            {
                string page = Path.Combine(dir, pages[i].TrimStart('/'));
                Directory.CreateDirectory(Path.GetDirectoryName(page));
                File.WriteAllText(page, pages[i + 1]);
            }

            string tests = ", " + typeof(HostedSite).Assembly.GetName().Name + "\"";
            string webConfig = File.ReadAllText(Path.Combine(site, "Web.config"))
                .Replace("mapTo=\"Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory\"", "mapTo=\"" + typeof(SiteRequestInfo).FullName + tests)
                .Replace("mapTo=\"Jallavik.Cms.BusinessObjects.Settings.Registration.SqlRegistrationServiceDal, Jallavik.Cms.BusinessObjects\"", "mapTo=\"" + typeof(SiteRegistrationStore).FullName + tests)
                .Replace("mapTo=\"Jallavik.Cms.BusinessObjects.Caching.Settings.RegistrationServiceCache, Jallavik.Cms.BusinessObjects.Caching\"", "mapTo=\"" + typeof(SiteRegistrationStore).FullName + tests);
            for (int i = 0; i + 1 < webConfigChanges.Length; i += 2)
            {
                webConfig = webConfig.Replace(webConfigChanges[i], webConfigChanges[i + 1]);
            }
            File.WriteAllText(Path.Combine(dir, "Web.config"), webConfig);

            // The site's bin: the test's output, then every built part and stand-in it lacks.
            string siteBin = Directory.CreateDirectory(Path.Combine(dir, "bin")).FullName;
            IEnumerable<string> built = Directory.GetDirectories(root, "net48", SearchOption.AllDirectories)
                .Where(d => Path.GetFileName(Path.GetDirectoryName(d)) == configuration && !d.StartsWith(Path.Combine(root, "tests")) && !d.Contains("/.run/"));
            foreach (string dll in new[] { bin }.Concat(built).SelectMany(d => Directory.GetFiles(d, "*.dll")))
            {
                string link = Path.Combine(siteBin, Path.GetFileName(dll));
                if (!File.Exists(link))
                {
                    using (var ln = System.Diagnostics.Process.Start("ln", "-s \"" + dll + "\" \"" + link + "\""))
                    {
                        ln.WaitForExit();
                    }
                }
            }

            var host = (HostedSite)ApplicationHost.CreateApplicationHost(typeof(HostedSite), "/", dir);
            host.Folder = dir;
            return host;
        }

        /// <summary>
        /// Sends a request through the site: "Name: value" headers, then, after an empty string, the
        /// body (a form's fields, or a multipart body).
        /// </summary>
        public SiteResponse Request(string verb, string pathAndQuery, params string[] headersAndBody)
        {
            return SiteWorker.Send(verb, pathAndQuery, headersAndBody);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }

    /// <summary>The site's request information: the site at "/", its work area at /WorkArea/, English content.</summary>
    public class SiteRequestInfo : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation
            {
                SitePath = "/", ApplicationPath = "/WorkArea/", ContentLanguage = 1033, DefaultContentLanguage = 1033,
                PhysicalSitePath = HttpRuntime.AppDomainAppPath, PhysicalAppPath = Path.Combine(HttpRuntime.AppDomainAppPath, "WorkArea") + "/",
            };
        }
    }

    /// <summary>The registered script and style files (id and path), kept in memory in place of the site database.</summary>
    public class SiteRegistrationStore : IRegistrationServiceDal
    {
        private static readonly Dictionary<string, string> Paths = new Dictionary<string, string>();

        public EkRequestInformation RequestInformation { get; set; }

        public void Add(RegistrationData data)
        {
            lock (Paths)
            {
                Paths[data.FileId] = data.FilePath;
            }
        }

        public RegistrationData GetItem(string fileId)
        {
            lock (Paths)
            {
                string path;
                return Paths.TryGetValue(fileId, out path) ? new RegistrationData(fileId, path) : null;
            }
        }
    }
}
