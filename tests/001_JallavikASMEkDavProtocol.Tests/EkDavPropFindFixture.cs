/*
 * Checks PROPFIND answers as XML and how PROPPATCH feeds them. A Depth 0 request without a body
 * lists all properties of one file. A Depth 1 request lists a folder and its direct children, each
 * with the properties it was asked for, and separates found and missing properties into propstat
 * groups with 200 and 404 statuses. A missing path answers 404. XPath queries use the "d" and "z"
 * prefixes that DavAnswer.Ns maps.
 */
using System.Xml;
using Xunit;

namespace Jallavik.ASM.EkDavProtocol.Tests
{
    public class EkDavPropFindFixture
    {
        private readonly MemoryDav dav = new MemoryDav();

        public EkDavPropFindFixture()
        {
            dav.Folder("/docs/");
            dav.File("/docs/a.txt", "hello");
            dav.Folder("/docs/sub/");
        }

        [Fact]
        public void Depth0WithoutBodyGivesAllPropertiesOfTheItem()
        {
            // With no body and Depth 0 the server is expected to answer with all properties of the
            // item alone, so the multistatus holds exactly one response.
            DavAnswer answer = dav.Send("PROPFIND", "/docs/a.txt", null, "Depth", "0");

            Assert.Equal(207, answer.StatusCode);
            XmlDocument xml = answer.Xml;
            XmlNamespaceManager ns = answer.Ns(xml);
            Assert.Single(xml.SelectNodes("/d:multistatus/d:response", ns));
            // The href is the full request URL, including the test host and the "/site"
            // application path.
            Assert.Equal("http://dav.test/site/docs/a.txt", xml.SelectSingleNode("//d:href", ns).InnerText);
            Assert.Equal("5", xml.SelectSingleNode("//d:getcontentlength", ns).InnerText);
            Assert.Equal("text/plain", xml.SelectSingleNode("//d:getcontenttype", ns).InnerText);
            Assert.Equal("Thu, 05 Mar 2020 14:07:09 GMT", xml.SelectSingleNode("//d:getlastmodified", ns).InnerText);
            // A resource has an empty resourcetype; only a folder carries a collection element
            // there.
            Assert.Empty(xml.SelectSingleNode("//d:resourcetype", ns).ChildNodes);
        }

        [Fact]
        public void Depth1ListsTheChildrenWithAPropertySetByPropPatch()
        {
            // PROPPATCH stores a property in the urn:test namespace on a.txt, and the multistatus
            // reports it with a 200 status.
            DavAnswer patch = dav.Send("PROPPATCH", "/docs/a.txt",
                "<D:propertyupdate xmlns:D='DAV:' xmlns:Z='urn:test'><D:set><D:prop><Z:color>blue</Z:color></D:prop></D:set></D:propertyupdate>");
            Assert.Equal(207, patch.StatusCode);
            Assert.Contains("HTTP/1.1 200 OK", patch.Body);

            DavAnswer answer = dav.Send("PROPFIND", "/docs/",
                "<D:propfind xmlns:D='DAV:' xmlns:Z='urn:test'><D:prop><D:displayname/><D:resourcetype/><Z:color/></D:prop></D:propfind>",
                "Depth", "1");

            Assert.Equal(207, answer.StatusCode);
            XmlDocument xml = answer.Xml;
            XmlNamespaceManager ns = answer.Ns(xml);
            // There are three responses: /docs/ itself, a.txt and sub. /docs/sub/ holds nothing,
            // so Depth 1 goes no further.
            Assert.Equal(3, xml.SelectNodes("/d:multistatus/d:response", ns).Count);
            // The requested folder's own response comes first.
            Assert.NotNull(xml.SelectSingleNode("/d:multistatus/d:response[1][d:href='http://dav.test/site/docs/']", ns));

            XmlNode file = xml.SelectSingleNode("//d:response[d:href='http://dav.test/site/docs/a.txt']", ns);
            Assert.Equal("a.txt", file.SelectSingleNode("d:propstat[1]/d:prop/d:displayname", ns).InnerText);
            // The property set by PROPPATCH is found on a.txt, so it is listed under the 200
            // propstat.
            Assert.Equal("blue", file.SelectSingleNode("d:propstat[d:status='HTTP/1.1 200 OK']/d:prop/z:color", ns).InnerText);

            XmlNode folder = xml.SelectSingleNode("//d:response[d:href='http://dav.test/site/docs/sub/']", ns);
            Assert.NotNull(folder.SelectSingleNode("d:propstat[1]/d:prop/d:resourcetype/d:collection", ns));
            // The property was set only on a.txt, so for sub it is listed under a 404 propstat,
            // while displayname and resourcetype are still found.
            Assert.NotNull(folder.SelectSingleNode("d:propstat[d:status='HTTP/1.1 404 Not Found']/d:prop/z:color", ns));
        }

        [Fact]
        public void AMissingItemIsNotFound()
        {
            // /nothing/ is not in the tree, so GetFolderPathItem returns null and the answer is
            // 404.
            Assert.Equal(404, dav.Send("PROPFIND", "/nothing/", null, "Depth", "0").StatusCode);
        }
    }
}
