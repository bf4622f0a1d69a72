using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class RegistrationsTests
    {
        /// <summary>
        /// The site's ObjectFactory, configured from 029's Web.config (the application configuration
        /// of a domain of its own, as the site runs it), hands out a class of 005 from each getter
        /// whose interface a class of 005 implements, or the cache of 006 that holds one. The site fills a request's information from
        /// the HTTP request and SQL Server; neither is here, so the copy of Web.config the domain
        /// reads maps only the request information provider to the tests' one.
        /// </summary>
        [Fact]
        public void TheSiteFactoryHandsOutTheBusinessObjectsForEveryInterfaceTheyImplement()
        {
            var probe = InSite<SiteFactoryProbe>();
            string[] handedOut = probe.HandOut(out string[] problems);
            Assert.True(problems.Length == 0, string.Join(Environment.NewLine, problems));
            Assert.Contains("Jallavik.Cms.Content.IContentManager -> Jallavik.Cms.BusinessObjects.Content.Content", handedOut);
            Assert.Contains("Jallavik.Cms.Organization.IFolderManager -> Jallavik.Cms.BusinessObjects.Organization.FolderManager", handedOut);
        }

        /// <summary>
        /// A probe made in a domain of its own whose configuration is 029's Web.config, with the
        /// tests' request information provider in place of the site's.
        /// </summary>
        internal static T InSite<T>() where T : MarshalByRefObject
        {
            string baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
            string webConfig = File.ReadAllText(Path.Combine(baseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            const string siteProvider = "mapTo=\"Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory\"";
            Assert.Contains(siteProvider, webConfig);
            string configFile = Path.Combine(Path.GetTempPath(), "005-site-" + Guid.NewGuid().ToString("N") + ".config");
            File.WriteAllText(configFile, webConfig.Replace(siteProvider, "mapTo=\"" + typeof(TestRequestInfo).FullName + ", " + typeof(TestRequestInfo).Assembly.GetName().Name + "\""));
            var setup = new AppDomainSetup { ApplicationBase = baseDirectory, ConfigurationFile = configFile };
            // The domain stays until the process ends (objects the factory handed out run timers,
            // and Mono 6.8 may crash unloading a domain whose timers still run), and reads its
            // configuration file while it runs.
            AppDomain.CurrentDomain.ProcessExit += (sender, args) => File.Delete(configFile);
            AppDomain site = AppDomain.CreateDomain("site", null, setup);
            return (T)site.CreateInstanceAndUnwrap(typeof(T).Assembly.FullName, typeof(T).FullName);
        }
    }

    /// <summary>
    /// Asks the factory of the domain it runs in for each interface. The parts that the site's
    /// container names besides 005 (commerce, calendar, ...) load from their own build output, as
    /// the site's bin folder holds them all.
    /// </summary>
    public class SiteFactoryProbe : MarshalByRefObject
    {
        public SiteFactoryProbe()
        {
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
            Jallavik.Cms.Tests.BuiltParts.Find(root, "Debug");
        }

        public string[] HandOut(out string[] problems)
        {
            var found = new List<string>();
            var wrong = new List<string>();
            Type[] businessObjects = typeof(CmsBusinessObject).Assembly.GetTypes().Where(t => t.IsClass && !t.IsAbstract).ToArray();
            IEnumerable<MethodInfo> getters = typeof(ObjectFactory).GetMethods(BindingFlags.Public | BindingFlags.Static)
                .Where(m => m.Name.StartsWith("Get") && !m.IsGenericMethod && m.GetParameters().Length == 0 && m.ReturnType.IsInterface);
            foreach (MethodInfo getter in getters)
            {
                List<Type> classes = businessObjects.Where(getter.ReturnType.IsAssignableFrom).ToList();
                if (classes.Count == 0)
                {
                    continue;
                }
                string name = "ObjectFactory." + getter.Name + " (" + getter.ReturnType.FullName + ")";
                try
                {
                    object handedOut = getter.Invoke(null, null);
                    // A cached object (006) hands the calls on to the business object it holds.
                    PropertyInfo service = handedOut == null ? null : handedOut.GetType().GetProperty("Service", BindingFlags.Instance | BindingFlags.NonPublic);
                    if (service != null && !classes.Contains(handedOut.GetType()))
                    {
                        handedOut = service.GetValue(handedOut, null);
                    }
                    if (handedOut != null && classes.Contains(handedOut.GetType()))
                    {
                        found.Add(getter.ReturnType.FullName + " -> " + handedOut.GetType().FullName);
                    }
                    else
                    {
                        wrong.Add(name + " gave " + (handedOut == null ? "null" : handedOut.GetType().FullName));
                    }
                }
                catch (Exception ex)
                {
                    wrong.Add(name + ": " + (ex.InnerException ?? ex).Message);
                }
            }
            problems = wrong.ToArray();
            return found.ToArray();
        }
    }
}
