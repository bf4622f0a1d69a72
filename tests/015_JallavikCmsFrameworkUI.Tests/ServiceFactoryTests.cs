/*
 * Checks that, in an application domain configured from 029's Web.config, each UI service and the
 * two controllers resolve to the expected concrete types. The test rewrites the request
 * information mapping to TestRequestInfo, writes the result to a temporary config file and creates
 * a domain on it. SiteProbe then runs in that domain and asks the factories for each entry. It
 * returns a dictionary of type names, or of exception text for any request that failed, which the
 * test compares with its expected names.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Controllers;
using Jallavik.Cms.Framework.UI.Models;
using Jallavik.Cms.Framework.UI.Settings.Registration;
using Jallavik.Cms.Interfaces.Context;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Tests
{
    public class TestRequestInfo : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            // Fixed paths, with the work area under the site path, and a connection string for the
            // UI services to read; Connect Timeout is in seconds, so any connection attempt gives
            // up after one second.
            return new EkRequestInformation
            {
                SitePath = "/site/",
                ApplicationPath = "/site/WorkArea/",
                PhysicalSitePath = Path.Combine(Path.GetTempPath(), "site"),
                ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=1"
            };
        }
    }

    public class ServiceFactoryTests
    {
        /// <summary>
        /// Namespace prefix shared by the expected service type names.
        /// </summary>
        private const string Services = "Jallavik.Cms.Framework.UI.Services.";

        /// <summary>
        /// In a domain configured from 029's Web.config (its request information provider the
        /// tests' one, as no HTTP request or SQL Server is here), ServiceFactory hands out the
        /// service of Jallavik.Cms.Framework.UI.Services that ui.unity maps each UI service to, and
        /// ControllerFactory finds the content and menu controllers through ApiServiceFactory's
        /// ServiceLocator (the ObjectFactory's container).
        /// </summary>
        [Fact]
        public void TheSiteConfigurationHandsOutEachUiServiceAndTheControllers()
        {
            string baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
            // 029's folder sits five folders above the output folder.
            string webConfig = System.IO.File.ReadAllText(Path.Combine(baseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            const string siteProvider = "mapTo=\"Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory\"";
            // Asserting first makes a changed Web.config fail here instead of leaving the site's
            // own provider mapped.
            Assert.Contains(siteProvider, webConfig);
            string configFile = Path.Combine(Path.GetTempPath(), "015-site-" + Guid.NewGuid().ToString("N") + ".config");
            // AssemblyQualifiedName carries version, culture and public key token, so the new
            // domain resolves TestRequestInfo by its full assembly identity.
            System.IO.File.WriteAllText(configFile, webConfig.Replace(siteProvider, "mapTo=\"" + typeof(TestRequestInfo).AssemblyQualifiedName + "\""));
            // The domain is not unloaded in finally; only the config file is deleted, once the
            // domain has read it.
            AppDomain site = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = baseDirectory, ConfigurationFile = configFile });
            try
            {
                // SiteProbe's constructor runs in the new domain, and the test holds a proxy to
                // it.
                var probe = (SiteProbe)site.CreateInstanceAndUnwrap(typeof(SiteProbe).Assembly.FullName, typeof(SiteProbe).FullName);
                // The dictionary is serializable, so it comes back to the test domain by value.
                Dictionary<string, string> handedOut = probe.HandOut();
                var expected = new Dictionary<string, string>
                {
                    { "ICmsContextService", Services + "CmsContextService" },
                    { "IPageBuilderContextService", Services + "PageBuilderContextService" },
                    { "IUserContextService", Services + "UserContextService" },
                    { "ILocalizationContextService", Services + "LocalizationContextService" },
                    { "ICacheService", Services + "CacheService" },
                    { "IUiConfigurationService", Services + "UiConfigurationService" },
                    { "IRegistrationService", Services + "RegistrationService" },
                    { "ILogService", Services + "LogService" },
                    { "IMessageService", Services + "MessageService" },
                    { "ITemplateService", Services + "TemplateService" },
                    { "IJavaScriptCompressor", Services + "JavaScriptCompressor" },
                    { "ICssCompressor", Services + "CssCompressor" },
                    { "IContentController", "Jallavik.Cms.Framework.UI.Controllers.ContentController" },
                    { "IMenuController", "Jallavik.Cms.Framework.UI.Controllers.MenuController" },
                    { "AllowJavaScriptRegistration", "False" },
                    { "AllowJavaScriptAggregation", "False" }
                };
                foreach (var service in expected)
                {
                    Assert.True(handedOut.ContainsKey(service.Key), service.Key + " was not handed out");
                    // On a mismatch the message is the value handed out, which for a failed
                    // request is its exception text.
                    Assert.True(service.Value == handedOut[service.Key], handedOut[service.Key]);
                }
            }
            finally
            {
                System.IO.File.Delete(configFile);
            }
        }
    }

    /// <summary>
    /// Asks the factories of the domain it runs in. The parts that the site's containers name
    /// besides those the tests reference load from their own build output, as the site's bin holds
    /// them all.
    /// </summary>
    public class SiteProbe : MarshalByRefObject
    {
        public SiteProbe()
        {
            // The same root as SiteConfig.Root: five folders above the output folder.
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
            Jallavik.Cms.Tests.BuiltParts.Find(root, "Debug");
        }

        public Dictionary<string, string> HandOut()
        {
            var found = new Dictionary<string, string>();
            // Each request is caught on its own, so one failing factory call leaves the other
            // entries intact; a failure stores the inner exception's text when there is one, and
            // otherwise the exception's own.
            Action<string, Func<object>> ask = (name, create) =>
            {
                try
                {
                    // Stores the concrete type's full name, not the interface's.
                    found[name] = create().GetType().FullName;
                }
                catch (Exception ex)
                {
                    found[name] = (ex.InnerException ?? ex).ToString();
                }
            };
            ask("ICmsContextService", () => ServiceFactory.CreateCmsContextService());
            ask("IPageBuilderContextService", () => ServiceFactory.CreatePageBuilderContextService());
            ask("IUserContextService", () => ServiceFactory.CreateUserContextService());
            ask("ILocalizationContextService", () => ServiceFactory.CreateLocalizationContextService());
            ask("ICacheService", () => ServiceFactory.CreateCacheService());
            ask("IUiConfigurationService", () => ServiceFactory.CreateUiConfigurationService());
            ask("IRegistrationService", () => ServiceFactory.CreateRegistrationService());
            ask("ILogService", () => ServiceFactory.Get<ILogService>());
            ask("IMessageService", () => ServiceFactory.Get<IMessageService>());
            ask("ITemplateService", () => ServiceFactory.Get<ITemplateService>());
            ask("IJavaScriptCompressor", () => ServiceFactory.Get<IJavaScriptCompressor>());
            ask("ICssCompressor", () => ServiceFactory.Get<ICssCompressor>());
            // The controllers are looked up with the interface's full name as the key.
            ask("IContentController", () => ControllerFactory.Get<IContentController, ContentModel>(typeof(IContentController).FullName));
            ask("IMenuController", () => ControllerFactory.Get<IMenuController, MenuModel>(typeof(IMenuController).FullName));
            // These two reads are outside ask, so an exception here leaves HandOut and reaches the
            // test; each one calls the factory again.
            found["AllowJavaScriptRegistration"] = ServiceFactory.CreateUiConfigurationService().AllowJavaScriptRegistration.ToString();
            found["AllowJavaScriptAggregation"] = ServiceFactory.CreateUiConfigurationService().AllowJavaScriptAggregation.ToString();
            return found;
        }
    }
}
