using System;
using System.Configuration;
using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Xml.Xsl;
using Jallavik.Cms.Common;
using Jallavik.Cms.Workarea.Dms;
using Microsoft.Practices.Unity;
using Xunit;

namespace Jallavik.Cms.Workarea.Dms.Tests
{
    /// <summary>
    /// The work area's stylesheets (029's WorkArea/DmsMenu/xslt) in a site folder of the test's, served by
    /// ASP.NET in the process; the site database is on a host that does not answer.
    /// </summary>
    public class DmsMenuTests
    {
        static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));

        [Fact]
        public void EachMenuTypeLaysOutTheMenuOfADocumentThatCannotBeReadAsAnEmptyList()
        {
            string dir = Path.Combine(Path.GetTempPath(), "047-site-" + Guid.NewGuid().ToString("N"));
            string xslt = Path.Combine(dir, "WorkArea", "DmsMenu", "xslt");
            Directory.CreateDirectory(xslt);
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            foreach (string file in Directory.GetFiles(Path.Combine(Root, "029_JallavikCmsUXSiteWeb", "WorkArea", "DmsMenu", "xslt")))
                File.Copy(file, Path.Combine(xslt, Path.GetFileName(file)));
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                File.Copy(file, Path.Combine(dir, "bin", Path.GetFileName(file)));
            File.WriteAllText(Path.Combine(dir, "Web.config"),
                "<configuration><appSettings><add key=\"ek_sitePath\" value=\"/\" /><add key=\"ek_appPath\" value=\"WorkArea/\" /></appSettings>" +
                "<connectionStrings><add name=\"Jallavik.DbConnection\" connectionString=\"Data Source=nohost.invalid;Connect Timeout=1\" providerName=\"System.Data.SqlClient\" /></connectionStrings></configuration>");
            var host = (MenuHost)ApplicationHost.CreateApplicationHost(typeof(MenuHost), "/", dir);

            foreach (var menuType in new[] { jallavikDmsMenuMenuType.Workarea, jallavikDmsMenuMenuType.CommunityGroup, jallavikDmsMenuMenuType.Taxonomy })
            {
                string markup = host.Menu(menuType, 30);
                // The document cannot be read, so its menu holds an empty content item: the menu type's
                // stylesheet lays out an empty list.
                Assert.Equal("<ul class=\"dmsMenu dmsMenu" + menuType + "\" id=\"dmsMenu_\" title=\"\"></ul>", markup.Trim());
            }
        }
    }

    public class MenuHost : MarshalByRefObject
    {
        public string Menu(jallavikDmsMenuMenuType menuType, long contentId)
        {
            HttpContext.Current = new HttpContext(new SimpleWorkerRequest("default.aspx", "", new StringWriter()));
            // The request's information as the request information manager keeps it for the request
            // (no cookies, no session): the administrator's account in the work area, the site database on a host that does
            // not answer.
            var info = new EkRequestInformation { UserId = 18611864, CallerId = 18611864, ContentLanguage = 1033, SitePath = "/", ApplicationPath = "/WorkArea/" };
            info.SetConnectionStringSettings(new ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"));
            HttpContext.Current.Items["RequestInformationManager:CookieValues"] = "";
            HttpContext.Current.Items["RequestInformationManager:RequestInfoObject"] = info;
            return new DmsMenu(menuType, contentId, 18611864, 1033, 0, 1, false).GetDmsMenu(new XsltArgumentList());
        }

        public override object InitializeLifetimeService() => null;
    }
}
