namespace Jallavik.Cms.Controls
{
    using System;
    using System.Configuration;
    using System.Web;

    /// <summary>Request helpers of the controls.</summary>
    public static class Utilities
    {
        /// <summary>
        /// True for a visitor's request to a site page: not one to the work area (ek_sitePath +
        /// ek_appPath); a request from this machine counts only when allowLocal.
        /// </summary>
        public static bool IsExternalREQ(HttpRequest request, bool allowLocal)
        {
            string workArea = ConfigurationManager.AppSettings["ek_sitePath"] + ConfigurationManager.AppSettings["ek_appPath"];
            bool toWorkArea = workArea.Trim('/').Length > 0 && request.Url.AbsolutePath.StartsWith(workArea, StringComparison.OrdinalIgnoreCase);
            return !toWorkArea && (allowLocal || !request.IsLocal);
        }
    }
}
