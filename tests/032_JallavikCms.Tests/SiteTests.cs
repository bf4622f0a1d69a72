using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Web;
using System.Web.Hosting;
using System.Web.SessionState;
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.User;
using Jallavik.Cms.Widget.Multivariate;
using Microsoft.Practices.Unity;
using Xunit;

namespace Jallavik.Cms.Widget.Tests
{
    /// <summary>
    /// A visitor's request of an experiment page, in a site of the test's served by ASP.NET in the process:
    /// the page's experiment and its reports (SQL Server in the site) are the test's.
    /// </summary>
    public class MultivariateTests
    {
        [Fact]
        public void VisitorGetsTheOneEnabledCombinationAndItsHitIsCounted()
        {
            // Each test gets its own site folder, and so its own application domain with its own
            // container registrations.
            string dir = Site.Create();
            // The returned SiteHost is a proxy: calls on it run inside the hosted site's domain.
            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", dir);

            string[] visit = host.Visit();
            // Sections a (columns a0, a1) and b (b0, b1) make four combinations; only a1 with b0 is enabled.
            Assert.Equal(new[] { "combination a1b0", "dz/1/0 variation 1", "dz/2/0 variation 0", "hit 10 a1b0", "cookie 20 a1b0" }, visit);
        }

        [Fact]
        public void NewCombinationOfAPageReplacesTheOneInItsCookie()
        {
            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", Site.Create());
            // The cookie read back holds the second combination, so setting a page's combination
            // again replaces the first.
            Assert.Equal("second", host.SetCombinationTwice());
        }
    }

    /// <summary>
    /// A widget of a page-builder page in the site's widget host (029's WidgetHost.ascx), in a site of the
    /// test's served by ASP.NET in the process: the widget type (SQL Server in the site) is the test's.
    /// </summary>
    public class WidgetHostPageTests
    {
        [Fact]
        public void SiteWidgetHostShowsTheWidgetWithItsStoredSettings()
        {
            string dir = Site.Create();
            // The news widget's markup is written into the site so that ControlURL "News.ascx"
            // resolves; it inherits the test's NewsWidget type from bin.
            Directory.CreateDirectory(Path.Combine(dir, "Widgets"));
            File.WriteAllText(Path.Combine(dir, "Widgets", "News.ascx"),
                "<%@ Control Language=\"C#\" Inherits=\"Jallavik.Cms.Widget.Tests.NewsWidget\" %><h2><%= Heading %></h2><p><%= Count %> <%= Colour %></p>");
            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", dir);
            // Per-widget stored settings: Heading and Count. The type-level Colour setting is
            // serialized separately below.
            List<dataStore> stored = new List<dataStore>
            {
                new dataStore { Property = "Heading", Type = typeof(string), Value = "Sport" },
                new dataStore { Property = "Count", Type = typeof(int), Value = 3 }
            };
            string typeSettings = Serialization.PBXmlSerializer.SerializeObject<List<GlobalWidgetPropertySettings>>(new List<GlobalWidgetPropertySettings>
            {
                new GlobalWidgetPropertySettings { PropertyName = "Colour", Type = typeof(string), value = "green" }
            });
            // The output shows the stored values and the type's value together, so both sources of
            // settings reach the widget.
            Assert.Equal("<div class=\"widget\"><h2>Sport</h2><p>3 green</p></div>", host.HostWidget(dataStore.Serialize(stored), typeSettings).Trim());
        }
    }

    /// <summary>
    /// The drop zone of a page-builder page being edited (a site of the test's served by ASP.NET in the
    /// process, with a session): what becomes of a removed column's widgets.
    /// </summary>
    public class DropZoneTests
    {
        [Fact]
        public void RemovedColumnsWidgetsMoveToTheNextColumnOrTheLastOnesToItsLeftAndTheLastColumnStays()
        {
            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", Site.Create());
            Assert.Equal(new[]
            {
                // Column 1 goes: its widgets follow column 2's.
                "columns 2 3; 2: A@1 B@2 C@0 3: D@0; session page 10 dirty",
                // Column 3, the last, goes: its widget follows column 2's.
                "columns 2; 2: A@1 B@2 C@0 D@3; session page 10 dirty",
                // The last column stays, without width.
                "columns 2 (0 percent); 2: A@1 B@2 C@0 D@3; session page 10 dirty"
            }, host.RemoveColumns(1, 3, 2));
        }
    }

