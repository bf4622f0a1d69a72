/*
 * Reads two version strings from the Jallavik.DbSync.Core.dll in a given folder: the product
 * version from the file's version resource, and the build version from a custom assembly attribute
 * found through reflection. Both out values start empty. They stay empty when the file is missing
 * or when any step throws, since every exception is swallowed.
 */
namespace Jallavik.FileSync.Common
{
    using System.Diagnostics;
    using System.IO;
    using System.Reflection;

   
    public static class JallavikVersionHelper
    {
 
        public static void GetProductAndBuildVersion(string folderName, out string productVersion, out string buildVersion)
        {
            productVersion = "";
            buildVersion = "";
            if (File.Exists(folderName + @"\Jallavik.DbSync.Core.dll"))
            {
                try
                {
                    FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(folderName + @"\Jallavik.DbSync.Core.dll");

                    if (versionInfo != null)
                    {
                        productVersion = versionInfo.ProductVersion;
                    }

                    // The assembly has to be loaded into the current process to read its
                    // attributes. The attribute is matched by its full type name rather than by
                    // type, so no compile-time reference to that assembly is needed.
                    Assembly assem = Assembly.LoadFrom(folderName + @"\Jallavik.DbSync.Core.dll");
                    if (assem != null)
                    {
                        object[] attribs = assem.GetCustomAttributes(false);
                        if (attribs != null)
                        {
                            for (int x = 0; x < attribs.Length; x++)
                            {
                                if (attribs[x].GetType().FullName == "Jallavik.DbSync.Core.ProductVersionAttribute")
                                {
                                    object o = attribs[x].GetType().GetProperty("ProductVersion").GetValue(attribs[x], null);
                                    // buildVersion is only taken when the file version info was
                                    // obtained as well.
                                    if (versionInfo == null)
                                    {
                                        break;
                                    }
                                    buildVersion = o.ToString();
                                    break;
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
        }
  }
}
