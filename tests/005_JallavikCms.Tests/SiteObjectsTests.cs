using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Web.Hosting;
using Jallavik.Cms.Content.Targeting;
using Jallavik.Cms.Extensibility.Content;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>
    /// The site as start.sh lays it out (029's Web.config beside a bin/ of every built part), served
    /// by ASP.NET in this process: 019 finds the DxH strategies, which its lists name without an
    /// assembly, among the site's bin assemblies. The site fills a request's information from the
    /// HTTP request and SQL Server, and reads its locales from SQL Server; neither is here, so its
    /// Web.config maps those two to the tests' classes. Its request information points at a closed
    /// port: what reaches the store stops there with a SqlException.
    /// </summary>
    public class HostedSiteFixture
    {
        public readonly SiteObjectsProbe Site;

        public HostedSiteFixture()
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
            string webConfig = File.ReadAllText(Path.Combine(root, "029_JallavikCmsUXSiteWeb/Web.config"));
            foreach (var inner in new[]
            {
                new[] { "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory", typeof(TestRequestInfo).FullName },
                new[] { "Jallavik.Cms.BusinessObjects.Localization.LocaleManager, Jallavik.Cms.BusinessObjects", typeof(global::Jallavik.Cms.Search.Tests.TestLocaleManager).FullName },
            })
            {
                string mapTo = "mapTo=\"" + inner[0] + "\"";
                Assert.Contains(mapTo, webConfig);
                webConfig = webConfig.Replace(mapTo, "mapTo=\"" + inner[1] + ", " + typeof(TestRequestInfo).Assembly.GetName().Name + "\"");
            }
            string dir = Path.Combine(Path.GetTempPath(), "005-site-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            File.WriteAllText(Path.Combine(dir, "Web.config"), webConfig);
            string configuration = Path.GetFileName(Path.GetDirectoryName(bin.TrimEnd('/', '\\')));
            var built = Directory.GetDirectories(root).Select(part => Path.Combine(part, "src")).Concat(Directory.GetDirectories(root))
                .Concat(Directory.GetDirectories(Path.Combine(root, "stubs"))).Select(project => Path.Combine(project, "bin", configuration, "net48"))
                .Where(Directory.Exists).Concat(new[] { bin });
            foreach (string file in built.SelectMany(folder => Directory.GetFiles(folder, "*.dll")))
            {
                File.Copy(file, Path.Combine(dir, "bin", Path.GetFileName(file)), true);
            }
            // The site stays until the process ends (Mono 6.8 may crash unloading a domain whose timers run).
            AppDomain.CurrentDomain.ProcessExit += (sender, args) => Directory.Delete(dir, true);
            Site = (SiteObjectsProbe)ApplicationHost.CreateApplicationHost(typeof(SiteObjectsProbe), "/", dir);
        }
    }

    /// <summary>
    /// The Facebook categories, integrated search mappings and search property rules that the
    /// site's ObjectFactory hands out, and the DxH strategies of its strategy lists.
    /// </summary>
    public class SiteObjectsTests : IClassFixture<HostedSiteFixture>
    {
        private readonly SiteObjectsProbe site;

        public SiteObjectsTests(HostedSiteFixture fixture)
        {
            site = fixture.Site;
        }

        [Fact]
        public void AFacebookCategoryWithoutACodeIsRefusedBeforeItIsStored()
        {
            Assert.Equal("Jallavik.Cms.BusinessObjects.Content.Targeting.FacebookCategory", site.HandedOut("GetFacebookCategory"));

            Assert.Equal("CmsException: Code is required and has a maximum length of 255.", site.AddFacebookCategory("Music", null));
            Assert.StartsWith("SqlException", site.AddFacebookCategory("Music", "music"));
        }

        [Fact]
        public void AnIntegratedSearchMappingWithoutAStartAddressIsRefusedBeforeItIsStored()
        {
            Assert.Equal("Jallavik.Cms.BusinessObjects.Caching.IntegratedSearchMappingCache over Jallavik.Cms.BusinessObjects.Search.IntegratedSearchMapping", site.HandedOut("GetIntegratedSearchMapping"));

            Assert.StartsWith("CmsException: An integrated search mapping needs", site.AddMapping(" ", "/docs/"));
            Assert.StartsWith("SqlException", site.AddMapping(@"c:\files", "/docs/"));
        }

        [Fact]
        public void TheSearchPropertyRulesAskForWhatTheResultRulesRead()
        {
            Assert.Equal("Jallavik.Cms.Search.Rules.SearchPropertyRule", site.HandedOut("GetSearchPropertyRule"));

            // The properties by their names in the index: quick link and highlighted summary ask for
            // the site id and the title.
            Assert.Equal(new[] { "ebiparentsiteid", "ebtquicklink", "hithighlightedsummary", "title" }, site.CriteriaAfterRules("QuickLink", "HighlightedSummary"));
            Assert.Equal(new[] { "path" }, site.CriteriaAfterRules("Path"));
        }

        /// <summary>
        /// Classes of the parts that the site once did not register: 011's security checks (a private
        /// message to a group), 027's aliases by id, and the built-in organization provider that
        /// 019's UserContext asks for a visitor's organization.
        /// </summary>
        [Fact]
        public void TheSiteHandsOutTheSecurityChecksTheAliasesAndAVisitorsOrganization()
        {
            Assert.Equal("Jallavik.Cms.CmsSecurity", site.HandedOut("GetCmsSecurity"));
            Assert.Equal("Jallavik.Cms.UrlAliasing.UrlAliasCommonBL", site.HandedOut("GetUrlAliasing"));
            Assert.Equal("Jallavik", site.Organization());
        }

        [Fact]
        public void TheContentAndFormListsHandEventsToTheDxHHubAndAFormIsSubmittedWithoutIt()
        {
            Assert.Contains("Jallavik.Cms.Extensions.DxHContentHTMLStrategy", site.Strategies("Content"));
            Assert.Equal(new[] { "Jallavik.Cms.Extensions.DxHFormStrategy" }, site.Strategies("Form"));

            // The hub's connection is read from SQL Server, which is not here: the submission goes
            // on, and the failure is logged.
            Assert.Contains("GetDxhConnectionData", site.SubmitFormAndReadTheLog());
        }

        [Fact]
        public void ADictionaryValueIsSavedInTheStore()
        {
            var error = Assert.Throws<ApplicationException>(() => new CmsDictionary(TestRequestInfo.Request()).SetValue("Site", "Title", "News"));
            Assert.IsType<System.Data.SqlClient.SqlException>(error.InnerException);
        }
    }

    public class SiteObjectsProbe : MarshalByRefObject
    {
        public string HandedOut(string getter)
        {
            object handedOut = typeof(ObjectFactory).GetMethod(getter, Type.EmptyTypes).Invoke(null, null);
            PropertyInfo service = handedOut.GetType().GetProperty("Service", BindingFlags.Instance | BindingFlags.NonPublic);
            return handedOut.GetType().FullName + (service == null ? "" : " over " + service.GetValue(handedOut, null).GetType().FullName);
        }

        public string AddFacebookCategory(string name, string code)
        {
            return Outcome(() => ObjectFactory.GetFacebookCategory().Add(new FacebookCategoryData { Name = name, Code = code }));
        }

        public string AddMapping(string startAddress, string virtualDirectory)
        {
            return Outcome(() => ObjectFactory.GetIntegratedSearchMapping().Add(new IntegratedSearchMappingData { StartAddress = startAddress, VirtualDirectory = virtualDirectory }));
        }

        public string[] CriteriaAfterRules(params string[] returnProperties)
        {
            var criteria = new KeywordSearchCriteria();
            foreach (string name in returnProperties)
            {
                criteria.ReturnProperties.Add((PropertyExpression)typeof(SearchContentProperty).GetProperty(name).GetValue(null, null));
            }
            ObjectFactory.GetSearchPropertyRule().Process(criteria);
            return criteria.ReturnProperties.Select(p => p.Name.ToLowerInvariant()).OrderBy(n => n).ToArray();
        }

        public string Organization()
        {
            return ObjectFactory.GetUserOrganization().GetItem(string.Empty).Name;
        }

        public string[] Strategies(string list)
        {
            return ObjectFactory.GetStrategyList<object>(list).Select(s => s.GetType().FullName).ToArray();
        }

        public string SubmitFormAndReadTheLog()
        {
            var log = new StringWriter();
            var listener = new TextWriterTraceListener(log);
            Trace.Listeners.Add(listener);
            try
            {
                var form = new FormData { Id = 42, LanguageId = 1033 };
                var submitted = new FormSubmittedData { DataItems = new[] { new FormFieldDataItem { FieldName = "email", DataValue = "a@example.com" } } };
                ObjectFactory.GetStrategyList<FormStrategy>("Form").Single().OnAfterSubmit(form, submitted, "<SubmittedData />", null);
                listener.Flush();
                return log.ToString();
            }
            finally
            {
                Trace.Listeners.Remove(listener);
            }
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }

        private static string Outcome(Action action)
        {
            try
            {
                action();
                return "stored";
            }
            catch (Exception ex)
            {
                return ex.GetType().Name + ": " + ex.Message;
            }
        }
    }
}