    /// <summary>A site folder of the test's: the site's widget host (029's folder), the test's parts in bin/.</summary>
    public static class Site
    {
        public static string Create()
        {
            // Goes five directories up from the test output folder to reach the root holding the
            // 029 site project.
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
            // A GUID in the folder name keeps every call's site separate.
            string dir = Path.Combine(Path.GetTempPath(), "032-site-" + Guid.NewGuid().ToString("N"));
            string controls = Path.Combine(dir, "Workarea", "PageBuilder", "PageControls");
            Directory.CreateDirectory(controls);
            File.Copy(Path.Combine(root, "029_JallavikCmsUXSiteWeb", "Workarea", "PageBuilder", "PageControls", "WidgetHost.ascx"), Path.Combine(controls, "WidgetHost.ascx"));
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                File.Copy(file, Path.Combine(dir, "bin", Path.GetFileName(file)));
            // The test assembly's config becomes the site's Web.config.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "032_JallavikCms.Tests.dll.config"), Path.Combine(dir, "Web.config"));
            return dir;
        }
    }

    /// <summary>
    /// Derives from MarshalByRefObject so ApplicationHost can create it in the site's domain and
    /// the test can call it across the domain boundary.
    /// </summary>
    public class SiteHost : MarshalByRefObject
    {
        /// <summary>The page's widget in drop zone dz, column 1, order 0, with the settings given, in the site's widget host.</summary>
        public string HostWidget(string settings, string typeSettings)
        {
            // A worker request for page.aspx whose output goes to a throwaway writer;
            // HttpContext.Current is set so code reading it finds a context.
            HttpContext.Current = new HttpContext(new SimpleWorkerRequest("page.aspx", "", new StringWriter()));
            var container = ObjectFactory.Container.UnityContainer;
            container.RegisterInstance<IUser>((IUser)new Visitor().GetTransparentProxy());
            container.RegisterInstance<IWidgetTypeModel>((IWidgetTypeModel)new WidgetTypes(typeSettings).GetTransparentProxy());
            var page = new ExperimentPage();
            // Places the widget in zone dz, column 1, order 0, which is where the host loaded
            // below, with ColumnID 1, looks for it.
            page.Pagedata = new PageData { pageID = 10, Widgets = new List<PageBuilder.WidgetData> { new PageBuilder.WidgetData { ID = 7, DropID = "dz", ColumnID = 1, Order = 0, ControlURL = "News.ascx", Settings = settings } } };
            var zone = new DropZone { ID = "dz" };
            page.Controls.Add(zone);
            var host = (PageBuilder.WidgetHost)page.LoadControl("~/Workarea/PageBuilder/PageControls/WidgetHost.ascx");
            host.ColumnID = 1;
            zone.Controls.Add(host);
            // GetMethod without binding flags finds only public methods. The handler is invoked
            // directly because the page is never executed, so no Load event fires.
            host.GetType().GetMethod("WidgetHost_Load").Invoke(host, null);
            var output = new StringWriter();
            host.RenderControl(new HtmlTextWriter(output));
            return output.ToString();
        }

        /// <summary>
        /// The two sections' column GUIDs. A combination's GUID is the XOR of one column from A and
        /// one from B.
        /// </summary>
        static readonly Guid[] A = { Guid.NewGuid(), Guid.NewGuid() };
        static readonly Guid[] B = { Guid.NewGuid(), Guid.NewGuid() };

        /// <summary>
        /// Reverses the XOR by trying all four pairs: Xor(A[1], B[0]) gives "a1b0". Any other GUID
        /// is returned as its plain text.
        /// </summary>
        internal static string Name(Guid combination)
        {
            for (int i = 0; i < 2; i++)
                for (int j = 0; j < 2; j++)
                    if (GuidMath.Xor(A[i], B[j]) == combination)
                        return "a" + i + "b" + j;
            return combination.ToString();
        }

