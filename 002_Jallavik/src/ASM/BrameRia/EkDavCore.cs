/*
 * Resolves WebDAV request paths to CMS folders, content items or pending lock records, and builds
 * the authentication data those lookups need. GetFolderPathItem identifies the caller from the
 * current HTTP user name or from a user id and login token. It then turns the path into backslash
 * form, strips the imaginary root prefixes and splits off a file name when a dot is present. Next
 * it queries stored procedures through the Enterprise Library default database, falling back to a
 * direct query on dav_locknull when a file name matches no content. The row it finds is wrapped in
 * a resource, folder or lock-null object. Both GetAuthInfo overloads set SiteId from the
 * application path and login id when an HTTP context is valid.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Security.Principal;
using System.Web;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Settings;
using Jallavik.ASM.EkDavProtocol;
using Jallavik.ASM.EkDavProtocol.Server;
using System.Configuration;
using Jallavik.ASM.EkDavProtocol.Logger;

using ContentData = Jallavik.Cms.ContentData;
using PermissionData = Jallavik.Cms.PermissionData;
using StringBuilder = System.Text.StringBuilder;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Data.Common;

namespace Jallavik.ASM.BrameRia
{
    public class EkDavCore : EkBaseDavCore
    {
        /// <summary>
        /// Read once per instance; only the lock-null fallback uses it, while every other query
        /// goes through the default Enterprise Library database.
        /// </summary>
        private string connStr = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
        
        /// <summary>
        /// Retrieves the user ID and login token for a user for dav services based on the user name
        /// </summary>
        /// <param name="userName">Name of the user.</param>
        /// <returns>The authentication data, empty if the user is unknown.</returns>
        public static AuthenicateUserData GetAuthInfo(string userName)
        {
            AuthenicateUserData userData = new AuthenicateUserData();
            // An empty name skips the lookup and returns an empty AuthenicateUserData; an unknown
            // user also returns an empty object rather than null.
            if (userName != "")
            {
                UserAPI userAPI = new UserAPI();
                SiteAPI siteapi = new SiteAPI();
                var user = userAPI.GetUserByUsername(userName);
                if (user == null)
                {
                    return userData;
                }
                userData.UserName = user.Username;
                // int.Parse throws FormatException or OverflowException when LoginIdentification
                // is not a whole number within int range.
                userData.UniqueId = int.Parse(user.LoginIdentification);
                siteapi.RequestInformationRef.CookieSite = null;
                if (EkFunctions.IsContextValid())
                {
                    // An application path of '/cms/' with login id 42 gives '/cms/,42'; the root
                    // path '/' gives '/,42'.
                    siteapi.RequestInformationRef.CookieSite = HttpContext.Current.Request.ApplicationPath.TrimEnd('/') + "/," + userData.UniqueId;
                }
                userData.SiteId = siteapi.RequestInformationRef.CookieSite;
                userData.UserId = user.Id;
            }
            return userData;
        }

        public override IEkFolderPathItem GetFolderPathItem(string path, long userId, int loginToken, int languageId, long taxonomyId, long contentId)
        {
            bool workArea = false;
            // The flag is set only for paths that begin with the work-area root. It is passed to
            // each stored procedure as inWorkarea 1 or 0 and to the returned object.
            if (path.IndexOf(Constants.imaginaryWorkAreaRoot) == 0)
            {
                workArea = true;
            }
            FolderItem item = null;
            CultureInfo cultureInfo = new CultureInfo("en-US", false);
            Calendar myCal = cultureInfo.Calendar;
            // Root paths return a synthetic folder with id '0' and a fixed timestamp, without
            // authenticating or touching the database.
            if (path == "\\" || path == "" || path == "/")
            {
                return new EkDavFolder("0", "Root", path, new DateTime(1979, 7, 28, 22, 35, 5, 15, myCal), new DateTime(1979, 7, 28, 22, 35, 5, 15, myCal), userId, loginToken, languageId, taxonomyId, contentId, workArea);
            }
            string fileName = "";
            AuthenicateUserData userData = null;
            // A user id of -1 falls back to the HTTP identity only when a context exists;
            // otherwise the token overload runs and throws UnauthorizedAccessException for a token
            // of zero or less.
            if (userId == -1 && EkFunctions.IsContextValid())
            {
                userData = GetAuthInfo(HttpContext.Current.User.Identity.Name);
            }
            else
            {
                userData = GetAuthInfo(userId, loginToken, languageId);    
            }
            
            if (userData == null)
            {
                return null;
            }

            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database db = factory.CreateDefault();

            bool isHyperlink = false;
            // This first query only decides isHyperlink, which becomes true when the procedure
            // returns any folder row; its errors are logged and swallowed, which leaves the flag
            // false.
            if (path != null)
            {
                try
                {
                    DbCommand cmd = db.GetStoredProcCommand(Utilities.SPGetFolderNamesForPath);
                    // Drops everything up to and including the first slash at or after index 2, so
                    // '/work/area/Docs/Sub' becomes 'area\Docs\Sub\'; with no such slash IndexOf
                    // gives -1 and the whole path is kept.
                    string sPath = path.Substring(path.IndexOf("/", 2) + 1);
                    sPath += "/";
                    sPath = sPath.Replace("/", "\\").Replace("\\\\", "\\");
                    db.AddInParameter(cmd, "inFolderPath", DbType.String, Utilities.DmsNormalizeData(sPath));
                    db.AddInParameter(cmd, "inUserId", DbType.Int64, userData.UserId);
                    db.AddInParameter(cmd, "inLoginToken", DbType.Int32, userData.UniqueId);
                    if (workArea)
                    {
                        db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 1);
                    }
                    else
                    {
                        db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 0);
                    }
                    using (IDataReader dr = db.ExecuteReader(cmd))
                    {
                        if (dr.Read())
                        {
                            isHyperlink = true;
                        }
                        dr.Close();
                    }
                }
                catch (Exception ex)
                {
                    FileLogger.WriteMessage(ex.Message + " EkFolderPathItem is a folder  ");
                }

            }
            if (path.IndexOf(Constants.imaginaryWorkAreaRoot) == 0)
            {
                // For work-area paths, the trailing slash makes GetFileName return empty later, so
                // a dotted folder name is looked up as a folder instead of being split off as a
                // file.
                if (path.IndexOf(".") <= 0 || isHyperlink == true)
                {
                    path = path + "/";
                }
                // Keeps everything from the first slash at or after the end of the prefix, then
                // turns slashes into backslashes and collapses doubled ones.
                path = path.Substring(path.IndexOf("/", Constants.imaginaryWorkAreaRoot.Length)).Replace("/", "\\").Replace("\\\\", "\\");
            }
            // This is a separate if, not an else, so a path already rewritten by the work-area
            // branch still runs through this chain and is normalised again by the final else
            // unless a prefix matches.
            if (path.IndexOf(Constants.imaginaryWorkAreaExpRoot) == 0)
            {
                if (path.IndexOf(".") <= 0 || isHyperlink == true)
                {
                    path = path + "/";
                }
                path = path.Substring(path.IndexOf("/", Constants.imaginaryWorkAreaExpRoot.Length)).Replace("/", "\\").Replace("\\\\", "\\");
            }
            else if (path.IndexOf(Constants.imaginaryRootWithSlash) == 0)
            {
                path = path.Substring(Constants.imaginaryRootWithSlash.Length).Replace("/", "\\").Replace("\\\\", "\\");
            }
            else if (path.IndexOf(Constants.imaginaryRootWithSlashEnd) == 0)
            {
                path = path.Substring(Constants.imaginaryRootWithSlashEnd.Length).Replace("/", "\\").Replace("\\\\", "\\");
            }
            else
            {
                // Replace makes a single pass, so four backslashes in a row become two, not one.
                path = path.Replace("/", "\\").Replace("\\\\", "\\");
            }

            if (path != "\\" && path != "")
            {
                path = path.Replace("/", "\\").Replace("\\\\", "\\");
                // A dot past the first character marks the last segment as a file name:
                // 'Docs\report.pdf' splits into 'report.pdf' and 'Docs'.
                if (path.IndexOf(".") > 0)
                {
                    fileName = System.IO.Path.GetFileName(path);
                    path = System.IO.Path.GetDirectoryName(path);
                }
            }
            // A path that reduces to the root with no file name loads folder id 0 from the folder
            // procedure.
            if ((path == "\\" || path == "") && fileName == "")
            {
                DbCommand cmd = db.GetStoredProcCommand(Utilities.SPGetFolders);
                db.AddInParameter(cmd, "inFolderId", DbType.Int64, 0);
                db.AddInParameter(cmd, "inUserId", DbType.Int64, userData.UserId);
                db.AddInParameter(cmd, "inLoginToken", DbType.Int32, userData.UniqueId);
                if (workArea)
                {
                    db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 1);
                }
                else
                {
                    db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 0);
                }
                using (IDataReader dr = db.ExecuteReader(cmd))
                {
                    if (dr.Read())
                    {
                        item = Utilities.CopyFolderDataFromReader(dr);
                    }
                    dr.Close();
                }
            }
            else
            {
                if (fileName == "")
                {
                    // Text after the _ektid_ marker is read as the folder id, so '\Docs_ektid_57'
                    // queries folder 57; Convert.ToInt64 throws FormatException if anything other
                    // than digits follows the marker.
                    if (path.IndexOf("_ektid_") >= 0)
                    {
                        path = path.TrimEnd('\\');
                        string folderId = path.Substring(path.IndexOf("_ektid_") + "_ektid_".Length);
                        DbCommand cmd = db.GetStoredProcCommand(Utilities.SPGetFolders);
                        db.AddInParameter(cmd, "inFolderId", DbType.Int64, Convert.ToInt64(folderId));
                        db.AddInParameter(cmd, "inUserId", DbType.Int64, userData.UserId);
                        db.AddInParameter(cmd, "inLoginToken", DbType.Int32, userData.UniqueId);
                        if (workArea)
                        {
                            db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 1);
                        }
                        else
                        {
                            db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 0);
                        }
                        using (IDataReader dr = db.ExecuteReader(cmd))
                        {
                            if (dr.Read())
                            {
                                item = Utilities.CopyFolderDataFromReader(dr);
                            }
                            dr.Close();
                        }
                    }
                    else
                    {
                        // Without a marker the folder is looked up by its normalised path with the
                        // trailing backslash removed.
                        DbCommand cmd = db.GetStoredProcCommand(Utilities.SPGetFolderNamesForPath);
                        db.AddInParameter(cmd, "inFolderPath", DbType.String, Utilities.NormalizeData(path.TrimEnd('\\')));
                        db.AddInParameter(cmd, "inUserId", DbType.Int64, userData.UserId);
                        db.AddInParameter(cmd, "inLoginToken", DbType.Int32, userData.UniqueId);
                        if (workArea)
                        {
                            db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 1);
                        }
                        else
                        {
                            db.AddInParameter(cmd, "inWorkarea", DbType.Int32, 0);
                        }
                        using (IDataReader dr = db.ExecuteReader(cmd))
                        {
                            if (dr.Read())
                            {
                                item = Utilities.CopyFolderDataFromReader(dr);
                            }
                            dr.Close();
                        }
                    }
                }
                else if (fileName.IndexOf('.') > 0) 
                {
                    // -1 is passed when the path carries no _ektid_ marker; otherwise the id after
                    // the marker is sent along with the path.
                    long folderId = -1;
                    if (path.IndexOf("_ektid_") >= 0)
                    {
                        path = path.TrimEnd('\\');
                        string sfolderId = path.Substring(path.IndexOf("_ektid_") + "_ektid_".Length);
                        folderId = System.Convert.ToInt64(sfolderId);
                    }
                    DbCommand cmd = db.GetStoredProcCommand(Utilities.SPGetContentForFolderPath);
                    db.AddInParameter(cmd, "inFolderPath", DbType.String, Utilities.NormalizeData(path.TrimEnd('\\')));
                    db.AddInParameter(cmd, "inUserId", DbType.Int64, userData.UserId);
                    db.AddInParameter(cmd, "inLoginToken", DbType.Int32, userData.UniqueId);
                    db.AddInParameter(cmd, "inContentTitle", DbType.String, Utilities.DmsNormalizeData(fileName));
                    db.AddInParameter(cmd, "inLanguageId", DbType.Int32, languageId);
                    db.AddInParameter(cmd, "inTaxonomyId", DbType.Int64, taxonomyId);
                    db.AddInParameter(cmd, "inFolderId", DbType.Int64, folderId);
                    using (IDataReader dr = db.ExecuteReader(cmd))
                    {
                        if (dr.Read())
                        {
                            item = Utilities.CopyContentDataFromReader(dr, fileName);
                            dr.Close();
                        }
                        else
                        {
                            // The lock-null lookup matches lock_name against the file name only,
                            // and the folder path plays no part; unlike the first query, its
                            // errors are logged and then rethrown.
                            using (SqlConnection conn = new SqlConnection(connStr))
                            {
                                conn.Open();
                                try
                                {
                                    SqlCommand c = conn.CreateCommand();
                                    c.CommandText = "SELECT id,lock_name,date_created,date_modified FROM dav_locknull WHERE lock_name = @Name";
                                    c.Parameters.Add("@Name", SqlDbType.NVarChar).Value = fileName;
                                    SqlDataReader r = c.ExecuteReader();
                                    if (r.Read())
                                    {
                                        item = Utilities.CopyLockDataFromReader(r);
                                        r.Close();
                                    }
                                }
                                catch (Exception e)
                                {
                                    FileLogger.WriteMessage(e.Message + " EkFolderPathItem ActiveLocks ");
                                    throw;
                                }
                                finally
                                {
                                    conn.Close();
                                }
                            }
                        }
                    }
                    
                }
            }
            // A row with an empty id counts as not found.
            if (item == null || item.Id == "")
            {
                return null;
            }
            // Backslashes become forward slashes again for the DAV object, and folders get a
            // trailing slash below.
            path = path.Replace("\\", "/");
            switch (item.Type)
            {
                case ItemType.Resource:
                    return new EkDavResource(item.Id, item.Name, path, item.DateCreated, item.DateModified, userId, loginToken, languageId, taxonomyId, contentId, workArea, item.ContentStatus);
                case ItemType.Folder:
                    if (!path.EndsWith("/"))
                        path += "/";
                    return new EkDavFolder(item.Id, item.Name, path, item.DateCreated, item.DateModified, userId, loginToken, languageId, taxonomyId, contentId, workArea);
                case ItemType.LockNull:
                    return new EkDavLockNull(item.Id, item.Name, path, item.DateCreated, item.DateModified, userId, loginToken, languageId, taxonomyId, contentId, workArea);
                // Item types other than resource, folder and lock-null yield null.
                default: return null;
            }
        }

        public static AuthenicateUserData GetAuthInfo(long userId, int loginToken, int languageId)
        {
            // Copies the given user id and token into the result without a database lookup,
            // leaving UserName empty; a token of zero or less throws instead.
            if (loginToken > 0)
            {
                AuthenicateUserData userData = new AuthenicateUserData();
                SiteAPI siteapi = new SiteAPI();
                userData.UserName = "";
                userData.UniqueId = loginToken;
                siteapi.RequestInformationRef.CookieSite = null;
                if (EkFunctions.IsContextValid())
                {
                    siteapi.RequestInformationRef.CookieSite = HttpContext.Current.Request.ApplicationPath.TrimEnd('/') + "/," + userData.UniqueId;
                }
                userData.SiteId = siteapi.RequestInformationRef.CookieSite;
                userData.UserId = userId;
                return userData;
            }
            else
            {
                throw new UnauthorizedAccessException("User login identification is invalid");
            }
        }
    }
}
