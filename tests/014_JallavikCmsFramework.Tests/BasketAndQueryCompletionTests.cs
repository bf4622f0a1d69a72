using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Framework.Commerce;
using Jallavik.Cms.Framework.Search;
using Jallavik.Cms.Search;
using Xunit;

namespace Jallavik.Cms.Framework.Tests
{
    /// <summary>
    /// The framework's basket items and query completions through the site's registrations: 029's
    /// Web.config as SiteConfig gives it, with a basket plug-in that records what the baskets do and
    /// the query completion service at a loopback server, in an application domain of its own.
    /// </summary>
    public class BasketAndQueryCompletionTests
    {
        private static readonly CompletionServer completions = new CompletionServer();
        private static BasketSite site;

        private static BasketSite TheSite
        {
            get { return site ?? (site = BasketSite.Start(completions.Endpoint)); }
        }

        [Fact]
        public void AnItemAddedThroughTheFrameworkGoesOntoItsBasket()
        {
            // The basket's plug-ins see the product go in and come back stored under item id 0: the
            // store (SQL Server) is behind the licence's eCommerce feature, which no key opens here.
            Assert.Equal(new[] { "before product 12 user 42", "after product 12 item 0", "added item 0 quantity 2" }, TheSite.AddItem(5, 12, 2));
        }

        [Fact]
        public void AnItemWithoutAProductIsNotAdded()
        {
            Assert.Equal(new[] { "added item 0 quantity 1" }, TheSite.AddItem(5, 0, 0));
        }

        [Fact]
        public void CompletionsComeFromTheSitesQueryCompletionService()
        {
            Assert.Equal(new[] { "jallavik", "jam" }, TheSite.Completions("jal", 5));
            string query = completions.Queries.Last();
            Assert.Contains("q=jal&sortorder=text&count=5&", query);
        }

        [Fact]
        public void APhraseOfTwoWordsGetsNoCompletionsAndAsksNoService()
        {
            int asked = completions.Queries.Count;
            Assert.Empty(TheSite.Completions("jal cms", 5));
            Assert.Equal(asked, completions.Queries.Count);
        }

        /// <summary>The basket plug-in of the tests: keeps the adds it is told of.</summary>
        public class RecordingBasketStrategy : BasketStrategy
        {
            public static readonly List<string> Calls = new List<string>();

            public override void OnBeforeItemAdded(BasketItemEventArgs eventArgs)
            {
                Calls.Add("before product " + eventArgs.ProductId + " user " + eventArgs.RequestInformation.UserId);
            }

            public override void OnAfterItemAdded(BasketItemEventArgs eventArgs)
            {
                Calls.Add("after product " + eventArgs.ProductId + " item " + eventArgs.BasketItemId);
            }
        }

        /// <summary>A query completion service on 127.0.0.1: answers every word with two completions.</summary>
        private sealed class CompletionServer
        {
            private readonly HttpListener listener = new HttpListener();

            public readonly List<string> Queries = new List<string>();

            public CompletionServer()
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                int port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                Endpoint = "http://127.0.0.1:" + port + "/solr";
                listener.Prefixes.Add(Endpoint + "/");
                listener.Start();
                new Thread(() =>
                {
                    while (true)
                    {
                        HttpListenerContext context = listener.GetContext();
                        Queries.Add(context.Request.Url.Query);
                        byte[] body = Encoding.UTF8.GetBytes("{\"QueryCompletionResult\":{\"QueryCompletions\":[{\"Suggestion\":\"jallavik\"},{\"Suggestion\":\"jam\"}]}}");
                        context.Response.ContentType = "application/json";
                        context.Response.OutputStream.Write(body, 0, body.Length);
                        context.Response.Close();
                    }
                }) { IsBackground = true }.Start();
            }

            public string Endpoint { get; private set; }
        }

        /// <summary>The calls the tests make in the site's domain.</summary>
        public class BasketSite : MarshalByRefObject
        {
            public static BasketSite Start(string completionEndpoint)
            {
                string webConfig = SiteConfig.WebConfig();
                foreach (string setting in new[] { "<QuerySuggestionServiceEndpoint>http://127.0.0.1:8983/solr<", "<objectStrategies>" })
                {
                    Assert.Contains(setting, webConfig);
                }
                webConfig = webConfig.Replace("<QuerySuggestionServiceEndpoint>http://127.0.0.1:8983/solr<", "<QuerySuggestionServiceEndpoint>" + completionEndpoint + "<")
                    .Replace("<objectStrategies>", "<objectStrategies><add name=\"Basket\"><strategies><add name=\"Recorder\" type=\"" + typeof(RecordingBasketStrategy).AssemblyQualifiedName + "\" /></strategies></add>");
                string configFile = Path.Combine(Path.GetTempPath(), "014-basket-" + Guid.NewGuid().ToString("N") + ".config");
                File.WriteAllText(configFile, webConfig);
                // The domain stays until the process ends, as SiteConfig.InDomain's.
                AppDomain domain = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = configFile });
                try
                {
                    var started = (BasketSite)domain.CreateInstanceAndUnwrap(typeof(BasketSite).Assembly.FullName, typeof(BasketSite).FullName);
                    started.FindBuiltParts(SiteConfig.Root, SiteConfig.Configuration);
                    return started;
                }
                finally
                {
                    File.Delete(configFile);
                }
            }

            /// <summary>
            /// Finds the parts; ObjectFactory (its container, the caches' inner container and the plug-in
            /// list) and the site's search settings read their sections before HttpRuntime is first
            /// used: under Mono that use hands ConfigurationManager over to the web configuration system.
            /// </summary>
            public void FindBuiltParts(string root, string configuration)
            {
                Jallavik.Cms.Tests.BuiltParts.Find(root, configuration);
                foreach (string section in new[] { "jallavik.framework.services/unity", "jallavik.framework.services/framework", "jallavik.cacheProvider" })
                {
                    ConfigurationManager.GetSection(section);
                }
                var container = ObjectFactory.Container;
                RuntimeHelpers.RunClassConstructor(Type.GetType("Jallavik.Cms.BusinessObjects.Caching.CacheServiceFactory, Jallavik.Cms.ObjectFactory", true).TypeHandle);
                ObjectFactory.GetStrategyList<BasketStrategy>("Basket");
                ((ISearchSettings)Activator.CreateInstance(Type.GetType("Jallavik.Cms.BusinessObjects.Search.SearchSettings, Jallavik.Cms.BusinessObjects", true))).GetItem();
            }

            /// <summary>What the basket plug-in saw of the add, then the item the manager gave back.</summary>
            public string[] AddItem(long basketId, long productId, int quantity)
            {
                RecordingBasketStrategy.Calls.Clear();
                BasketItemData item = new BasketItemManager().Add(new BasketItemData { BasketId = basketId, ProductId = productId, Quantity = quantity });
                return RecordingBasketStrategy.Calls.Concat(new[] { "added item " + item.Id + " quantity " + item.Quantity }).ToArray();
            }

            public string[] Completions(string searchText, int maxCount)
            {
                return new QueryPropositionManager().GetQueryCompletions(searchText, maxCount).QueryCompletions.Select(term => term.Completion).ToArray();
            }

            public override object InitializeLifetimeService()
            {
                return null;
            }
        }
    }
}