        /// <summary>
        /// Zone dz with columns 1 (widgets A, B), 2 (C) and 3 (D), from which the columns given are removed
        /// one after another; after each, the zone's columns and their widgets.
        /// </summary>
        public string[] RemoveColumns(params long[] columns)
        {
            HttpContext.Current = new HttpContext(new SimpleWorkerRequest("page.aspx", "", new StringWriter()));
            // The drop zone keeps the page's data in session, so an in-process session (timeout
            // 20) is attached to the context.
            SessionStateUtility.AddHttpSessionStateToContext(HttpContext.Current, new HttpSessionStateContainer("s", new SessionStateItemCollection(),
                new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
            ObjectFactory.Container.UnityContainer.RegisterInstance<IUser>((IUser)new Visitor().GetTransparentProxy());
            var page = new ExperimentPage();
            Func<string, long, long, PageBuilder.WidgetData> widget = (name, column, order) =>
                new PageBuilder.WidgetData { DropID = "dz", ColumnID = column, Order = order, ControlURL = name + ".ascx" };
            // Three columns with widths of 30, 40 and 30 percent; column 1 holds A at order 0 and
            // B at order 1.
            page.Pagedata = new PageData
            {
                pageID = 10,
                Zones = new List<DropZoneData> { new DropZoneData { DropZoneID = "dz", Columns = new List<ColumnDataSerialize> {
                    new ColumnDataSerialize(1, 30, Units.percent), new ColumnDataSerialize(2, 40, Units.percent), new ColumnDataSerialize(3, 30, Units.percent) } } },
                Widgets = new List<PageBuilder.WidgetData> { widget("A", 1, 0), widget("B", 1, 1), widget("C", 2, 0), widget("D", 3, 0) }
            };
            var zone = new DropZone { ID = "dz" };
            page.Controls.Add(zone);
            var after = new List<string>();
            foreach (long column in columns)
            {
                // Only ColumnID of the drop info is filled in; each removal sees the zone as the
                // earlier removals left it.
                zone.RemoveColumn(new DropInfo { ColumnID = column });
                var session = HttpContext.Current.Session;
                // Writes, per step, the column IDs (a zero width is marked with its unit) and each
                // column's widgets as name@order. It then reads back the page stored in session
                // under the widget-bag key for page 10, and its dirty flag.
                after.Add("columns " + string.Join(" ", zone.ZoneData.Columns.Select(c => c.columnID + (c.width == 0 ? " (0 " + c.unit + ")" : ""))) + "; " +
                    string.Join(" ", zone.ZoneData.Columns.Select(c => c.columnID + ": " + string.Join(" ", page.Pagedata.Widgets.Where(w => w.ColumnID == c.columnID)
                        .Select(w => w.ControlURL.Replace(".ascx", "") + "@" + w.Order)))) +
                    "; session page " + ((PageData)session[EkFunctions.EkSessionWidgetBag + 10]).pageID + ((bool)session[EkFunctions.EkSessionWidgetDirty + 10] ? " dirty" : ""));
            }
            return after.ToArray();
        }

        /// <summary>Page 10's combination set for target page 20, then set anew from the cookie; the combination read back.</summary>
        public string SetCombinationTwice()
        {
            HttpContext.Current = new HttpContext(new SimpleWorkerRequest("page.aspx", "", new StringWriter()));
            foreach (string guid in new[] { "first", "second" })
            {
                // The combination is written to response cookie "20", named after the target page.
                MultivariateCookieHandler.SetPageCombination(20, new Combination { ExperimentPageID = 10, CombinationGuid = guid });
                // The response cookie is copied into the request, so the next call and the final
                // read see it as already sent by the browser.
                HttpContext.Current.Request.Cookies.Set(HttpContext.Current.Response.Cookies["20"]);
            }
            return MultivariateCookieHandler.GetPageCombination(10, 20).CombinationGuid;
        }

        public string[] Visit()
        {
            HttpContext.Current = new HttpContext(new SimpleWorkerRequest("page.aspx", "", new StringWriter()));
            // Four reports, one for each combination of page 10; only i=1, j=0 (a1b0) is enabled,
            // so it is the one that can be picked.
            var reports = new Reports();
            for (int i = 0; i < 2; i++)
                for (int j = 0; j < 2; j++)
                    reports.Items.Add(new MultivariateReportData { PageID = 10, CombinationGuid = GuidMath.Xor(A[i], B[j]), Disabled = !(i == 1 && j == 0) });
            var container = ObjectFactory.Container.UnityContainer;
            container.RegisterInstance<IUser>((IUser)new Visitor().GetTransparentProxy());
            container.RegisterInstance<IMultivariateReportModel>(reports);
            container.RegisterInstance<IMultivariateExperimentModel>(new Experiments());

            var page = new ExperimentPage();
            page.Pagedata = new PageData { pageID = 10, Widgets = new List<PageBuilder.WidgetData> { Section(1, A), Section(2, B) } };
            // The page runs as the request's handler; its experiment widget loads the experiment.
            HttpContext.Current.Server.Execute(page, new StringWriter(), false);

            // Combination.Current holds what the controller chose during the execute above.
            var visit = new List<string> { "combination " + Name(new Guid(Combination.Current.CombinationGuid)) };
            visit.AddRange(Combination.Current.Variants.Select(v => v.DropZoneID + "/" + v.ColumnIndex + "/" + v.SortOrder + " variation " + v.VariationIndex));
            visit.AddRange(reports.Hits);
            HttpCookie cookie = HttpContext.Current.Response.Cookies["20"];
            // The cookie value is JSON; the "g" of the first entry in "c" is read as the
            // combination GUID.
            visit.Add("cookie 20 " + Name(new Guid(Newtonsoft.Json.Linq.JObject.Parse(cookie.Value)["c"][0]["g"].ToString())));
            return visit.ToArray();
        }

        /// <summary>
        /// A multivariate section widget in zone dz at order 0, with one child column per given
        /// GUID.
        /// </summary>
        static PageBuilder.WidgetData Section(long columnId, Guid[] columns)
        {
            var section = new PageBuilder.WidgetData { DropID = "dz", ColumnID = columnId, Order = 0, ControlURL = "MultivariateSection.ascx" };
            section.ChildColumns.AddRange(columns.Select(g => new ColumnDataSerialize { Guid = g }));
            return section;
        }

        /// <summary>
        /// A null lifetime service gives the remote object no lease, so it stays reachable across
        /// the whole test.
        /// </summary>
        public override object InitializeLifetimeService() => null;
    }

    /// <summary>
    /// Only ColumnID is set by RemoveColumns; the other members just satisfy the interface.
    /// </summary>
    public class DropInfo : IWidgetDropInfo
    {
        public long widgetTypeID { get; set; }
        public string dropZoneID { get; set; }
        public Guid columnGuid { get; set; }
        public long ColumnID { get; set; }
        public long OrderID { get; set; }
        public int Width { get; set; }
        public string Unit { get; set; }
        public string CssClass { get; set; }
        public string CssFramework { get; set; }
    }

    /// <summary>
    /// Adds the experiment view on init so it loads with the page. Error and Notify ignore
    /// messages, so they do not interrupt the run.
    /// </summary>
    public class ExperimentPage : PageBuilder.PageBuilder
    {
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            Controls.Add(new ExperimentView());
        }

        public override void Error(string message) { }

        public override void Notify(string message) { }
    }

