using System;
using System.Configuration;
using System.IO;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>
    /// A control's analytics reference in the site: 029's Web.config, with the request information
    /// (the HTTP request and SQL Server) mapped to the tests', in an application domain of its own.
    /// </summary>
    public class AnalyticsReferenceTests
    {
        private static SiteDomain site;

        private static SiteDomain Site
        {
            get { return site ?? (site = SiteDomain.Start()); }
        }

        [Fact]
        public void AControlsReportGoesToTheSitesAnalyticsProvider()
        {
            string[] report = Site.Locations(null);

            // The section's default provider, Google Analytics, took the report (it groups the visits
            // by country) and stopped at its service: the site sets no account for it.
            Assert.Equal("country", report[0]);
            Assert.Contains("GoogleAnalyticsProviderv3.GetLocations", report[1]);
        }

        [Fact]
        public void AReportOfAMisspelledProviderIsRefused()
        {
            string[] report = Site.Locations("Gogle");

            Assert.Equal(string.Empty, report[0]);
            Assert.StartsWith("ArgumentException: No analytics provider 'Gogle'", report[1]);
        }

        /// <summary>The request of the tests: user 42, English content.</summary>
        public class RequestInfo : IRequestInfoProvider
        {
            public EkRequestInformation GetRequestInformation()
            {
                return new EkRequestInformation { UserId = 42, CallerId = 42, ContentLanguage = 1033, SitePath = "/" };
            }
        }

        /// <summary>A control that shows its analytics reference's report of visitors by country.</summary>
        public class LocationsControl : EkWebControl
        {
            public void Locations(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
            {
                if (provider == null)
                {
                    AnalyticsRef.GetLocations(startDate, endDate, criteria);
                }
                else
                {
                    AnalyticsRef.GetLocations(provider, startDate, endDate, criteria);
                }
            }
        }

        /// <summary>The site's domain: finds the parts Web.config names where the build put them.</summary>
        public class SiteDomain : Jallavik.Cms.Tests.SiteProbe
        {
            public static SiteDomain Start()
            {
                string bin = AppDomain.CurrentDomain.BaseDirectory;
                string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
                string mapTo = "mapTo=\"Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory\"";
                string webConfig = File.ReadAllText(Path.Combine(root, "029_JallavikCmsUXSiteWeb/Web.config"));
                Assert.Contains(mapTo, webConfig);
                string configFile = Path.Combine(Path.GetTempPath(), "013-analytics-" + Guid.NewGuid().ToString("N") + ".config");
                File.WriteAllText(configFile, webConfig.Replace(mapTo, "mapTo=\"" + typeof(RequestInfo).AssemblyQualifiedName + "\""));
                // The domain stays until the process ends (Mono 6.8 may crash unloading a domain whose timers run).
                AppDomain domain = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = bin, ConfigurationFile = configFile });
                try
                {
                    var started = (SiteDomain)domain.CreateInstanceAndUnwrap(typeof(SiteDomain).Assembly.FullName, typeof(SiteDomain).FullName);
                    started.FindBuiltParts(root, Path.GetFileName(Path.GetDirectoryName(bin.TrimEnd('/', '\\'))));
                    started.ReadSections();
                    return started;
                }
                finally
                {
                    File.Delete(configFile);
                }
            }

            /// <summary>The sections the reports read.</summary>
            public void ReadSections()
            {
                // ObjectFactory reads its sections before HttpRuntime is first used (under Mono that
                // use hands ConfigurationManager over to the web configuration system).
                foreach (string section in new[] { "jallavik.framework.services/unity", "jallavik.framework.services/framework", "objectFactory", "jallavik.cacheProvider", "AnalyticsDataProvider" })
                {
                    ConfigurationManager.GetSection(section);
                }
                var container = ObjectFactory.Container;
            }

            /// <summary>The dimensions the report asked for, and how it ended (with its stack).</summary>
            public string[] Locations(string provider)
            {
                var criteria = new AnalyticsCriteria();
                try
                {
                    new LocationsControl().Locations(provider, new DateTime(2024, 3, 1), new DateTime(2024, 3, 31), criteria);
                    return new[] { string.Join(",", criteria.Dimensions.Select(d => d.Name)), "answered" };
                }
                catch (Exception ex)
                {
                    return new[] { string.Join(",", criteria.Dimensions.Select(d => d.Name)), ex.GetType().Name + ": " + ex.Message + "\n" + ex.StackTrace };
                }
            }
        }
    }
}
