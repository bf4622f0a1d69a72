/*
 * Represents a WebDAV lock-null item, a locked name that has no content yet. When the client
 * holding the lock writes to it, ConvertToResource removes the Dav_LockNull row and turns the
 * upload into CMS content through the parent EkDavFolder. HTML files become HTML content; other
 * files are written to the share, images get gallery processing and an orig_ copy, and the new
 * item is recorded in per-user memory cache entries. Converting to a folder only acknowledges the
 * request, and copy, move, delete and property updates are refused.
 */
namespace Jallavik.ASM.BrameRia
{
    using Jallavik.ASM.EkDavProtocol;
    using Jallavik.ASM.EkDavProtocol.Response;
    using Jallavik.ASM.EkDavProtocol.Server;
    using Jallavik.Cms.Common;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using System.Runtime.Caching;
    using System.Web;

    /// <summary>
    /// EkDavLockNull
    /// </summary>
    public class EkDavLockNull : EkFolderPathItem, ILockNull
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EkDavLockNull"/> class.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <param name="name">The name.</param>
        /// <param name="path">The path.</param>
        /// <param name="created">The created.</param>
        /// <param name="modified">The modified.</param>
        /// <param name="userId">The user id.</param>
        /// <param name="loginToken">The login token.</param>
        /// <param name="contentLanguage">The content language.</param>
        /// <param name="taxonomyId">The taxonomy id.</param>
        /// <param name="contentId">The content id.</param>
        /// <param name="isInWorkArea">if set to <c>true</c> [is in work area].</param>
        public EkDavLockNull(string id, string name, string path, DateTime created, DateTime modified, long userId, int loginToken,
                int contentLanguage, long taxonomyId, long contentId, bool isInWorkArea)
            : base(id, name, path, created, modified, userId, loginToken, contentLanguage, taxonomyId, contentId, isInWorkArea, "")
        {
        }

        #region ILockNull Members

