using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Hosting;
using Jallavik.Cms.Tests.Site;
using Xunit;

namespace Jallavik.ASM.BrameRia.Tests
{
    [CollectionDefinition("Site")]
    public class SiteCollection : ICollectionFixture<SiteDomain> { }

    /// <summary>
    /// The site as ASP.NET hosts it, in an application domain of its own: a folder holding 029's
    /// Web.config (and a bin/ that is this test's output), requests through HttpRuntime, so the
    /// modules and handlers the Web.config names serve them. What the site reads from SQL Server
    /// is not here: the copy of Web.config maps the request information, the adaptive image settings and the device
    /// breakpoints to in-memory ones, and points the data blocks' default database at TestDb.
    /// </summary>
    public sealed class SiteDomain : IDisposable
    {
        public SiteDomain()
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
            Folder = Path.Combine(Path.GetTempPath(), "002-site-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Folder);
            WebConfig = File.ReadAllText(Path.Combine(root, "029_JallavikCmsUXSiteWeb/Web.config"));
            string webConfig = WebConfig;
            string tests = ", " + typeof(SiteDomain).Assembly.GetName().Name + "\"";
            foreach (var inner in new[]
            {
                new[] { "mapTo=\"Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory\"", "mapTo=\"" + typeof(TestRequestInfoProvider).FullName + tests },
                new[] { "mapTo=\"Jallavik.Cms.BusinessObjects.Settings.Mobile.AdaptiveImageSetting, Jallavik.Cms.BusinessObjects\"", "mapTo=\"" + typeof(InMemoryAdaptiveImageSettings).FullName + tests },
                new[] { "mapTo=\"Jallavik.Cms.BusinessObjects.Settings.Mobile.EkDeviceBreakpointManager, Jallavik.Cms.BusinessObjects\"", "mapTo=\"" + typeof(InMemoryBreakpoints).FullName + tests },
                new[] { "mapTo=\"Jallavik.Cms.Site.EkSite, Jallavik.Cms.Site\"", "mapTo=\"" + typeof(InMemorySite).FullName + tests },
                new[] { "<dataConfiguration defaultDatabase=\"Jallavik.DbConnection\" />", "<dataConfiguration defaultDatabase=\"TestDb\" />" },
                new[] { "</connectionStrings>", "<add name=\"TestDb\" connectionString=\"memory\" providerName=\"" + TestDb.Invariant + "\" /></connectionStrings>"
                    + "<system.data><DbProviderFactories><add name=\"TestDb\" invariant=\"" + TestDb.Invariant + "\" description=\"in memory\" type=\"" + typeof(TestDb).FullName + tests + " /></DbProviderFactories></system.data>" },
            })
            {
                if (!webConfig.Contains(inner[0]))
                {
                    throw new InvalidOperationException("Web.config holds no " + inner[0]);
                }
                webConfig = webConfig.Replace(inner[0], inner[1]);
            }
            File.WriteAllText(Path.Combine(Folder, "Web.config"), webConfig);
            // ASP.NET loads the host from the application's bin/: this test's output.
            using (var link = System.Diagnostics.Process.Start("ln", "-s \"" + bin.TrimEnd('/') + "\" \"" + Path.Combine(Folder, "bin") + "\""))
            {
                link.WaitForExit();
            }
            Site = (Site)ApplicationHost.CreateApplicationHost(typeof(Site), "/", Folder);
            Site.Start(root, Path.GetFileName(Path.GetDirectoryName(bin.TrimEnd('/', '\\'))));
        }

        /// <summary>The site's folder.</summary>
        public string Folder { get; private set; }

        /// <summary>029's Web.config as it is.</summary>
        public string WebConfig { get; private set; }

        public Site Site { get; private set; }

        public void Dispose()
        {
            Directory.Delete(Folder, true);
        }
    }

    /// <summary>The site's application domain.</summary>
    public class Site : MarshalByRefObject
    {
        /// <summary>
        /// Finds the parts the Web.config names where the build put them (as the start lays out
        /// the site's bin), and starts what Global.asax starts (the Web API's dependency resolver;
        /// RegistrationModule registers the routes).
        /// </summary>
        public void Start(string root, string configuration)
        {
            Jallavik.Cms.Tests.BuiltParts.Find(root, configuration);
            Jallavik.Cms.UX.Site.Web.Bootstrapper.Initialize();
        }

        /// <summary>Sends a request ("Name: value" headers) through the site and returns its response.</summary>
        public SiteResponse Request(string verb, string pathAndQuery, params string[] headers)
        {
            return SiteWorker.Send(verb, pathAndQuery, headers);
        }

        /// <summary>What the site traced (the asset server's warnings go there).</summary>
        public string Trace
        {
            get { return TraceLog.Text.ToString(); }
        }

        private static class TraceLog
        {
            public static readonly StringBuilder Text = new StringBuilder();

            static TraceLog()
            {
                System.Diagnostics.Trace.Listeners.Add(new System.Diagnostics.TextWriterTraceListener(new StringWriter(Text)));
                System.Diagnostics.Trace.AutoFlush = true;
            }
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
