/*
 * Maps site and folder paths onto the physical path of the running web application when called
 * inside an HTTP request; outside one, both methods return their input.
 */
using System;
using System.IO;
using System.Web;

namespace Jallavik.FileSync.Common
{
    public static class WebSitePathHelper
    {
        public static string FixSitePath(string localSitePath)
        {
            if(HttpContext.Current != null && string.Compare(localSitePath + "\\", HttpContext.Current.Request.PhysicalApplicationPath, true) != 0)
            {
                // For localSitePath "C:\sites\a" and physical path "D:\web\a\", the comparison
                // fails and the result is "D:\web\a", the physical path without its last
                // character.
                return HttpContext.Current.Request.PhysicalApplicationPath.Substring(0, HttpContext.Current.Request.PhysicalApplicationPath.Length - 1);
            }

            return localSitePath;
        }

        public static string FixFolderPath(string folderPath, string localSitePath)
        {
            if(Directory.Exists(folderPath))
            {
                return folderPath;
            }

            if(HttpContext.Current == null)
            {
                return folderPath;
            }

            string httpContextDir = HttpContext.Current.Request.PhysicalApplicationPath;
            Path.GetDirectoryName(httpContextDir);

            if(string.Compare(localSitePath, httpContextDir, true) == 0)
            {
                return folderPath;
            }

            // This search is case-sensitive, unlike the comparison above.
            if(folderPath.IndexOf(localSitePath) == -1)
            {
                return folderPath;
            }

            // With folderPath "C:\sites\a\docs" and the physical path above, this gives
            // "D:\web\a\docs", which is returned only if that directory exists.
            string newPath = folderPath.Replace(localSitePath + "\\", httpContextDir);
            if(Directory.Exists(newPath))
            {
                return newPath;
            }

            return folderPath;
        }
    }
}
