using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Jallavik.Cms.Tests
{
    /// <summary>
    /// The one loader of the tests' site domains (linked into each test project that has one): the
    /// parts and stand-ins that Web.config names load from where the build put them, as the
    /// site's bin holds them all.
    /// </summary>
    public static class BuiltParts
    {
        /// <summary>Resolves, in the domain it is called in, each part of the build under root.</summary>
        public static void Find(string root, string configuration)
        {
            string[] built = Directory.GetDirectories(root).Select(part => Path.Combine(part, "src", "bin", configuration, "net48"))
                .Concat(Directory.GetDirectories(Path.Combine(root, "stubs")).Select(stub => Path.Combine(stub, "bin", configuration, "net48")))
                .Where(Directory.Exists).ToArray();
            // Each is loaded from a copy of its own: under Mono a file that another domain of the
            // process loaded keeps the references it resolved there. One resolve at a time: two
            // threads resolving the same part would write and delete the same copy.
            string copies = Path.Combine(Path.GetTempPath(), "parts-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(copies);
            AppDomain.CurrentDomain.AssemblyResolve += (sender, args) =>
            {
                string file = new AssemblyName(args.Name).Name + ".dll";
                string found = built.Select(folder => Path.Combine(folder, file)).FirstOrDefault(File.Exists);
                if (found == null)
                {
                    return null;
                }
                lock (built)
                {
                    File.Copy(found, Path.Combine(copies, file), true);
                    Assembly part = Assembly.LoadFrom(Path.Combine(copies, file));
                    File.Delete(Path.Combine(copies, file));
                    return part;
                }
            };
        }
    }
}
