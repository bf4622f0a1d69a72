using System;
using System.Collections.Generic;
using System.Reflection;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Settings.Authoring;
using Jallavik.Cms.User;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>
    /// The user groups, templates, metadata types and styles that the site's ObjectFactory (029's
    /// Web.config, in a domain of its own) hands out, and a rule of each that runs before its
    /// store, SQL Server, which is not here (the tests' request points at a closed port); a
    /// template is stored in the tests' own LoopbackSqlServer.
    /// </summary>
    public class GroupsTemplatesStylesTests
    {
        private static readonly Lazy<GroupsTemplatesStylesProbe> Site = new Lazy<GroupsTemplatesStylesProbe>(RegistrationsTests.InSite<GroupsTemplatesStylesProbe>);

        [Fact]
        public void TheSiteAsksForTheGroupsOfAUserWithThatUsersFilter()
        {
            string filter;
            Assert.Equal("Jallavik.Cms.BusinessObjects.Caching.User.UserGroupCache over Jallavik.Cms.BusinessObjects.User.UserGroupManager", Site.Value.UserGroups(42, out filter));
            Assert.Equal("UserId EqualTo 42, then SqlException", filter);
        }

        /// <summary>
        /// A template updated through the site's template manager, read back as 011's EkContent
        /// reads it: its file relative to the site path, and the name, thumbnail and master layout
        /// the caller set.
        /// </summary>
        [Fact]
        public void TheSiteKeepsATemplatesFileRelativeToTheSitePathWithItsNameThumbnailAndLayout()
        {
            string stored;
            Assert.Equal("Jallavik.Cms.BusinessObjects.Content.TemplateManager", Site.Value.Templates("/Site/templates/landing.aspx", out stored));
            Assert.Equal("templates/landing.aspx|Landing|landing.png|12|Wide", stored);
        }

        [Fact]
        public void TheSiteRefusesAMetadataTypeWithoutANameBeforeItIsStored()
        {
            string refusal;
            Assert.Equal("Jallavik.Cms.BusinessObjects.Caching.Content.MetadataTypeCache over Jallavik.Cms.BusinessObjects.Content.MetadataTypeManager", Site.Value.MetadataTypes(out refusal));
            Assert.Equal("com: meta name required", refusal);
        }

        [Fact]
        public void TheSiteRefusesAStyleWithoutANameBeforeItIsStored()
        {
            string refusal;
            Assert.Equal("Jallavik.Cms.BusinessObjects.Caching.Settings.Authoring.StyleCache over Jallavik.Cms.BusinessObjects.Settings.Authoring.StyleManager", Site.Value.Styles(out refusal));
            Assert.Equal("CmsException: Style Name Required and Max Length", refusal);
        }
    }

    public class GroupsTemplatesStylesProbe : SiteFactoryProbe
    {
        /// <summary>
        /// The caches read their business objects from a child container that is read from the
        /// configuration once per domain: it is read here, before a test touches System.Web's
        /// HttpRuntime (after that Mono's ConfigurationManager returns none of the sections), so
        /// the tests pass in any order.
        /// </summary>
        public GroupsTemplatesStylesProbe()
        {
            HandedOut(ObjectFactory.GetUserGroup(TestRequestInfo.Request()));
        }

        /// <summary>The groups of the user, asked through the site's user group object.</summary>
        public string UserGroups(long userId, out string filter)
        {
            IUserGroup groups = ObjectFactory.GetUserGroup(TestRequestInfo.Request());
            var criteria = new UserGroupCriteria();
            Exception stop = Stop(() => groups.GetListForUser(userId, criteria));
            CriteriaFilter<UserGroupProperty> userFilter = criteria.Filters.Find(f => f.Field == UserGroupProperty.UserId);
            filter = (userFilter == null ? "no user filter" : userFilter.Field + " " + userFilter.Operator + " " + userFilter.Value) + ", then " + stop.GetType().Name;
            return HandedOut(groups);
        }

        /// <summary>
        /// A stored template of the site "/site/" updated with the file name given, a name, a
        /// thumbnail and a master layout, and read back.
        /// </summary>
        public string Templates(string fileName, out string stored)
        {
            var database = new LoopbackSqlServer();
            Dictionary<string, object> row = database.Row("templates_tbl", "template_id", 5L);
            row["template_filename"] = "old.aspx";
            row["template_name"] = "Old";
            row["thumbnail"] = "old.png";
            row["layout_id"] = 3L;
            row["description"] = "Wide";
            EkRequestInformation request = TestRequestInfo.Request();
            request.SitePath = "/site/";
            request.ConnectionString = database.ConnectionString;
            ITemplateManager templates = ObjectFactory.GetTemplateManager(request);
            templates.Update(new TemplateData { Id = 5, FileName = fileName, TemplateName = "Landing", Thumbnail = "landing.png", MasterLayoutID = 12, Description = "Wide" });
            TemplateData read = new EkContent(request).GetTemplateInfoByID(5);
            stored = string.Join("|", read.FileName, read.TemplateName, read.Thumbnail, read.MasterLayoutID, read.Description);
            return HandedOut(templates);
        }

        /// <summary>The site's administrator renames a metadata type to blanks.</summary>
        public string MetadataTypes(out string refusal)
        {
            EkRequestInformation request = TestRequestInfo.Request();
            request.CallerId = 18611864;
            IMetadataTypeManager types = ObjectFactory.GetMetadataTypeManager(request);
            refusal = Stop(() => types.Update(new ContentMetaData { Id = 7, Name = "  ", Title = "name=" })).Message;
            return HandedOut(types);
        }

        public string Styles(out string refusal)
        {
            IStyleManager styles = ObjectFactory.GetStyleManager(TestRequestInfo.Request());
            Exception stop = Stop(() => styles.Add(new StyleData { Name = string.Empty, Value = "color: red" }));
            refusal = stop.GetType().Name + ": " + stop.Message;
            return HandedOut(styles);
        }

        private static Exception Stop(Action call)
        {
            try
            {
                call();
                return new Exception("no stop");
            }
            catch (Exception ex)
            {
                return ex;
            }
        }

        /// <summary>The class handed out, and the business object a cache reads through.</summary>
        private static string HandedOut(object handedOut)
        {
            PropertyInfo service = handedOut.GetType().GetProperty("Service", BindingFlags.Instance | BindingFlags.NonPublic);
            return handedOut.GetType().FullName + (service == null ? string.Empty : " over " + service.GetValue(handedOut, null).GetType().FullName);
        }
    }
}
