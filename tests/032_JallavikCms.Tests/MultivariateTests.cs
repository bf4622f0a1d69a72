using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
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
            string dir = Path.Combine(Path.GetTempPath(), "032-site-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                File.Copy(file, Path.Combine(dir, "bin", Path.GetFileName(file)));
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "032_JallavikCms.Tests.dll.config"), Path.Combine(dir, "Web.config"));
            var host = (ExperimentHost)ApplicationHost.CreateApplicationHost(typeof(ExperimentHost), "/", dir);

            string[] visit = host.Visit();
            // Sections a (columns a0, a1) and b (b0, b1) make four combinations; only a1 with b0 is enabled.
            Assert.Equal(new[] { "combination a1b0", "dz/1/0 variation 1", "dz/2/0 variation 0", "hit 10 a1b0", "cookie 20 a1b0" }, visit);
        }
    }

    public class ExperimentHost : MarshalByRefObject
    {
        static readonly Guid[] A = { Guid.NewGuid(), Guid.NewGuid() };
        static readonly Guid[] B = { Guid.NewGuid(), Guid.NewGuid() };

        internal static string Name(Guid combination)
        {
            for (int i = 0; i < 2; i++)
                for (int j = 0; j < 2; j++)
                    if (GuidMath.Xor(A[i], B[j]) == combination)
                        return "a" + i + "b" + j;
            return combination.ToString();
        }

        public string[] Visit()
        {
            HttpContext.Current = new HttpContext(new SimpleWorkerRequest("page.aspx", "", new StringWriter()));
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

            var visit = new List<string> { "combination " + Name(new Guid(Combination.Current.CombinationGuid)) };
            visit.AddRange(Combination.Current.Variants.Select(v => v.DropZoneID + "/" + v.ColumnIndex + "/" + v.SortOrder + " variation " + v.VariationIndex));
            visit.AddRange(reports.Hits);
            HttpCookie cookie = HttpContext.Current.Response.Cookies["20"];
            visit.Add("cookie 20 " + Name(new Guid(Newtonsoft.Json.Linq.JObject.Parse(cookie.Value)["c"][0]["g"].ToString())));
            return visit.ToArray();
        }

        static PageBuilder.WidgetData Section(long columnId, Guid[] columns)
        {
            var section = new PageBuilder.WidgetData { DropID = "dz", ColumnID = columnId, Order = 0, ControlURL = "MultivariateSection.ascx" };
            section.ChildColumns.AddRange(columns.Select(g => new ColumnDataSerialize { Guid = g }));
            return section;
        }

        public override object InitializeLifetimeService() => null;
    }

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
            object result = call.MethodName == "get_IsLoggedIn" ? (object)false : throw new NotSupportedException(call.MethodName);
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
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

        public List<MultivariateReportData> FindByPageID(long pageId) => Items.Where(r => r.PageID == pageId).ToList();
        public void IncrementHits(long pageId, Guid variantGuid) => Hits.Add("hit " + pageId + " " + ExperimentHost.Name(variantGuid));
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