    /// <summary>
    /// Runs the experiment controller on load for fixed page 10. The Reports setter discards what
    /// it is given, and Preview does nothing.
    /// </summary>
    public class ExperimentView : UserControl, IMultivariateExperimentView
    {
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            new MultivariateExperimentController(this).Load();
        }

        public bool Active { get; set; }
        public string ErrorText { get; set; }
        public long PageID => 10;
        public long TargetPageID { get; set; }
        public int MaxConversions { get; set; }
        public List<MultivariateReportData> Reports { set { } }
        public Jallavik.Cms.Widget.WidgetData WidgetData => null;
        public void Preview(Guid combinationGuid, List<Guid> variantGuids) { }
    }

    /// <summary>An anonymous visitor (the site's user object works over SQL Server).</summary>
    public class Visitor : RealProxy
    {
        public Visitor() : base(typeof(IUser)) { }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            // Only the IsLoggedIn getter is answered, with false; any other call made through the
            // proxy throws, naming the member.
            object result = call.MethodName == "get_IsLoggedIn" ? (object)false : throw new NotSupportedException(call.MethodName);
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }

    /// <summary>Widget type 7, the news widget, with the settings of its type given (SQL Server in the site).</summary>
    public class WidgetTypes : RealProxy
    {
        private readonly string settings;

