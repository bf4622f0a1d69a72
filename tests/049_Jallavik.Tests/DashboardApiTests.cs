/*
 * Serves the dashboard Web API in memory and checks its paging links and its topic store through
 * plain HTTP calls. DashboardApp registers the routes, runs Bootstrapper.Initialize, takes the
 * global dependency resolver, and wraps the result in an HttpServer that an HttpClient calls with
 * no socket. xUnit builds one DashboardApp for the whole test class, so state the server keeps,
 * such as the list of topics, is shared by every test. A test that adds a topic must delete it
 * again, or the count of 12 that another test expects no longer holds.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Formatting;
using System.Web.Http;
using Jallavik.Cms.UX.Dashboard;
using Jallavik.Cms.UX.Dashboard.Web;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Jallavik.Dashboard.Tests
{
    /// <summary>
    /// The dashboard's Web API configured as Global.Application_Start does it (routes, then the
    /// Unity resolver), served in memory. The routes go into a configuration of their own, since
    /// the global one routes through System.Web, which needs an ASP.NET host.
    /// </summary>
    public class DashboardApp : IDisposable
    {
        public DashboardApp()
        {
            // The Always policy puts exception details into an error response, and Get copies that
            // body into its assertion message.
            var config = new HttpConfiguration { IncludeErrorDetailPolicy = IncludeErrorDetailPolicy.Always };
            WebApiConfig.Register(config);
            // The resolver is read from the global configuration only after
            // Bootstrapper.Initialize has run; read earlier, it would be whatever the global
            // configuration held before.
            Bootstrapper.Initialize();
            config.DependencyResolver = GlobalConfiguration.Configuration.DependencyResolver;
            Server = new HttpServer(config);
            // The base address gives the relative paths in the tests a host; requests go straight
            // into the HttpServer pipeline.
            Client = new HttpClient(Server) { BaseAddress = new Uri("http://localhost/") };
        }

        public HttpServer Server { get; private set; }

        public HttpClient Client { get; private set; }

        public JToken Get(string path)
        {
            // Result blocks until the response arrives, so each test runs start to finish on one
            // thread.
            var response = Client.GetAsync(path).Result;
            var body = response.Content.ReadAsStringAsync().Result;
            // Any status other than OK fails the test, and the message shows the path, the status
            // and the body.
            Assert.True(response.StatusCode == HttpStatusCode.OK, path + ": " + response.StatusCode + " " + body);
            // Parsing to JToken lets a caller get an object, an array or a JSON null, as a read of
            // a deleted topic gives.
            return JToken.Parse(body);
        }

        public void Dispose()
        {
            Client.Dispose();
            Server.Dispose();
        }
    }

    /// <summary>
    /// One shared DashboardApp per test class means the topic list carries over from test to test.
    /// </summary>
    public class DashboardApiTests : IClassFixture<DashboardApp>
    {
        private readonly DashboardApp app;

        public DashboardApiTests(DashboardApp app)
        {
            this.app = app;
        }

        [Fact]
        public void QueryGivesTheFirstPageAndItsNextLinkTheLast()
        {
            // With no parameters the default page size is 10. Thirteen results then give two
            // pages: ten on page 1 and three on page 2.
            var page = app.Get("api/ux/dashboard/query");

            Assert.Equal(10, page["QueryResults"].Count());
            Assert.Equal(101, (int)page["QueryResults"][0]["Id"]);
            Assert.Equal(1, (int)page["PageNumber"]);
            Assert.Equal(2, (int)page["TotalPages"]);
            Assert.False((bool)page["AtLastPage"]);
            // The links are server-relative with a leading slash, and they carry the page size
            // along with the page number.
            Assert.Equal("/api/ux/dashboard/query/?query[pageNumber]=2&query[pageSize]=10", (string)page["NextPageLink"]);
            // On the first page the previous link stays on it.
            Assert.Equal("/api/ux/dashboard/query/?query[pageNumber]=1&query[pageSize]=10", (string)page["PreviousPageLink"]);
            Assert.Equal(2, page["Filters"].Count());

            // The leading slash is trimmed so the link resolves against the base address like the
            // other relative paths.
            var last = app.Get(((string)page["NextPageLink"]).TrimStart('/'));
            Assert.Equal(2, (int)last["PageNumber"]);
            Assert.Equal(3, last["QueryResults"].Count());
            Assert.True((bool)last["AtLastPage"]);
            // On the last page the next link stays on it.
            Assert.Equal((string)last["LastPageLink"], (string)last["NextPageLink"]);
        }

        [Fact]
        public void AFilterIsCarriedIntoEveryLink()
        {
            // Bracketed keys such as query[filters][0][FilterName] bind the text and a list of
            // filters into the query model.
            var page = app.Get("api/ux/dashboard/query?query[text]=news&query[filters][0][FilterName]=language&query[filters][0][FilterValue]=1033");

            foreach (var link in new[] { "PreviousPageLink", "NextPageLink", "FirstPageLink", "LastPageLink" })
            {
                // Every link puts the text first and the filters last, so the paging parameters
                // sit between them.
                Assert.StartsWith("/api/ux/dashboard/query/?query[text]=news&", (string)page[link]);
                Assert.EndsWith("&query[filters][0][FilterName]=language&query[filters][0][FilterValue]=1033", (string)page[link]);
            }
        }

        [Fact]
        public void SearchTextWithAnAmpersandIsKeptByThePagingLinks()
        {
            // EscapeDataString sends the ampersand as %26. If a link wrote it back raw, the next
            // request would cut the text at the ampersand.
            var page = app.Get("api/ux/dashboard/query?query[text]=" + Uri.EscapeDataString("news & views"));
            var next = app.Get(((string)page["NextPageLink"]).TrimStart('/'));

            // The second page is reached only through the link, so its FirstPageLink matches the
            // first page's only if the text came through whole.
            Assert.Equal((string)page["FirstPageLink"], (string)next["FirstPageLink"]);
        }

        [Fact]
        public void AFilterValueWithAnAmpersandIsKeptByThePagingLinks()
        {
            // The same round trip for a filter value that holds a backslash, spaces and an
            // ampersand.
            var page = app.Get("api/ux/dashboard/query?query[filters][0][FilterName]=taxonomy&query[filters][0][FilterValue]=" + Uri.EscapeDataString(@"\News & Events"));
            var next = app.Get(((string)page["NextPageLink"]).TrimStart('/'));

            Assert.Equal((string)page["FirstPageLink"], (string)next["FirstPageLink"]);
        }

        [Fact]
        public void TopicsCanBeAddedReadListedAndDeleted()
        {
            // A PageSize of 20 checks that the nested query is stored along with the title.
            var topic = new Topic { Title = "Drafts", Query = new Query { Text = "draft", PageSize = 20 } };
            var added = app.Client.PostAsJsonAsync("api/ux/dashboard/topics", topic).Result;
            Assert.Equal(HttpStatusCode.OK, added.StatusCode);
            // The POST answers with the new topic's Guid as its body.
            var id = added.Content.ReadAsAsync<Guid>().Result;

            var read = app.Get("api/ux/dashboard/topics/" + id);
            Assert.Equal("Drafts", (string)read["Title"]);
            Assert.Equal(20, (int)read["Query"]["PageSize"]);
            var all = app.Get("api/ux/dashboard/topics");
            // Thirteen is the twelve topics already there plus the new one, which is listed last.
            Assert.Equal(13, all.Count());
            Assert.Equal(id, (Guid)all.Last["Id"]);

            var deleted = app.Client.DeleteAsync("api/ux/dashboard/topics/" + id).Result;
            Assert.True(deleted.IsSuccessStatusCode);
            // An id that no topic has gives nothing.
            Assert.Equal(JTokenType.Null, app.Get("api/ux/dashboard/topics/" + id).Type);
            // After the delete the list is back to its twelve topics.
            Assert.Equal(12, app.Get("api/ux/dashboard/topics").Count());
        }

        [Fact]
        public void AnEmptyBodyAddsThePlaceholderTopic()
        {
            // An empty body holds no topic, and the server then stores its placeholder topic
            // instead.
            var added = app.Client.PostAsync("api/ux/dashboard/topics", new StringContent("")).Result;
            var id = added.Content.ReadAsAsync<Guid>().Result;

            var read = app.Get("api/ux/dashboard/topics/" + id);
            Assert.Equal("test-topic", (string)read["Title"]);
            Assert.Equal("test-text", (string)read["Query"]["Text"]);
            // Deleting the topic keeps the shared list at the count the other test expects.
            app.Client.DeleteAsync("api/ux/dashboard/topics/" + id).Wait();
        }
    }
}