        /// <summary>
        /// Converts to resource.
        /// </summary>
        /// <param name="content">The content.</param>
        /// <param name="contentType">Type of the content.</param>
        /// <returns>A non-null EkDavResponse</returns>
        public EkDAVResponse ConvertToResource(Stream content, string contentType)
        {
            // -1 means no CMS content was created, and CreatedResponse receives it as is, for
            // example for HTML when the parent is not an EkDavFolder.
            long cmsId = -1;

            // Only the client holding the lock token may convert the item; any other caller gets a
            // locked response.
            if (!ClientHasToken)
            {
                return new LockedResponse();
            }

            try
            {
                Jallavik.ASM.EkDavProtocol.AuthenicateUserData authInfo = null;
                // With UserId -1 and a valid context, the user is resolved from the current
                // identity name; otherwise from the stored ids and language. A null result returns
                // null rather than a response.
                if (UserId == -1 && EkFunctions.IsContextValid())
                {
                    authInfo = EkDavCore.GetAuthInfo(HttpContext.Current.User.Identity.Name);
                }
                else
                {
                    authInfo = EkDavCore.GetAuthInfo(UserId, LoginToken, ContentLanguage);
                }
                if (authInfo == null)
                {
                    return null;
                }

                EkDavFolder folder = Parent as EkDavFolder;
                // The lock-null row is removed before content is created, so if creation then
                // throws, the row is already gone; DeleteItemFromDavNull logs its own failures and
                // continues.
                DeleteItemFromDavNull(this.ID);

                string fileExt = Jallavik.ASM.AssetConfig.ConfigManager.GetExtensionFromName(this.Name);

                // The extension comparison ignores case, so .htm, .HTML and similar go to
                // CreateHtmlContent.
                if (string.Compare(fileExt, "HTM", true) == 0 || string.Compare(fileExt, "HTML", true) == 0)
                {
                    if (folder != null)
                    {
                        cmsId = folder.CreateHtmlContent(this.ID, this.Name, content, authInfo.UserName, authInfo.UserId);
                    }
                }
                else
                {
                    // Other types are first written to storage as an EkDavResource built from this
                    // item's values with the L flag, then registered with CreateCmsContent below.
                    EkDavResource dr = new EkDavResource(this.ID, this.Name, this.Path, this.Created, this.Modified, this.UserId, this.LoginToken, this.ContentLanguage, this.TaxonomyId, this.ContentId, this.IsInWorkArea, "L");
                    dr.WriteContent(this.ID, this.Name, content, contentType);

                    PhotoGalleryMetadata md = null;
                    if (Jallavik.ASM.AssetConfig.ConfigManager.IsImageAsset(Jallavik.ASM.AssetConfig.ConfigManager.GetExtensionFromName(this.Name)))
                    {
                        string updatedWebSharePath = Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.WebSharePath;
                        // A relative web share path is resolved against the application's physical
                        // path; GetPathInShare then keeps the result inside that share.
                        if (!System.IO.Path.IsPathRooted(updatedWebSharePath))
                        {
                            updatedWebSharePath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() + updatedWebSharePath;
                        }
                        // The stored file is named after the item name followed by its id, so
                        // photo.jpg with id 9 becomes photo.jpg9. After any image processing it is
                        // copied to orig_9.jpg, overwriting an existing copy.
                        string physPath = GetPathInShare(updatedWebSharePath, this.Name + this.ID);

                        md = folder.FillImageGalleryMetadata();

                        // Image processing runs only when the folder's gallery metadata gives a
                        // positive width.
                        if (md != null && md.Width > 0)
                        {
                            folder.DoImageProcessing(physPath, md, this.ID);
                        }

                        System.IO.File.Copy(physPath, GetPathInShare(updatedWebSharePath, "orig_" + this.ID  + System.IO.Path.GetExtension(this.Name)), true);
                    }
                    string description = string.Empty;           
                    // A non-empty gallery metadata description becomes the content description.
                    if (md != null && md.Description != string.Empty)
                    {
                        description = md.Description;
                    }
                    if (folder != null)
                    { 
                        cmsId = folder.CreateCmsContent(Name, contentType, ID, authInfo, ContentAction.Add, null, description, true);
                    }
                    if (cmsId != -1)
                    {
                        string createdItem = Name;
                        // On success, cache keys are built from the user id and login token:
                        // UserId 5 and LoginToken 7 give 5_7#CU#; and 5_7#CD#;. The first entry is
                        // removed.
                        string folderUserKey = string.Format("{0}_{1}#CU#;", UserId, LoginToken);
                        if (MemoryCache.Default.Contains(folderUserKey))
                        {
                            MemoryCache.Default.Remove(folderUserKey);
                        }

                        string docUserKey = string.Format("{0}_{1}#CD#;", UserId, LoginToken);
                        string newList = (string)MemoryCache.Default[docUserKey];
                        if (newList == null)
                        {
                            newList = string.Empty;
                        }
                        // The created item is appended to the second entry, so cmsId 42 named
                        // a.pdf adds 42#a.pdf#;#CD#;. Each Set restarts the ten-minute absolute
                        // expiry for the whole list.
                        newList += string.Format("{0}#{1}#;#CD#;", cmsId, createdItem);
                        MemoryCache.Default.Set(docUserKey, newList, new CacheItemPolicy() { AbsoluteExpiration = DateTimeOffset.UtcNow.AddMinutes(10) });
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures are written to the DAV file log and rethrown unchanged.
                Jallavik.ASM.EkDavProtocol.Logger.FileLogger.WriteMessage(ex.Message + " ConvertToResource ");
                throw;
            }

            return new CreatedResponse(cmsId);
        }

        /// <summary>
        /// Converts to folder.
        /// </summary>
        /// <returns>A non-null EKDavResponse</returns>
        public EkDAVResponse ConvertToFolder()
        {
            // With the lock token, no folder is created here; the client just receives
            // CreatedResponse with id -1.
            if (!ClientHasToken)
            {
                return new LockedResponse();
            }

            return new CreatedResponse(-1);
        }

        /// <summary>
        /// Copies to.
        /// </summary>
        /// <param name="folder">The folder.</param>
        /// <param name="item">The item.</param>
        /// <param name="destName">The dest name.</param>
        /// <param name="deep">if set to <c>true</c> [deep].</param>
        /// <returns>A non-null EKDavResponse</returns>
        public override EkDAVResponse CopyTo(IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep)
        {
            // Lock-null items cannot be copied, moved, deleted or have their properties changed;
            // each of these overrides returns NotAllowedResponse.
            return new NotAllowedResponse();
        }

        /// <summary>
        /// Moves to.
        /// </summary>
        /// <param name="folder">The folder.</param>
        /// <param name="item">The item.</param>
        /// <param name="destName">The destination name.</param>
        /// <returns>A non-null EKDavResponse</returns>
        public override EkDAVResponse MoveTo(IEkDavFolder folder, IEkFolderPathItem item, string destName)
        {
            return new NotAllowedResponse();
        }

        /// <summary>
        /// Deletes this instance.
        /// </summary>
        /// <returns>A non-null EKDavResponse</returns>
        public override EkDAVResponse Delete()
        {
            return new NotAllowedResponse();
        }

        /// <summary>
        /// Updates the properties.
        /// </summary>
        /// <param name="setProps">The set props.</param>
        /// <param name="delProps">The delete props.</param>
        /// <returns>A non-null EKDavResponse</returns>
        public override EkDAVResponse UpdateProperties(Property[] setProps,
            Property[] delProps)
        {
            return new NotAllowedResponse();
        }

        #endregion
        #region helpers
        /// <summary>
        /// Builds a path inside the share and refuses any file name that resolves outside it.
        /// Appending _ before GetDirectoryName yields the share folder itself when sharePath ends
        /// with a separator: C:\share\ gives the prefix C:\share\. A name of ..\x resolves to C:\x,
        /// fails the case-insensitive prefix check and throws UnauthorizedAccessException.
        /// </summary>
        private static string GetPathInShare(string sharePath, string fileName)
        {
            string shareDir = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(sharePath + "_"));
            if (!shareDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                shareDir += System.IO.Path.DirectorySeparatorChar;
            }
            string fullPath = System.IO.Path.GetFullPath(sharePath + fileName);
            if (!fullPath.StartsWith(shareDir, StringComparison.OrdinalIgnoreCase))
            {
                throw new UnauthorizedAccessException("The requested file name is not valid.");
            }
            return fullPath;
        }

        /// <summary>
        /// Removes the lock-null row by id with a parameterized command. Errors are written to the
        /// file log instead of being thrown, and the connection is closed in every case.
        /// </summary>
        private void DeleteItemFromDavNull(string lockNullID)
        {
            SqlConnection conn = new SqlConnection(ConnectionString);
            SqlCommand cmd = conn.CreateCommand();

            try
            {
                conn.Open();
                cmd.CommandText = "DELETE from Dav_LockNull WHERE id = @ID";
                cmd.Parameters.Add("@ID", SqlDbType.VarChar).Value = lockNullID;
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                Jallavik.ASM.EkDavProtocol.Logger.FileLogger.WriteMessage("Method = DeleteItemFromDavNull " + ex.Message);
            }
            finally
            {
                conn.Close();
            }

        }
        #endregion
    }
}
