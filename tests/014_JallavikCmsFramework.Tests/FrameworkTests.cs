/*
 * Runs framework managers against the site's configuration through the Site object, which lives in
 * the site's own domain. It also checks WCF proxies against services hosted in the test process.
 * TheSite builds the Site through SiteConfig.InDomain on first use and keeps it in a static field,
 * so the tests in this class share it. The notification test hosts the web services under a
 * temporary directory. The proxy test opens a ServiceHost on a free loopback port, and each test
 * cleans up in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Community;
using Jallavik.Cms.Framework.Content;
using Jallavik.Cms.Framework.Services.Content;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Validation;
using Jallavik.Cms.ToDo;
using Xunit;

namespace Jallavik.Cms.Framework.Tests
{
    public class FrameworkTests
    {
        private static Site site;

        /// <summary>
        /// The first access builds the Site; later accesses reuse the cached one.
        /// </summary>
        private static Site TheSite
        {
            get { return site ?? (site = SiteConfig.InDomain<Site>()); }
        }

        [Fact]
        public void AManagerReachesTheSitesBusinessObjectThroughTheFactory()
        {
            // ContentManager -> ObjectFactory.GetContent: the site's cached content object, over 005's.
            Assert.Equal("<p>The <del class=\"diffdel\">quick</del><ins class=\"diffins\">slow</ins> fox</p>",
                TheSite.HtmlDifference("<p>The quick fox</p>", "<p>The slow fox</p>"));
            // What the business object refuses reaches the caller as it was thrown (the manager logs it).
            Assert.Equal("CmsException: Title is required and has a maximum length of 200.", TheSite.AddTodoItem(new string('t', 201)));
        }

        [Fact]
        public void AnAdministratorsManagerActsAsTheAdministratorAndBackAsTheRequestsUser()
        {
            // Each entry is user id, caller id and unique id, read before Admin mode, during it
            // and after switching back. Admin mode shows 18611864 for both ids and 0 for the
            // unique id, and LoggedInUser restores 42 42 7.
            Assert.Equal(new[] { "42 42 7", "18611864 18611864 0", "42 42 7" }, TheSite.AccessModes());
        }

        [Fact]
        public void TheSitesResponseValidatorRefusesSystemFilesAndReportsAMissingTarget()
        {
            var refused = new[] { ResponseValidatorCode.ProhibitedExtension };
            var missing = new[] { ResponseValidatorCode.MatchNotFound };
            // Gives one result per target: a page passes with no codes, the config file and the
            // .sys path with a query are refused by extension, and the empty string and null both
            // give MatchNotFound.
            Assert.Equal(new[] { new ResponseValidatorCode[0], refused, refused, missing, missing },
                TheSite.ValidateTargets("/products/list.aspx?id=5", "/web.config", "/bin/x.sys?y=1", "", null));
        }

        [Fact]
        public void TheNotificationServiceAnswersThroughTheSitesNotificationObject()
        {
            // Uses a fresh directory per run, removed in the finally block even when an assertion
            // fails.
            string dir = Path.Combine(Path.GetTempPath(), "014-web-" + Guid.NewGuid().ToString("N"));
            try
            {
                WebHost web = SiteConfig.Hosted(dir);

                // The WSDL is fetched first to show that all five operations are described before
                // any is called.
                string description = web.Get("NotificationService.asmx", "WSDL");
                foreach (string operation in new[] { "Send", "ProcessActivityReply", "ProcessActivityReplyAttachment", "ProcessGroupEmail", "ProcessGroupEmailAttachment" })
                {
                    Assert.Contains("<wsdl:operation name=\"" + operation + "\"", description);
                }

                const string ns = "http://services.example/webservices/";
                string answer = web.Soap("NotificationService.asmx", ns + "ProcessGroupEmail",
                    "<ProcessGroupEmail xmlns=\"" + ns + "\"><communityGroupId>12</communityGroupId><message>See you there</message><fromEmail>ann@example.com</fromEmail></ProcessGroupEmail>");
                Assert.Contains("<ProcessGroupEmailResponse", answer);
                // The Send reply is not checked; its effect shows up in the notifications list
                // below.
                web.Soap("NotificationService.asmx", ns + "Send",
                    "<Send xmlns=\"" + ns + "\"><activity><Id>31</Id><ActivityTypeId>5</ActivityTypeId><Message>Ann joined</Message></activity></Send>");

                // Send goes through the framework's Notification manager, which acts for the request's user.
                Assert.Equal(new[] { "Group 12 'See you there' from ann@example.com", "Send activity 31 type 5 'Ann joined' for user 42" }, web.Notifications());
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void AProxyCallsItsServiceAtTheServicesPathAndHandsBackWhatTheServiceSet()
        {
            // Binding port 0 lets the system pick a free port; the listener is stopped again so
            // the ServiceHost can bind that port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            string services = "http://127.0.0.1:" + port + "/WorkArea/services/";
            var host = new ServiceHost(typeof(TemplateService), new Uri(services));
            // With security off the client needs no credentials, and the endpoint address is
            // relative to the services base that the client receives as ServicesPath.
            host.AddServiceEndpoint(typeof(ITemplateManager), new WSHttpBinding(SecurityMode.None, false), "TemplateService.svc");
            host.Open();
            try
            {
                // The client finds the service through ServicesPath and is expected to take its
                // language from ContentLanguage.
                var client = new TemplateServiceClient("token") { RequestInformation = new EkRequestInformation { ContentLanguage = 1036, ServicesPath = services } };

                var template = new TemplateData { FileName = "news.aspx" };
                Assert.Equal("news.aspx", client.Add(template).FileName);
                // The service returns a new object with id 70, and the assert expects the proxy to
                // copy that id back into the caller's template.
                Assert.Equal(70, template.Id);

                // The service takes RecordsPerPage names, so two of five come back; the total of 5
                // that the service sets is expected to reach the caller's criteria.
                var criteria = new TemplateCriteria { PagingInfo = new PagingInfo(2) };
                Assert.Equal(new[] { "a.aspx", "b.aspx" }, client.GetList(criteria).Select(t => t.FileName));
                Assert.Equal(5, criteria.PagingInfo.TotalRecords);

                // The proxy takes the request's content language for its calls.
                Assert.Equal(1036, client.LanguageId);
            }
            finally
            {
                host.Close();
            }
        }
    }

    /// <summary>The template service of another CMS server: assigns ids and pages its list.</summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class TemplateService : ITemplateManager
    {
        public EkRequestInformation RequestInformation { get; set; }

        /// <summary>
        /// Ignores the incoming id and returns a new object with id 70 and the same file name.
        /// </summary>
        public TemplateData Add(TemplateData templateData)
        {
            return new TemplateData { Id = 70, FileName = templateData.FileName };
        }

        public TemplateData Update(TemplateData templateData)
        {
            return templateData;
        }

        public void Delete(long templateDataId)
        {
        }

        public TemplateData GetItem(long templateDataId)
        {
            return null;
        }

        public List<TemplateData> GetList(TemplateCriteria templateCriteria)
        {
            // Delegates to GetListRef so both list calls share the paging logic.
            return GetListRef(ref templateCriteria);
        }

        public List<TemplateData> GetListRef(ref TemplateCriteria criteria)
        {
            // Always reports five records in total, whatever the page size, and returns the first
            // RecordsPerPage of the fixed names.
            criteria.PagingInfo.TotalRecords = 5;
            return new[] { "a.aspx", "b.aspx", "c.aspx", "d.aspx", "e.aspx" }.Take(criteria.PagingInfo.RecordsPerPage).Select(f => new TemplateData { FileName = f }).ToList();
        }
    }

    /// <summary>The calls the tests make in the site's domain.</summary>
    public class Site : MarshalByRefObject
    {
        /// <summary>
        /// Finds the parts the site's configuration names, then has ObjectFactory and the cache read
        /// their sections before HttpRuntime is first used (the site's cache provider uses it): under
        /// Mono that use hands ConfigurationManager over to the web configuration system.
        /// </summary>
        public Site(string root, string configuration)
        {
            Jallavik.Cms.Tests.BuiltParts.Find(root, configuration);
            // The sections are read only for this side effect; the returned objects are discarded.
            foreach (string section in new[] { "jallavik.framework.services/unity", "jallavik.framework.services/framework", "objectFactory", "jallavik.cacheProvider" })
            {
                ConfigurationManager.GetSection(section);
            }
            // Touching Container makes ObjectFactory build its container now, while the sections
            // still come through ConfigurationManager.
            var container = ObjectFactory.Container;
        }

        /// <summary>
        /// Returning null gives the remoting proxy no lease, so the Site is not collected between
        /// tests however long they run.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public string HtmlDifference(string oldHtml, string newHtml)
        {
            return new ContentManager().GetHtmlDifference(oldHtml, newHtml);
        }

        /// <summary>
        /// Catches any exception and returns its type name and message, so a failure crosses back
        /// from the site's domain as plain text.
        /// </summary>
        public string AddTodoItem(string title)
        {
            try
            {
                new TodoItemManager().Add(new TodoItemData { Title = title, Description = "d" });
                return "added";
            }
            catch (Exception ex)
            {
                return ex.GetType().Name + ": " + ex.Message;
            }
        }

        /// <summary>
        /// Reads the request information in the default mode, after switching ApiMode to Admin, and
        /// after switching back to LoggedInUser; the lambda reads the manager's current state on
        /// each call.
        /// </summary>
        public string[] AccessModes()
        {
            var manager = new ContentManager();
            Func<string> user = () => manager.RequestInformation.UserId + " " + manager.RequestInformation.CallerId + " " + manager.RequestInformation.UniqueId;
            var modes = new List<string> { user() };
            manager.ApiMode = ApiAccessMode.Admin;
            modes.Add(user());
            manager.ApiMode = ApiAccessMode.LoggedInUser;
            modes.Add(user());
            return modes.ToArray();
        }

        public ResponseValidatorCode[][] ValidateTargets(params string[] targets)
        {
            // The validator comes from ObjectFactory with an empty request information.
            IResponseValidator validator = ObjectFactory.GetResponseValidator(new EkRequestInformation());
            // A null target is passed on as a null AliasData rather than as an alias with a null
            // URL.
            return targets.Select(t => validator.validate(t == null ? null : new AliasData { TargetURL = t }).ToArray()).ToArray();
        }
    }
}
