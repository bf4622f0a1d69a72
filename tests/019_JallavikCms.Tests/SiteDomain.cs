using System;
using System.IO;
using System.Web.Hosting;

namespace Jallavik.Cms.Tests
{
    /// <summary>
    /// The site as start.sh lays it out (a folder with a copy of 029's Web.config beside a bin/ of the
    /// built parts), hosted by ASP.NET in this process, with only the registrations named (a class
    /// of the site that reaches SQL Server, which is not here) mapped to the tests' classes. Shared
    /// by the tests of 007, 013 and 019.
    /// </summary>
    public static class SiteDomain
    {
        /// <summary>The probe T made in the site's application domain; replaced: pairs of the site's class and the tests' (both "Type, Assembly").</summary>
        public static T Start<T>(params string[] replaced) where T : SiteProbe
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
            string webConfig = File.ReadAllText(Path.Combine(root, "029_JallavikCmsUXSiteWeb/Web.config"));
            for (int i = 0; i < replaced.Length; i += 2)
            {
                string mapTo = "mapTo=\"" + replaced[i] + "\"";
                if (!webConfig.Contains(mapTo))
                {
                    throw new InvalidOperationException("Web.config maps nothing to " + replaced[i]);
                }
                webConfig = webConfig.Replace(mapTo, "mapTo=\"" + replaced[i + 1] + "\"");
            }
            string dir = Path.Combine(Path.GetTempPath(), "site-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            File.WriteAllText(Path.Combine(dir, "Web.config"), webConfig);
            foreach (string file in Directory.GetFiles(bin, "*.dll"))
            {
                File.Copy(file, Path.Combine(dir, "bin", Path.GetFileName(file)));
            }
            // The site's domain stays until the process ends (Mono 6.8 may crash unloading a domain
            // whose timers still run).
            AppDomain.CurrentDomain.ProcessExit += (sender, args) => Directory.Delete(dir, true);
            var probe = (T)ApplicationHost.CreateApplicationHost(typeof(T), "/", dir);
            probe.FindBuiltParts(root, Path.GetFileName(Path.GetDirectoryName(bin.TrimEnd('/', '\\'))));
            return probe;
        }
    }

    /// <summary>The tests' calls in the site's application domain (a hosted site's, or a plain domain's on the site's configuration).</summary>
    public abstract class SiteProbe : MarshalByRefObject
    {
        /// <summary>The parts and stand-ins that Web.config names load from where the build put them, as the site's bin holds them all.</summary>
        public void FindBuiltParts(string root, string configuration)
        {
            BuiltParts.Find(root, configuration);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
