/*
 * Tests the Solr admin connector against one loopback server that lives for the whole test run.
 * Each test first sets the server's Respond. It then calls GetObject or UploadObject through the
 * connector. Finally it checks both the entity the connector returned and what the server
 * received: the method, the path with its query, the content type and the body. CrawlRequest,
 * CrawlResponse and ClusterState are the plain entities that travel as JSON in these calls.
 */
using System;
using Jallavik.Cms.Search.Contracts.Solr;
using Jallavik.Cms.Search.Solr.Proxies;
using Jallavik.Tests;
using Xunit;

namespace Jallavik.Cms.Search.Solr.Proxies.Tests
{
    public class CrawlRequest
    {
        public string CoreName { get; set; }
        public int CrawlType { get; set; }
    }

    public class CrawlResponse
    {
        public string Status { get; set; }
    }

    public class ClusterState
    {
        public string[] Cores { get; set; }
    }

    /// <summary>
    /// The connector is a process-wide singleton bound to the first request's endpoint, so every
    /// test here talks to the one loopback server below (the tests of a class run one at a time).
    /// </summary>
    public class SolrAdminConnectorTests
    {
        /// <summary>
        /// Static, so every test and the connector's first-bound endpoint point at the same server.
        /// </summary>
        private static readonly LoopbackServer Server = new LoopbackServer();

        private static SolrAdminConnector Connector
        {
            get
            {
                // A new request object is passed on every access. Its endpoint is always the same
                // Url.
                return SolrAdminConnector.Instance(new SolrAdminConnectorRequest
                {
                    Endpoint = Server.Url,
                    User = "admin",
                    Password = "secret",
                    Domain = "CORP"
                });
            }
        }

        [Fact]
        public void GetObject_ReadsTheServersJsonIntoTheEntity()
        {
            Server.Respond = r => Tuple.Create(200, "{\"Cores\":[\"main\",\"staging\"]}");

            // Per the assertions below, the route resolves under the server's root as
            // /solr/status, and the query appended here reaches the server unchanged.
            var state = Connector.GetObject<ClusterState>(SolrAdminConnector.GetStateActionRoute + "?core=main");

            Assert.Equal(new[] { "main", "staging" }, state.Cores);
            Assert.Equal("GET", Server.Last.Method);
            Assert.Equal("/solr/status?core=main", Server.Last.PathAndQuery);
        }

        [Fact]
        public void GetObject_GivesDefaultForAFailedStatusOrAnUnreadableBody()
        {
            // A 500 status is expected to give null, even when the body would parse.
            Server.Respond = r => Tuple.Create(500, "{\"Cores\":[\"main\"]}");
            Assert.Null(Connector.GetObject<ClusterState>(SolrAdminConnector.GetStateActionRoute));

            // A 200 status with truncated JSON is expected to give null too, instead of throwing.
            Server.Respond = r => Tuple.Create(200, "{\"Cores\":");
            Assert.Null(Connector.GetObject<ClusterState>(SolrAdminConnector.GetStateActionRoute));
        }

        [Fact]
        public void UploadObject_PostsTheItemAsJsonWhenNoVerbIsGiven()
        {
            // Respond is replaced per test, because the server is shared.
            Server.Respond = r => Tuple.Create(200, "{\"Status\":\"started\"}");

            // The crawler passes only the item and the route.
            var response = Connector.UploadObject<CrawlRequest, CrawlResponse>(
                new CrawlRequest { CoreName = "main", CrawlType = 2 }, SolrAdminConnector.FullCrawlActionRoute);

            Assert.Equal("started", response.Status);
            Assert.Equal("POST", Server.Last.Method);
            Assert.Equal("/solr/admin/StartFullCrawl", Server.Last.PathAndQuery);
            Assert.StartsWith("application/json", Server.Last.ContentType);
            // The body must match exactly: properties in declaration order, no whitespace, and
            // CrawlType as a number.
            Assert.Equal("{\"CoreName\":\"main\",\"CrawlType\":2}", Server.Last.Body);
        }
    }
}
