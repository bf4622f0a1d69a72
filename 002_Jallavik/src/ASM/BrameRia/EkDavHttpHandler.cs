/*
 * Serves WebDAV requests for document management. ProcessRequest checks the DocumentManagement
 * license feature, fills an EkDavRequest with user and content ids, and passes it with a new
 * EkDavResponse to EkDavCore.Run. The ids come from a URL path segment, or from the current
 * identity name when the URL has none. A matching URL also replaces the request principal with one
 * named after the resolved user. Private helpers stream a physical file with caching headers,
 * check content permission through a stored procedure, and read user, site and unique ids from the
 * ecm cookie into instance fields; the permission check reads those fields, so AuthenticateUser
 * has to run before it.
 */
namespace Jallavik.ASM.BrameRia
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Xml;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.CookieEncryption;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.UI.CommonUI;
    using System.Xml.Serialization;
    using System.Runtime.Caching;

    /// <summary>
    /// System.Web.IHttpHandler for The EkDavHttpHandler.
    /// </summary>
    public class EkDavHttpHandler : System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    {
        /// <summary>
        /// Name of the request cookie that AuthenticateUser reads; when its plain user_id key is
        /// absent, its values are decoded with SecureCookie.
        /// </summary>
        private const string cookieName = "ecm";

        /// <summary>
        /// store UniqueId
        /// </summary>
        private int uniqueId = 0;

        /// <summary>
        /// store current SiteId
        /// </summary>
        private string siteId;

        /// <summary>
        /// store current UserId
        /// </summary>
        private long userId = 0;

        /// <summary>
        /// This void takes in context of the server
        /// </summary>
        /// <param name="context">HttpContext</param>
        public void ProcessRequest(HttpContext context)
        {
            // A null context skips all work and writes nothing.
            if (context != null)
            {
                // Raises the ASP.NET script timeout to 1200 seconds so long transfers are not cut
                // off. BufferOutput false sends output to the client as it is written, rather than
                // after the handler finishes.
                HttpContext.Current.Server.ScriptTimeout = 1200;
                context.Response.BufferOutput = false;
                // Points the shared static file logger at EkDAVlog.txt in the application's
                // physical root; this is assigned again on every request.
                Jallavik.ASM.EkDavProtocol.Logger.FileLogger.LogFile = context.Request.PhysicalApplicationPath + "EkDAVlog.txt";
                EkDavCore davCore = new EkDavCore();
                EkDavRequest davRequest = new EkDavRequest();
                EkDavResponse davResponse = new EkDavResponse();
                ApplicationAPI appAPI = new ApplicationAPI();
                // WebDAV processing runs only when the DocumentManagement license feature is
                // enabled; otherwise a warning is logged and nothing is written to the response
                // here.
                if (Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(appAPI.RequestInformationRef, Jallavik.Cms.DataIO.LicenseManager.Feature.DocumentManagement))
                {
                    // User and content ids have to be on the request before Run receives it.
                    ValidateUserInfoSetName(ref davRequest, context);
                    davCore.Run(davRequest, davResponse);
                }
                else
                {
                    Jallavik.ASM.AssetConfig.Utilities.LogUtils.logWarningEvent("DMS feature is locked. Please check your license key.");
                }
            }
        }

        #region Helpers
        private static void ValidateUserInfoSetName(ref EkDavRequest request, HttpContext context)
        {
            // Matches ekdavroot_ or ekdavwroot_ followed by user id and login token, then optional
            // language, taxonomy, asset and isimage numbers (each may be negative) and an optional
            // comma-separated extension list. For example /ekdavroot_12_3_1033_-1_55/ gives UserId
            // 12, LoginId 3, ContentLanguage 1033, TaxonomyId -1 and ContentId 55. The underscore
            // after the login token is required even when no language follows.
            Regex r = new Regex(@"/ekdav(w)?root_(?<userid>\d+)_(?<logintoken>\d+)_((?<languageid>(-)?\d+))?(_(?<taxonomyid>(-)?\d+))?(_(?<assetid>(-)?\d+))?(_(?<isimage>(-)?\d+))?(_(?<overrideextension>\w+((,\w+)?)*))?/?");
            Match match = null;

            if (context != null)
            {
                match = r.Match(context.Request.Url.ToString());
            }
            // Groups that took no part in the match leave the request's existing values in place;
            // a digit run too long for long or int makes Parse throw OverflowException.
            if (match != null && match.Success)
            {
                request.UserId = long.Parse(match.Groups["userid"].ToString());
                request.LoginId = int.Parse(match.Groups["logintoken"].ToString());
                if (match.Groups["languageid"].Success)
                {
                    request.ContentLanguage = int.Parse(match.Groups["languageid"].ToString());
                }
                if (match.Groups["taxonomyid"].Success)
                {
                    request.TaxonomyId = long.Parse(match.Groups["taxonomyid"].ToString());
                }
                if (match.Groups["assetid"].Success)
                {
                    request.ContentId = long.Parse(match.Groups["assetid"].ToString());
                }
                if (match.Groups["isimage"].Success)
                {
                    request.IsImage = int.Parse(match.Groups["isimage"].ToString());
                }
                if (match.Groups["overrideextension"].Success)
                {
                    request.OverrideExtension = match.Groups["overrideextension"].ToString();
                }

                if (context != null)
                {
                    // Replaces the request principal with one named after the user resolved from
                    // the ids, with no roles; GetUserNameForInfo throws before this assignment
                    // when no name is found.
                    context.User = new System.Security.Principal.GenericPrincipal(new System.Security.Principal.GenericIdentity(GetUserNameForInfo(request.UserId, request.LoginId)), null);
                }
            }
            else if (context != null && context.User.Identity.Name != "")
            {
                long userId;
                int loginToken;

                // Without a matching URL, an already authenticated identity name is turned back
                // into user id and login token; when the name is empty as well, the request keeps
                // its default ids.
                CreateUserInfoFromName(context.User.Identity.Name, out userId, out loginToken);
                request.UserId = userId;
                request.LoginId = loginToken;
            }
        }
        /// <summary>
        /// Looks up the user name for the id and login token pair. An empty name is treated as a
        /// refused login and throws UnauthorizedAccessException, which propagates out of
        /// ProcessRequest.
        /// </summary>
        private static string GetUserNameForInfo(long userId, int loginId)
        {
            string userName;
            Jallavik.ASM.BrameRia.Security.AuthenticateHelper.GetUserName(userId, loginId, out userName);
            if (userName == "")
            {
                throw new System.UnauthorizedAccessException("User doesnt have permission");
            }
            return (userName);
        }

        /// <summary>
        /// Reverse of GetUserNameForInfo: resolves the id and login token from a user name through
        /// the same helper class.
        /// </summary>
        private static void CreateUserInfoFromName(string userName, out long userId, out int loginToken)
        {
            Jallavik.ASM.BrameRia.Security.AuthenticateHelper.GetUserInfo(userName, out userId, out loginToken);
        }

        #endregion

        /// <summary>
        /// Checks if its reusable
        /// </summary>
        /// <value><c>true</c> if this instance is reusable; otherwise, <c>false</c>.</value>
        public bool IsReusable
        {
            get
            {
                // Returning true lets ASP.NET reuse one instance across requests; ProcessRequest
                // keeps its per-request objects in locals.
                return true;
            }
        }


        /// <summary>
        /// Determines whether the specified asset ID has perms.
        /// </summary>
        /// <param name="assetID">The asset ID.</param>
        /// <returns>
        ///   <c>true</c> if the specified asset ID has perms; otherwise, <c>false</c>.
        /// </returns>
        private bool UserHasPerms(string assetID)
        {
            // Built-in, internal admin and admin users bypass the database check. userId is the
            // instance field filled by AuthenticateUser, so it is still 0 unless that method ran
            // first.
            if (userId == EkConstants.BuiltIn || userId == EkConstants.InternalAdmin || userId == EkConstants.AdminUser)
            {
                return true;
            }

            int retVal = 0;
            var dbProviderFact = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            Microsoft.Practices.EnterpriseLibrary.Data.Database db = dbProviderFact.CreateDefault();
            // Calls the CheckPermissionsForContent stored procedure on the default Enterprise
            // Library database with the asset id and user id. Its retVal output is read back after
            // execution, and any non-zero value grants access.
            var dbCmd = db.GetStoredProcCommand("CheckPermissionsForContent");


            db.AddInParameter(dbCmd, "inAssetID", DbType.String, assetID);
            db.AddInParameter(dbCmd, "inUserID", DbType.Int64, this.userId);
            db.AddOutParameter(dbCmd, "retVal", DbType.Int32, retVal);

            db.ExecuteNonQuery(dbCmd);

            retVal = (int)db.GetParameterValue(dbCmd, "retVal");
            return (retVal != 0);
        }


        /// <summary>
        /// This method will write the file
        /// </summary>
        /// <param name="filePath">string filepath</param>
        /// <param name="context">HttpContext context</param>
        private void WriteFile(string filePath, System.Web.HttpContext context)
        {
            // Sends a file from disk with a MIME type chosen by its extension, its exact length,
            // its last write time as Last-Modified, and public cacheability.
            FileInfo fileInfo = new FileInfo(filePath);
            if (context == null)
            {
                return;
            }
            // All three clears run so that no header or body queued by earlier code goes out ahead
            // of the file.
            context.Response.ClearHeaders();
            context.Response.ClearContent();
            context.Response.Clear();

            context.Response.ContentType = Jallavik.ASM.AssetConfig.ConfigManager.GetMimeTypeForExt(Jallavik.ASM.AssetConfig.ConfigManager.GetExtensionFromName(filePath));
            context.Response.AppendHeader("Content-Length", fileInfo.Length.ToString());
            context.Response.Cache.SetLastModified(fileInfo.LastWriteTime);

            context.Response.Cache.SetCacheability(System.Web.HttpCacheability.Public);
            // The true argument reads the whole file into memory before writing; Flush pushes it
            // to the client before End.
            context.Response.WriteFile(filePath, true);
            context.Response.Flush();
            try
            {
                // Response.End raises ThreadAbortException to stop the request, so that exception
                // lands in this catch and its message is logged as a warning.
                context.Response.End();
            }

            catch (Exception ex)
            {
                Jallavik.ASM.AssetConfig.Utilities.LogUtils.logWarningEvent(ex.Message);
            }
        }

       
        /// <summary>
        /// Works like the two-argument overload, plus an inline Content-Disposition header carrying
        /// the served file's name. Afterwards it deletes requestFilePath, which may differ from
        /// filePath.
        /// </summary>
        private void WriteFile(string filePath, System.Web.HttpContext context, string requestFilePath)
        {
            if (context == null)
            {
                return;
            }
            FileInfo fileInfo = new FileInfo(filePath);


            context.Response.ClearHeaders();
            context.Response.ClearContent();
            context.Response.Clear();


            context.Response.ContentType = Jallavik.ASM.AssetConfig.ConfigManager.GetMimeTypeForExt(Jallavik.ASM.AssetConfig.ConfigManager.GetExtensionFromName(filePath));
            context.Response.AppendHeader("Content-Length", fileInfo.Length.ToString());
            context.Response.AppendHeader("Content-Disposition", "inline; filename=\"" + Path.GetFileName(filePath) + @"""");
            context.Response.Cache.SetLastModified(fileInfo.LastWriteTime);
            context.Response.Cache.SetCacheability(System.Web.HttpCacheability.Public);

            context.Response.WriteFile(filePath, true);
            context.Response.Flush();
            try
            {
                try
                {
                    context.Response.End();
                }
                catch (Exception ex)
                {
                    Jallavik.ASM.AssetConfig.Utilities.LogUtils.logWarningEvent(ex.Message);
                }
            }

             finally
             {
              try
               {
                     // Placed in a finally block so the delete runs even though Response.End
                     // aborts the thread; a failed delete is only logged.
                     File.Delete(requestFilePath);
                 }
              catch (Exception ex)
              {
                  Jallavik.ASM.AssetConfig.Utilities.LogUtils.logWarningEvent(ex.Message);
                  }

              }
     
        }

        /// <summary>
        /// This method will auth the user
        /// </summary>
        private void AuthenticateUser()
        {
            // Does nothing when there is no valid context or no ecm cookie, leaving the fields
            // unchanged.
            if (EkFunctions.IsContextValid() && HttpContext.Current.Request.Cookies.Get(cookieName) != null)
            {
                HttpCookie cookie = HttpContext.Current.Request.Cookies.Get(cookieName);
                // A cookie without a readable user_id key is treated as encrypted and decoded
                // through SecureCookie before any value is read.
                if (cookie["user_id"] == null)
                {
                    cookie = SecureCookie.Decode(cookie);
                }

                // user_id, site_id and unique_id must each be present and non-zero or non-empty. A
                // missing or non-numeric id makes Parse throw, and a zero or empty value throws
                // UnauthorizedAccessException; fields read before the failing one stay set.
                userId = Int64.Parse(cookie["user_id"]);
                if (userId == 0)
                {
                    throw new UnauthorizedAccessException("You donot have access to the requested resource only users with permissions can access private resources");
                }

                siteId = cookie["site_id"];
                if (siteId == "")
                {
                    throw new UnauthorizedAccessException("You donot have access to the requested resource only users with permissions  can access private resources");
                }

                uniqueId = Int32.Parse(cookie["unique_id"]);
                if (uniqueId == 0)
                {
                    throw new UnauthorizedAccessException("You donot have access to the requested resource only users with permissions  can access private resources");
                }
            }
        }
    }
}
