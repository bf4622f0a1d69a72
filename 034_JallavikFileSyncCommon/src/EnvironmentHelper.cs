using System;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
    public static class EnvironmentHelper
    {
        /// <summary>
        /// Checks if the URL passed in is a local server call or a URL generated with the server's name
        /// </summary>
        public static bool IsLocalServerCall(string urlWithServerName)
        {
            return (!String.IsNullOrEmpty(urlWithServerName) &&
                            (urlWithServerName.ToLower().IndexOf("/" + ServiceConfiguration.GetHostName().ToLower() + "/") > -1 ||
                            urlWithServerName.ToLower().IndexOf("/" + ServiceConfiguration.GetHostName().ToLower() + ":") > -1));
        }
    }
}
