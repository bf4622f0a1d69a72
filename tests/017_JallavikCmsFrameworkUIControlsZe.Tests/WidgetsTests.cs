using System;
using System.Collections.Generic;
using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.BusinessObjects.Settings.Registration;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard;
using Xunit;
using TreeNodeCollection = Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tests
{
    /// <summary>The site at the root of the application.</summary>
    public class TestRequestInfo : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation { SitePath = "/", ApplicationPath = "/WorkArea/", PhysicalSitePath = Path.GetTempPath() };
        }
    }

    /// <summary>The registered files, kept in memory in place of the site database.</summary>
    public class TestRegistrationStore : IRegistrationServiceDal
    {
        private static readonly Dictionary<string, string> Paths = new Dictionary<string, string>();

        public void Add(RegistrationData data) { Paths[data.FileId] = data.FilePath; }
        public RegistrationData GetItem(string fileId) { string path; return Paths.TryGetValue(fileId, out path) ? new RegistrationData(fileId, path) : null; }
        public EkRequestInformation RequestInformation { get; set; }
    }

    /// <summary>A page that places the given controls and runs one request through them.</summary>
    public class WidgetPage : Page
    {
        public Action<Page> Build;

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            Build(this);
        }

        public string Run()
        {
            var output = new StringWriter();
            var context = HttpRuntime.AppDomainAppVirtualPath == null
                ? new HttpContext(new SimpleWorkerRequest("/", Path.GetTempPath(), "default.aspx", "", output)) { Handler = this }
                : new HttpContext(new SimpleWorkerRequest("default.aspx", "", output)) { Handler = this };
            // In the site's domain the request is the current one while the page runs, as the
            // host makes it.
            HttpContext.Current = HttpRuntime.AppDomainAppVirtualPath == null ? null : context;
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
    /// Runs pages in a domain of its own that is the site's application (at "/" in a copy of the
    /// site's template folder, configured by a copy of the tests' configuration), as a host would.
    /// </summary>
    public class Site : MarshalByRefObject
    {
        public static Site Start(string root)
        {
            string templates = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/WorkArea/FrameworkUI/Templates/ZenteTo");
            string copy = Path.Combine(root, "WorkArea/FrameworkUI/Templates/ZenteTo");
            Directory.CreateDirectory(copy);
            foreach (string file in Directory.GetFiles(templates))
            {
                System.IO.File.Copy(file, Path.Combine(copy, Path.GetFileName(file)));
            }
            string webConfig = Path.Combine(root, "Web.config");
            System.IO.File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, webConfig, true);
            AppDomain domain = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = webConfig });
            domain.SetData(".appPath", root + Path.DirectorySeparatorChar);
            domain.SetData(".appVPath", "/");
            domain.SetData(".appId", "017");
            domain.SetData(".hostingVirtualPath", "/");
            domain.SetData(".hostingInstallDir", Path.GetDirectoryName(typeof(object).Assembly.Location));
            return (Site)domain.CreateInstanceAndUnwrap(typeof(Site).Assembly.FullName, typeof(Site).FullName);
        }

        /// <summary>
        /// Under Mono the first request hands ConfigurationManager over to the web configuration
        /// system, which finds no section whose type is outside the site's bin: the UI's and the
        /// ObjectFactory's sections are read before, as the site reads its own.
        /// </summary>
        public Site()
        {
            ServiceFactory.CreateUiConfigurationService();
            foreach (string section in new[] { "jallavik.framework.services/framework", "jallavik.framework.services/unity", "jallavik.cacheProvider" })
            {
                System.Configuration.ConfigurationManager.GetSection(section);
            }
            ObjectFactory.GetCacheManager().Get("017");
        }

        /// <summary>A grid of one column bound to the given names.</summary>
        public string Grid(string[] names)
        {
            try
            {
                var grid = new GridView { ID = "grid", AutoGenerateColumns = false };
                grid.Columns.Add(new BoundField { DataField = "Name", HeaderText = "Name" });
                return new WidgetPage
                {
                    Build = page =>
                    {
                        page.Controls.Add(grid);
                        // One page, no pager row (its template is compiled only in a web host).
                        grid.AllowPaging = false;
                        grid.DataSource = Array.ConvertAll(names, name => new { Name = name });
                        grid.DataBind();
                    }
                }.Run();
            }
            catch (Exception ex)
            {
                // The page's exceptions don't cross to the tests' domain: their text does.
                return ex.ToString();
            }
        }
    }

    /// <summary>
    /// A tree template as the site's .ascx templates are: the placeholder for the tree's state
    /// fields, and the tree's data as the template serializes it.
    /// </summary>
    public class DataTemplate : TreeTemplateBase
    {
        private readonly PlaceHolder fields = new PlaceHolder();

        public DataTemplate()
        {
            Controls.Add(fields);
        }

        protected override PlaceHolder ControlPlaceHolder
        {
            get { return fields; }
        }

        public override string SerializeData(TreeNodeCollection data, bool ajaxCallback)
        {
            return JSON = base.SerializeData(data, ajaxCallback);
        }
    }

    /// <summary>A data-bound widget whose edited values are copied onto its data item.</summary>
    public class ItemWidget : Core.CompositeDataBoundWidgetBase
    {
        public void Update(object item, System.Collections.Specialized.IOrderedDictionary values)
        {
            UpdateDataItem(item, values);
        }
    }

    public class EditedItem
    {
        public string Name { get; set; }
        public int Count { get; set; }
        public decimal Price { get; set; }
        public bool Active { get; set; }
    }

    public class WidgetsTests
    {
        /// <summary>
        /// The values edited in a widget's template reach its data item: a cleared text, a number,
        /// a decimal and a check box; a value with no matching property is passed over.
        /// </summary>
        [Fact]
        public void EditedValuesReachTheDataItem()
        {
            var item = new EditedItem { Name = "old", Count = 1, Price = 1m, Active = false };
            var values = new System.Collections.Specialized.OrderedDictionary
            {
                { "Name", string.Empty },
                { "Count", "7" },
                { "Price", "3" },
                { "Active", true },
                { "Comment", "not a property" },
            };

            new ItemWidget().Update(item, values);

            Assert.Equal(string.Empty, item.Name);
            Assert.Equal(7, item.Count);
            Assert.Equal(3m, item.Price);
            Assert.True(item.Active);
        }

        /// <summary>
        /// A tree bound to a parent node with a child renders its template with the tree's state
        /// fields, and hands it the nodes nested as given: the child inside the parent's items.
        /// </summary>
        [Fact]
        public void TreeRendersNestedItems()
        {
            var child = new TreeNode { Id = "2", Text = "Child" };
            var parent = new TreeNode { Id = "1", Text = "Parent", Items = new TreeNodeCollection { child } };
            var template = new DataTemplate();
            var tree = new Tree { ID = "tree" };

            string html = new WidgetPage
            {
                Build = page =>
                {
                    page.Controls.Add(tree);
                    tree.Template = template;
                    tree.DataSource = new TreeNodeCollection { parent };
                    tree.DataBind();
                }
            }.Run();

            Assert.Contains("postbackJson", html);
            Assert.Matches("\"Id\":\"1\",\"Items\":\\[\\{[^{}]*\"Id\":\"2\"[^{}]*\"Text\":\"Child\"[^{}]*\\}\\][^{}]*\"Text\":\"Parent\"", template.JSON);
            Assert.Equal("Child", tree.GetNode("2").Text);
        }

        /// <summary>
        /// The grid bound to two rows renders them, inside its ZenteTo wrapper.
        /// </summary>
        [Fact]
        public void GridRendersTwoRows()
        {
            string root = Path.Combine(Path.GetTempPath(), "017-site-" + Guid.NewGuid().ToString("N"));
            try
            {
                string html = Site.Start(root).Grid(new[] { "first", "second" });

                Assert.Contains("zenteto-gridview", html);
                Assert.Matches("<tr[^>]*>\\s*<td>first</td>\\s*</tr>\\s*<tr[^>]*>\\s*<td>second</td>", html);
            }
            finally
            {
                // The site's domain stays until the process ends (Mono 6.8 may crash unloading a
                // domain whose timers still run); its folder goes.
                Directory.Delete(root, true);
            }
        }

        /// <summary>
        /// A wizard moves past a disabled step, stays on a step whose Finish handler refuses, and
        /// once the last step completes is finished on its summary.
        /// </summary>
        [Fact]
        public void WizardSkipsDisabledStepsAndFinishesOnItsSummary()
        {
            var page = new Page();
            var first = new Step { ID = "first" };
            var skipped = new Step { ID = "skipped", Disabled = true };
            var last = new Step { ID = "last" };
            var summary = new Summary { ID = "summary" };
            foreach (Control step in new Control[] { first, skipped, last, summary })
            {
                page.Controls.Add(step);
            }
            var wizard = new WizardStepManager(new IWizardStep[] { first, skipped, last }, summary);
            bool refuse = true;
            first.Finish += (sender, e) => e.Cancel = refuse;

            wizard.Advance();
            Assert.Same(first, wizard.CurrentStep);

            refuse = false;
            wizard.Advance();
            Assert.Same(last, wizard.CurrentStep);
            Assert.True(wizard.CurrentStepIsFinish);

            wizard.Complete();
            Assert.True(wizard.IsFinished);
            Assert.Same(summary, wizard.CurrentStep);
        }

        /// <summary>
        /// A step put in the place of a step with the same ID is the one found by that ID, and the
        /// step after it is the next one in the list.
        /// </summary>
        [Fact]
        public void AStepReplacedUnderTheSameIdIsFoundByIt()
        {
            var steps = new WizardStepList(new IWizardStep[] { new Step { ID = "first" }, new Step { ID = "last" } });
            var replacement = new Step { ID = "first" };

            steps[0] = replacement;

            Assert.Same(replacement, steps["first"]);
            Assert.Equal("last", steps.GetFollowingStep("first", true).ID);
        }

        /// <summary>
        /// The pager hands the page it is set to, with its own results per page, to the pageable
        /// control that listens.
        /// </summary>
        [Fact]
        public void PagerHandsTheChosenPageOn()
        {
            var pager = new Pager { ResultsPerPage = 25 };
            PageInfo changed = null;
            pager.PageChanged += info => changed = info;
            pager.SetPageInfo(new PageInfo { ResultCount = 100, PageCount = 10, ResultsPerPage = 10 });

            pager.SetPage(3);

            Assert.Equal(3, changed.CurrentPageIndex);
            Assert.Equal(25, changed.ResultsPerPage);
        }

        /// <summary>
        /// The rename processor moves an upload stored under its id to the file's name, replacing
        /// a file of that name.
        /// </summary>
        [Fact]
        public void UploadedFileIsRenamedOverAnOldOne()
        {
            string dir = Path.Combine(Path.GetTempPath(), "017-upload-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                System.IO.File.WriteAllText(Path.Combine(dir, "f00d"), "new");
                System.IO.File.WriteAllText(Path.Combine(dir, "a.txt"), "old");

                new RenameFileUploadedProcessor().ProcessFile(null, dir, "f00d", "a.txt", null);

                Assert.Equal("new", System.IO.File.ReadAllText(Path.Combine(dir, "a.txt")));
                Assert.False(System.IO.File.Exists(Path.Combine(dir, "f00d")));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}
