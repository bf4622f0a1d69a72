/*
 * Renders six controls' contents into strings under a bare HttpContext, with no CMS behind it, and
 * expects none of them to write an exception into the HTML. Each control gets a small subclass
 * whose Rendered method passes its RenderContents to Html.
 */
using System;
using System.IO;
using System.Web;
using System.Web.UI;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>A control that fails as it renders on a visitor's page (no CMS here).</summary>
    public class RenderErrorTests
    {
        /// <summary>
        /// Runs a render method against an HtmlTextWriter over a StringWriter and returns what it
        /// wrote. An exception that escapes the method is not caught here, so it fails the test.
        /// </summary>
        private static string Html(Action<HtmlTextWriter> renderContents)
        {
            StringWriter html = new StringWriter();
            renderContents(new HtmlTextWriter(html));
            return html.ToString();
        }

        private class SitemapOnPage : Sitemap
        {
            public string Rendered() { return Html(RenderContents); }
        }

        private class BlogCalendarOnPage : BlogCalendar
        {
            public string Rendered() { return Html(RenderContents); }
        }

        private class TagCloudOnPage : TagCloud
        {
            public string Rendered() { return Html(RenderContents); }
        }

        private class LanguageSelectOnPage : LanguageSelect
        {
            public string Rendered() { return Html(RenderContents); }
        }

        private class AssetControlOnPage : AssetControl
        {
            public string Rendered() { return Html(RenderContents); }
        }

        private class BlogArchiveOnPage : BlogArchive
        {
            public string Rendered() { return Html(RenderContents); }
        }

        [Fact]
        public void FailingControlsKeepTheExceptionOutOfThePage()
        {
            // Gives the controls a current request while they render. It is cleared in finally so
            // that it does not carry over to other tests on this thread.
            HttpContext.Current = new HttpContext(new HttpRequest("map.aspx", "http://localhost/map.aspx", string.Empty), new HttpResponse(new StringWriter()));
            try
            {
                string html = new SitemapOnPage().Rendered() + new BlogCalendarOnPage().Rendered() + new TagCloudOnPage().Rendered()
                    + new LanguageSelectOnPage().Rendered() + new AssetControlOnPage().Rendered() + new BlogArchiveOnPage().Rendered();

                // All six outputs are joined, so one match anywhere fails the whole test without
                // naming the control.
                Assert.DoesNotContain("Exception", html);
            }
            finally
            {
                HttpContext.Current = null;
            }
        }
    }
}
