/*
 * Tests four jobs of the content family. CmsConnection renders XML through a stylesheet and
 * reports a broken stylesheet as text. EkDataSourceView hands a ContentItem's rows to data
 * binding, and CacheData counts pages. The design-time connection fails when no site path is set.
 * Each test builds its input in memory.
 */
using System.Collections;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Controls;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The content family's jobs: XSLT rendering through the connection, data binding of content rows.</summary>
    public class ContentTests
    {
        [Fact]
        public void ConnectionRendersGivenXmlThroughGivenXslt()
        {
            string xml = "<Menu><Item><ItemTitle>Home</ItemTitle><ItemLink>/</ItemLink></Item><Item><ItemTitle>News &amp; Events</ItemTitle><ItemLink>/news</ItemLink></Item></Menu>";
            string xslt = "<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\"><xsl:output method=\"html\" omit-xml-declaration=\"yes\"/>"
                + "<xsl:template match=\"/Menu\"><ul><xsl:for-each select=\"Item\"><li><a href=\"{ItemLink}\"><xsl:value-of select=\"ItemTitle\"/></a></li></xsl:for-each></ul></xsl:template></xsl:stylesheet>";

            // The & is escaped in the XML and is expected back as &amp; under the html output
            // method.
            string html = new CmsConnection().TransformXslt(xml, xslt);

            Assert.Equal("<ul><li><a href=\"/\">Home</a></li><li><a href=\"/news\">News &amp; Events</a></li></ul>", html.Trim());
        }

        [Fact]
        public void ConnectionGivesTheErrorOfABrokenXsltAsItsOutput()
        {
            // select="((" is not a valid XPath expression, so the stylesheet cannot compile. The
            // connection is expected to return the error as text instead of throwing.
            string html = new CmsConnection().TransformXslt("<a/>", "<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\"><xsl:template match=\"/\"><xsl:value-of select=\"((\"/></xsl:template></xsl:stylesheet>");

            Assert.False(string.IsNullOrEmpty(html));
            // An a element, not the "<a..." of an assembly id in the error's stack trace.
            Assert.DoesNotMatch("<a[\\s/>]", html);
        }

        [Fact]
        public void DataSourceViewHandsTheContentRowsToDataBinding()
        {
            ContentItem items = new ContentItem();
            // NewRow is cast to the typed ContentRow so its columns can be set as properties. The
            // row only counts once it is added to the table.
            ContentItem.ContentRow row = (ContentItem.ContentRow)items.Tables[0].NewRow();
            row.ID = 30;
            row.Title = "About us";
            row.QuickLink = "/about.aspx";
            items.Tables[0].Rows.Add(row);

            ArrayList selected = new ArrayList();
            // Select hands its data to the callback, and every item is copied into the list so the
            // test can require exactly one.
            new EkDataSourceView(new ObjectDataSource(), "ContentResults", items).Select(DataSourceSelectArguments.Empty, data => { foreach (object o in data) selected.Add(o); });

            DataRowView only = Assert.IsType<DataRowView>(Assert.Single(selected));
            // ID is stored as a long, so the expected value must be 30L; an int 30 would not equal
            // the boxed long.
            Assert.Equal(30L, only["ID"]);
            Assert.Equal("About us", only["Title"]);
        }

        [Fact]
        public void CachedListCountsAtLeastOnePageAndAPageForARemainder()
        {
            // 5 records on pages of 10 still make one page. 25 records make two full pages plus
            // one for the remaining 5, so 3.
            CacheData data = new CacheData { RecordsAffected = 5 };
            Assert.Equal(1, data.TotalPages(10));

            data.RecordsAffected = 25;
            Assert.Equal(3, data.TotalPages(10));
        }

        [Fact]
        public void WithoutTheSitesWebServiceTheDesignTimeConnectionThrowsWsDne()
        {
            // The controls catch WsDneException and show their placeholder (no site path: WSPath unset).
            CmsConnection.SetSitePath(string.Empty);

            // ws is read inside the lambda so the exception it throws is caught by Assert.Throws.
            Assert.Throws<WsDneException>(() => new CmsConnection().ws);
            Assert.False(CmsConnection.WSExists);
        }
    }
}
