/*
 * Turns a settings file into a Base64 string for the service management calls.
 */
using System;
using System.IO;
using System.Linq;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    internal static class Utility
    {
        /// <summary>
        /// Gets the settings file content. Encode with base64
        /// </summary>
        public static string GetSettings(string settingsFile)
        {
            string settingsInfo = null;

            try
            {
                // Relative paths resolve against the current directory; lines are joined with no
                // separator, so lines "<a>" and "<b>" become "<a><b>" before encoding.
                settingsInfo = string.Join(String.Empty, File.ReadAllLines(Path.GetFullPath(settingsFile)));
            }
            catch (Exception)
            {

                throw;
            }

            return ServiceManagementHelper.EncodeToBase64String(settingsInfo);
        }
    }
}
