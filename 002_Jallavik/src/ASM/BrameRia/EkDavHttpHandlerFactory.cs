/*
 * Chooses the handler for each request. Configuration files get a forbidden handler, and WebDAV
 * methods or the imaginary DAV and work area paths go to EkDavHttpHandler. Files under the users
 * or community group asset folders are refused with an exception. Everything else is served by
 * StaticFileHandler when the parsed server version is above 6, or by the default handler
 * otherwise. The server version is parsed from SERVER_SOFTWARE and kept in a static field.
 */
namespace Jallavik.ASM.BrameRia
{
    using System;
    using System.IO;
    using System.Web;
    using System.Web.UI;
    using Jallavik.ASM.EkDavProtocol;
    using Jallavik.IISPipeline.Handlers;
    /// <summary>
    /// System.Web.IHttpHandlerFactory for The EkDavHttpHandler.
    /// </summary>
    public class EkDavHttpHandlerFactory : PageHandlerFactory
    {
        /// <summary>
        /// Cached major version of the web server; 0 means not yet determined, so GetServerVersion
        /// keeps trying until it parses a non-zero value.
        /// </summary>
        private static int ServerVersion = 0;

        /// <summary>
        /// Returne the <see cref="IHttpHandler"/> for Instance.
        /// </summary>
        /// <param name="context">instance of HttpContext</param>
        /// <param name="requestType">Get or Post type</param>
        /// <param name="url">Request URL</param>
        /// <param name="pathTranslated">Physical File Path</param>
        /// <returns>The EkDavHttpHandler</returns>
        public override IHttpHandler GetHandler(HttpContext context, string requestType, string url, string pathTranslated)
        {
            if (context != null)
            {
                // Lower-casing the physical and app-relative paths makes the extension and folder
                // checks below case-insensitive.
                string physicalpath = context.Request.PhysicalPath.ToLower();

                if (physicalpath.EndsWith(".config"))
                {
                    return new Jallavik.IISPipeline.Handlers.EkHttpForbiddenHandler();
                }

                string relpath = context.Request.AppRelativeCurrentExecutionFilePath.ToLower();
                // Any DAV verb goes to the DAV handler whatever the path; otherwise the
                // app-relative path must start or end with one of the imaginary root constants
                // prefixed by ~.
                if ((Utilities.IsDavMethod(context.Request.HttpMethod)) ||
                      relpath.StartsWith("~" + Constants.imaginaryRootWithSlashEnd) ||
                      relpath.EndsWith("~" + Constants.imaginaryRootWithSlash) ||
                      relpath.StartsWith("~" + Constants.imaginaryWorkAreaRoot) ||
                      relpath.EndsWith("~" + Constants.imaginaryWorkAreaRoot) ||
                      relpath.StartsWith("~" + Constants.imaginaryWorkAreaExpRoot) ||
                      relpath.EndsWith("~" + Constants.imaginaryWorkAreaExpRoot))
                {
                    return new EkDavHttpHandler();
                }
                else
                {

                    // Requests into these two asset folders are refused by throwing
                    // AccessViolationException instead of returning a handler.
                    if (physicalpath.IndexOf(@"\assets\users\") >= 0)
                    {
                        throw new System.AccessViolationException("You dont have access to requested resource");
                    }
                    
                    if (physicalpath.IndexOf(@"\assets\communitygroups\") >= 0)
                    {
                        throw new System.AccessViolationException("You dont have access to requested resource");
                    }
                    if (GetServerVersion(context) > 6)//It is not IIS 6
                    {
                        return new StaticFileHandler();
                    }
                    
                }
            }
            // Reached for a null context, or when the server version is 6 or lower, including a
            // version that could not be parsed and stayed 0.
            return new DefaultHttpHandler();
        }
        private static int GetServerVersion(HttpContext context)
        {
            string serverVersion=string.Empty;
            if (ServerVersion == 0)
            {
                try
                {
                    if (context != null)
                    {
                        serverVersion = context.Request.ServerVariables["SERVER_SOFTWARE"];
                    }

                    if (!string.IsNullOrEmpty(serverVersion))
                    {
                        int indexMicrosoft = serverVersion.IndexOf("/");
                        if (indexMicrosoft > -1)
                        {
                            serverVersion = serverVersion.Substring(indexMicrosoft + 1);//IIS/6.0+.. so remove Microsoft/
                        }
                        if (!string.IsNullOrEmpty(serverVersion))
                        {
                            string serverVersionStr = "";
                            // Example: Microsoft-IIS/10.0 becomes 10.0 after the slash. The regex
                            // takes 10 as leading digits and . as group 1 at index 2, so the
                            // substring is 10 and ServerVersion becomes 10. With no leading digits
                            // the substring is empty, TryParse leaves 0, and the next call tries
                            // again.
                            System.Text.RegularExpressions.Match m = System.Text.RegularExpressions.Regex.Match(serverVersion, @"(?:\d*)(\D*)\d*");
                            if (m != null && m.Groups != null && m.Groups.Count > 1)
                            {
                                serverVersionStr = serverVersion.Substring(0, m.Groups[1].Index);
                            }
                            int.TryParse(serverVersionStr, out ServerVersion);
                        }
                    }
                }
                catch
                {
                    // Any exception while reading or parsing fixes the version at 6, so later
                    // requests skip StaticFileHandler.
                    ServerVersion = 6;
                }
            }
            return ServerVersion;
        }
    }
}