        public WidgetTypes(string settings) : base(typeof(IWidgetTypeModel)) { this.settings = settings; }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            object[] args = call.Args;
            // Answers only FindByID for id 7; every other call throws.
            if (call.MethodName != "FindByID" || (long)args[0] != 7)
                throw new NotSupportedException(call.MethodName);
            // args[1] is the out parameter: the ReturnMessage passes it back to the caller
            // together with the true result.
            args[1] = new WidgetTypeData { ID = 7, ControlURL = "News.ascx", Settings = settings };
            return new ReturnMessage(true, args, args.Length, call.LogicalCallContext, call);
        }
    }

    /// <summary>Page 10's experiment, shown in place of page 20.</summary>
    public class Experiments : IMultivariateExperimentModel
    {
        public List<MultivariateExperimentData> FindByExperimentPageID(long experimentPageID) =>
            new List<MultivariateExperimentData> { new MultivariateExperimentData { ExperimentPageID = experimentPageID, TargetPageID = 20, MaxConversions = 100 } };
        public MultivariateExperimentData Create(long experimentPageID, long targetPageID, int maxConversions) => throw new NotSupportedException();
        public void Update(long experimentPageID, long targetPageID, int maxConversions) => throw new NotSupportedException();
        public MultivariateExperimentData Find(long id) => throw new NotSupportedException();
        public MultivariateExperimentData Find(long experimentPageID, long targetPageID) => throw new NotSupportedException();
        public List<MultivariateExperimentData> FindByTargetPageID(long targetPageID) => throw new NotSupportedException();
        public void Remove(long id) => throw new NotSupportedException();
        public void Remove(long experimentPageID, long targetPageID) => throw new NotSupportedException();
        public void RemoveByTargetPageID(long targetPageID) => throw new NotSupportedException();
        public void RemoveByExperimentPageID(long experimentPageID) => throw new NotSupportedException();
    }

    /// <summary>The page's combination reports; keeps the hits counted.</summary>
    public class Reports : IMultivariateReportModel
    {
        public readonly List<MultivariateReportData> Items = new List<MultivariateReportData>();
        public readonly List<string> Hits = new List<string>();

        /// <summary>
        /// Returns the Items added for the page; the controller picks enabled combinations from
        /// these.
        /// </summary>
        public List<MultivariateReportData> FindByPageID(long pageId) => Items.Where(r => r.PageID == pageId).ToList();
        /// <summary>
        /// Each hit is recorded as text, with the combination GUID named through SiteHost.Name.
        /// </summary>
        public void IncrementHits(long pageId, Guid variantGuid) => Hits.Add("hit " + pageId + " " + SiteHost.Name(variantGuid));
        public bool IsMultivariateAdmin() => false;
        public MultivariateReportData Create(long pageId, Guid variantGuid, int hits, int conversions) => throw new NotSupportedException();
        public MultivariateReportData Update(long id, long pageId, Guid variantGuid, int hits, int conversions, bool disabled) => throw new NotSupportedException();
        public MultivariateReportData FindByID(long id) => throw new NotSupportedException();
        public MultivariateReportData FindByCombinationGuid(Guid combinationGuid) => throw new NotSupportedException();
        public List<MultivariateReportData> FindAll() => throw new NotSupportedException();
        public void IncrementConversions(long pageId, Guid variantGuid) => throw new NotSupportedException();
        public void AddHits(long pageId, Guid variantGuid, int hits, int conversions) => throw new NotSupportedException();
        public void Remove(long id) => throw new NotSupportedException();
        public void RemoveByPageID(long pageID) => throw new NotSupportedException();
    }
}
