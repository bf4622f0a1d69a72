using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using Jallavik.Cms.BusinessObjects.Settings.Registration;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Tests
{
    /// <summary>The site at the root of the application, its files in the application's folder.</summary>
    public class TestRequestInfo : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation { SitePath = "/", ApplicationPath = "/WorkArea/", PhysicalSitePath = HttpRuntime.AppDomainAppPath };
        }
    }

    /// <summary>The registered files, kept in memory in place of the site database.</summary>
    public class TestRegistrationStore : IRegistrationServiceDal
    {
        public static readonly Dictionary<string, string> Paths = new Dictionary<string, string>();

        public void Add(RegistrationData data) { Paths[data.FileId] = data.FilePath; }
        public RegistrationData GetItem(string fileId) { string path; return Paths.TryGetValue(fileId, out path) ? new RegistrationData(fileId, path) : null; }
        public EkRequestInformation RequestInformation { get; set; }
    }

    /// <summary>A page with a head, whose registrations run as it loads.</summary>
    public class RegistrationPage : Page
    {
        public Action<Page> Registrations;

        protected override void FrameworkInitialize()
        {
            base.FrameworkInitialize();
            Controls.Add(new HtmlHead());
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // The request's context is the current one while the page's code runs (as the host
            // sets it); set here, as Mono's page initialization reads none from outside a host.
            HttpContext.Current = Context;
            Registrations(this);
        }

        public string Run()
        {
            var output = new StringWriter();
            var context = new HttpContext(new SimpleWorkerRequest("default.aspx", "", output)) { Handler = this };
            // The page is the request's current handler, as a host's pipeline makes it (Mono keeps
            // the current handler apart from Handler).
            var pushHandler = typeof(HttpContext).GetMethod("PushHandler", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            if (pushHandler != null)
            {
                pushHandler.Invoke(context, new object[] { this });
            }
            try
            {
                ProcessRequest(context);
                context.Response.Flush();
            }
            finally
            {
                HttpContext.Current = null;
            }
            return output.ToString();
        }
    }

    /// <summary>
    /// Runs pages in a domain of its own that is the site's application (at "/" in the site folder,
    /// configured by its Web.config, a copy of the tests' configuration), as a host would.
    /// </summary>
    public class Site : MarshalByRefObject
    {
        public const string Registered = "\n-- registered --\n";

        public static Site Start(string root)
        {
            string webConfig = Path.Combine(root, "Web.config");
            System.IO.File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, webConfig, true);
            AppDomain domain = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = webConfig });
            domain.SetData(".appPath", root + Path.DirectorySeparatorChar);
            domain.SetData(".appVPath", "/");
            domain.SetData(".appId", "018");
            domain.SetData(".hostingVirtualPath", "/");
            domain.SetData(".hostingInstallDir", Path.GetDirectoryName(typeof(object).Assembly.Location));
            return (Site)domain.CreateInstanceAndUnwrap(typeof(Site).Assembly.FullName, typeof(Site).FullName);
        }

        /// <summary>
        /// Under Mono the first use of HttpRuntime hands ConfigurationManager over to the web
        /// configuration system, which finds no section whose type is outside the site's bin: the
        /// UI's and the ObjectFactory's sections are read before, as the site reads its own.
        /// </summary>
        public Site()
        {
            if (!ServiceFactory.CreateUiConfigurationService().AllowJavaScriptRegistration)
            {
                throw new InvalidOperationException("The ui section allows no script registration.");
            }
            foreach (string section in new[] { "jallavik.framework.services/framework", "jallavik.framework.services/unity", "jallavik.cacheProvider" })
            {
                System.Configuration.ConfigurationManager.GetSection(section);
            }
            ObjectFactory.GetCacheManager().Get("018");
        }

        /// <summary>The first url() in the given style sheet text, as a sheet at /css/site.css roots it.</summary>
        public string RootedUrl(string css)
        {
            return new UrlRegExEvaluator("/css/site.css").MatchEvaluator(Regex.Match(css, "url\\(.*?\\)"));
        }

        public string Registrations()
        {
            try
            {
                return new RegistrationPage
                {
                    Registrations = p =>
                    {
                        Packages.jQuery.jQueryUI.Core.Register(p);
                        JavaScript.Register(p, ScriptRegistrationTests.Scripts[0]);
                        Packages.jQuery.jQueryUI.Core.Register(p);
                    }
                }.Run() + Registered + string.Join(Environment.NewLine, TestRegistrationStore.Paths.Values);
            }
            catch (Exception ex)
            {
                // The page's exceptions don't cross to the tests' domain: their text does.
                return ex.ToString();
            }
        }
    }

    public class ScriptRegistrationTests
    {
        public static readonly string[] Scripts =
        {
            "/WorkArea/UX/vendor/jQuery/jquery.min.js",
            "/WorkArea/UX/vendor/jQuery/jquery.migrate.js",
            "/WorkArea/UX/vendor/Jallavik/jallavik.js",
            "/WorkArea/FrameworkUI/js/Jallavik/Jallavik.WebForms.js",
            "/WorkArea/UX/vendor/jQuery/ui/js/jquery-ui-complete.js"
        };

        private static string[] ScriptsOf(string html)
        {
            return Regex.Matches(html, "<script[^>]*src=\"([^\"]+)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
        }

        /// <summary>
        /// A script block given no code renders as an empty script tag.
        /// </summary>
        [Fact]
        public void AScriptBlockWithNoCodeRendersEmpty()
        {
            var output = new StringWriter();

            new JallavikJsControl { IsJsBlock = true }.RenderControl(new HtmlTextWriter(output));

            Assert.Matches("^<script[^>]*></script>$", output.ToString());
        }

        /// <summary>
        /// A style sheet's url() of a quoted file name with a space is rooted at the sheet's folder
        /// and keeps the name.
        /// </summary>
        [Fact]
        public void AStyleSheetUrlKeepsASpaceInItsFileName()
        {
            string root = Path.Combine(Path.GetTempPath(), "018-site-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(root);
            try
            {
                Assert.Equal("url('/css/img/my photo.png')", Site.Start(root).RootedUrl("body { background: url('img/my photo.png'); }"));
            }
            finally
            {
                Directory.Delete(root, true);
            }
        }

        /// <summary>
        /// jQuery UI registered twice, and jQuery once more by itself, puts each script on the page
        /// once: jQuery and the core scripts it needs first, jQuery UI after them; each file is
        /// recorded in the registration store.
        /// </summary>
        [Fact]
        public void EachScriptIsEmittedOnceInDependencyOrder()
        {
            string root = Path.Combine(Path.GetTempPath(), "018-site-" + Guid.NewGuid().ToString("N"));
            try
            {
                foreach (string script in Scripts)
                {
                    string file = Path.Combine(root, script.TrimStart('/').Replace('/', Path.DirectorySeparatorChar));
                    Directory.CreateDirectory(Path.GetDirectoryName(file));
                    System.IO.File.WriteAllText(file, "// " + script);
                }

                string html = Site.Start(root).Registrations();

                Assert.True(Scripts.SequenceEqual(ScriptsOf(html)), html);
                Assert.Contains(Scripts[4], html.Substring(html.IndexOf(Site.Registered)));
            }
            finally
            {
                // The site's domain stays until the process ends (Mono 6.8 may crash unloading a
                // domain whose timers still run); its folder goes.
                Directory.Delete(root, true);
            }
        }
    }
}
