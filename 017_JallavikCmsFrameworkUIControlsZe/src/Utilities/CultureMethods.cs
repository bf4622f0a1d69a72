/*
 * Assembles a script package for client-side globalization. The globalization plugin is added in
 * every case. When the requested culture differs from the thread's current culture, one culture
 * script is also chosen by probing files on disk, from the most to the least specific culture
 * name.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Web;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities
{
    internal class CultureMethods
    {
        /// <summary>
        /// Builds a package with the globalization plugin and, for a culture other than the current one, its culture script.
        /// </summary>
        public static Package RegisterCulture(CultureInfo cultureInfo)
        {
            Package package = new Package();
            package.Components.Add(Packages.jQuery.Plugins.Globalization);

            // When the requested culture is the current one, no culture script is added.
            if (!cultureInfo.Equals(Thread.CurrentThread.CurrentCulture))
            {
                string pathFormat = ServiceFactory.CreateCmsContextService().UIPath + "/js/jQuery/Plugins/globinfo/jallavik.glob.{0}.js";

                // Probing order for fr-CA: jallavik.glob.fr-CA.js, then jallavik.glob.fr.js, then
                // jallavik.glob.en-US.js; the first file that exists on disk wins.
                List<string> cultureNames = new List<string>();
                cultureNames.Add(cultureInfo.Name);
                cultureNames.Add(cultureInfo.TwoLetterISOLanguageName);
                cultureNames.Add("en-US");

                string scriptPath = String.Empty;
                foreach (string cultureName in cultureNames)
                {
                    if (System.IO.File.Exists(HttpContext.Current.Server.MapPath(String.Format(pathFormat, cultureName))))
                    {
                        scriptPath = String.Format(pathFormat, cultureName);
                        break;
                    }
                }

                // If none of the three files exists, the package carries only the plugin.
                if (!String.IsNullOrEmpty(scriptPath))
                {
                    Jallavik.Cms.Framework.UI.JavaScript script = JavaScriptResolver.Create(scriptPath);
                    package.Components.Add(script);
                }
            }

            return package;
        }
    }
}
