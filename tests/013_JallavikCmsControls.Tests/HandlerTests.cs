using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web;
using Jallavik.Cms.Tests.Site;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The site's settings without SQL Server: its variables are the defaults of a new site.</summary>
    public class InMemorySite : Jallavik.Cms.Site.EkSite, Jallavik.Cms.Settings.ISite
    {
        System.Collections.IDictionary Jallavik.Cms.Settings.ISite.GetSiteVariableDictionary()
        {
            return new System.Collections.Hashtable
            {
                { "SiteId", "1" }, { "AsynchStaging", "0" }, { "ADAuthentication", "0" }, { "ADIntegration", "0" }, { "ADAutoUserAdd", "0" },
                { "ADAutoUserAddType", Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.Author }, { "ADAutoUserToGroup", "0" },
            };
        }
    }

    /// <summary>
    /// The captcha images' and the analytics tracker's handlers, in the site as ./start.sh lays it
    /// out (HostedSite), its settings in memory.
    /// </summary>
    public class HandlerTests
    {
        private static readonly string[] SiteInMemory =
        {
            "mapTo=\"Jallavik.Cms.Site.EkSite, Jallavik.Cms.Site\"", "mapTo=\"" + typeof(InMemorySite).FullName + ", " + typeof(InMemorySite).Assembly.GetName().Name + "\"",
        };

        private const string CaptchaPage = @"<%@ Page Language=""C#"" %>
<html><head runat=""server""></head><body><form runat=""server""><CMS:Captcha ID=""captcha"" runat=""server"" /></form></body></html>";

        /// <summary>
        /// The Captcha control keeps its code in the session, its image is drawn for that session
        /// only, and its callback checks an answer against that code.
        /// </summary>
        [Fact]
        public void CaptchaImageDrawsTheSessionsCodeWhichTheControlChecks()
        {
            HostedSite site = HostedSite.Start(SiteInMemory, "captcha.aspx", CaptchaPage, "session.aspx", HostedSite.SessionPage);
            SiteResponse page = site.Request("GET", "/captcha.aspx");
            Assert.True(page.Status == 200, page.Text);
            string cookies = page.Cookies;
            string code = site.Request("GET", "/session.aspx?key=EkCaptcha", cookies).Text.Trim();
            Assert.Matches("^[1-9A-Za-z]{7}$", code);

            SiteResponse image = site.Request("GET", Regex.Match(page.Text, "src=\"(/WorkArea/captchaImage.aspx[^\"]*)\"").Groups[1].Value, cookies);
            Assert.Equal("image/png", image.Header("Content-Type"));
            using (var png = Image.FromStream(new MemoryStream(image.Body)))
            {
                Assert.Equal(new Size(200, 45), png.Size);
            }
            Assert.Equal(404, site.Request("GET", "/WorkArea/captchaImage.aspx").Status);

            string form = "__VIEWSTATE=" + page.Field("__VIEWSTATE") + "&__EVENTVALIDATION=" + page.Field("__EVENTVALIDATION") + "&__CALLBACKID=captcha&__CALLBACKPARAM=";
            Assert.EndsWith("true", site.Request("POST", "/captcha.aspx", cookies, "Content-Type: application/x-www-form-urlencoded", "", form + HttpUtility.UrlEncode("__ekActivateCaptcha=" + code)).Text);
            Assert.EndsWith("false", site.Request("POST", "/captcha.aspx", cookies, "Content-Type: application/x-www-form-urlencoded", "", form + HttpUtility.UrlEncode("__ekActivateCaptcha=" + code + "x")).Text);
        }

        /// <summary>
        /// The ZenteTo widget's image keeps a new code of the asked length and kind in the session,
        /// under the widget's key, for the widget's check.
        /// </summary>
        [Fact]
        public void ZenteToCaptchaImageKeepsItsCodeUnderTheWidgetsKey()
        {
            HostedSite site = HostedSite.Start(SiteInMemory, "session.aspx", HostedSite.SessionPage);

            SiteResponse image = site.Request("GET", "/WorkArea/FrameworkUI/handlers/Jallavik/Controls/ZenteTo/CaptchaImage.ashx?key=signup&length=4&type=Numeric&fore=%23000080");
            Assert.Equal("image/png", image.Header("Content-Type"));
            using (var png = Image.FromStream(new MemoryStream(image.Body)))
            {
                Assert.Equal(new Size(200, 50), png.Size);
            }
            Assert.Matches("^[0-9]{4}$", site.Request("GET", "/session.aspx?key=ZenteToCaptcha_signup", image.Cookies).Text.Trim());
            Assert.Equal(400, site.Request("GET", "/WorkArea/FrameworkUI/handlers/Jallavik/Controls/ZenteTo/CaptchaImage.ashx").Status);
        }

        /// <summary>
        /// The tracker's post of a visit reaches AnalyticsAPI.TrackVisit, which gives the visitor its
        /// analytics cookie (the licence, read with the site's settings, keeps the visit from the
        /// database); another command is refused.
        /// </summary>
        [Fact]
        public void TrackerPostsTheVisitToAnalytics()
        {
            // None runs here: the site's database is given up on after a second.
            HostedSite site = HostedSite.Start(SiteInMemory.Concat(new[] { "Data Source=localhost;", "Data Source=localhost;Connect Timeout=1;" }).ToArray());
            const string Tracker = "/WorkArea/Analytics/tracking/cmsAnalyticsTracker.ashx";

            SiteResponse visit = site.Request("POST", Tracker, "Content-Type: application/x-www-form-urlencoded", "",
                "command=TrackVisit&url=" + HttpUtility.UrlEncode("http://127.0.0.1/news.aspx?id=30") + "&referrer=" + HttpUtility.UrlEncode("http://example.org/links") + "&contentIds=30,31");
            Assert.Equal(200, visit.Status);
            Assert.Contains(visit.Headers, header => header.StartsWith("Set-Cookie: EkAnalytics="));

            Assert.Equal(400, site.Request("POST", Tracker, "Content-Type: application/x-www-form-urlencoded", "", "command=Unknown&contentIds=30").Status);
        }
    }
}
