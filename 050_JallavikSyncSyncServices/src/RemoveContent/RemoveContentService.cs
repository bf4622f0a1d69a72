/*
 * Deletes a content item's or asset's files from disk when a delete action arrives, then reports
 * the outcome. DoDeleteWork reads the site's storage locations and asks the database for a folder
 * value for the item's folder. It deletes matching files, plus their "thumb_" and "orig_"
 * companions, from both the public and private asset locations. With a folder value, only that
 * subfolder's top level is searched; without one, each whole location tree is searched. Asset
 * deletes other than DeleteLibrary also remove the asset's library folder, and the outcome is
 * recorded through UpdateAction.
 */
using Jallavik.ASM.AssetConfig.Utilities;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.FileSync.Common.Utility;
using Jallavik.Sync.Entities;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;
using System;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;

namespace Jallavik.Sync.SyncServices.RemoveContent
{
    [TagAttribute("Logger"), ExceptionCallHandler("Log Policy")]
    public class RemoveContentService : ActionService
    {
        #region Constructor
        public RemoveContentService(IUnityContainer container)
            : base(container)
        {
         }
        #endregion

        #region public members
        /// <summary>
        /// The Work to do on a Delete. 
        /// </summary>
        /// <param name="serviceConfig"></param>
        /// <param name="serviceData"></param>
        public override void DoDeleteWork(ServiceSpecificConfigData serviceConfig, ContentActionKey serviceData)
        {
            // Everything runs inside one try, so any failure, from the lookup to a locked file, is
            // reported as a failed action and rethrown. Files already deleted stay deleted.
            try
            {
                // Site settings are looked up by the same database name that names the connection
                // below.
                SiteDbSettings sourceSiteDb = _siteDbCommonData.SiteDbConfigList.Find(serviceConfig.Database);

                // Creates the Enterprise Library database for the connection string named by
                // serviceConfig.Database.
                Database db = new DatabaseProviderFactory().Create(serviceConfig.Database);

                DbCommand cmd = null;
                object mFolderId = null;
                try
                {
                    // The scalar result is later cast to string and used as a subfolder under each
                    // asset location.
                    cmd = db.GetSqlStringCommand("select [dbo].[GetParentFolderRecursive](@folderId)");
                    db.AddInParameter(cmd, "@folderId", DbType.Int64, serviceData.FolderId);
                    // ExecuteScalar returns the first column of the first row; a SQL NULL comes
                    // back as DBNull.Value.
                    mFolderId = db.ExecuteScalar(cmd);
                }
                catch
                {
                    throw;
                }

                // A real value narrows the search to one subfolder; null or DBNull selects the
                // recursive search of each whole location.
                if ((mFolderId != null) && !Convert.IsDBNull(mFolderId))
                {
                    #region Delete Local File

                    // An empty, null or literal "NULL" AssetID marks a content item, whose files
                    // are named by content ID and language.
                    if ((serviceData.AssetID == "") || (serviceData.AssetID == null) || (serviceData.AssetID == "NULL"))
                    {
                        // Slashes are turned into backslashes before the folder value is appended.
                        string sPath = sourceSiteDb.AssetLocation.EnsureTrailingSlash().Replace("/", "\\")
                                + Path.DirectorySeparatorChar + (string)mFolderId;

                        if (Directory.Exists(sPath))
                        {
                            // Only the folder's top level is searched. ContentID 15 and language
                            // 1033 give the pattern "15_1033.*", which matches "15_1033.jpg"; then
                            // "thumb_15_1033.jpg" and "orig_15_1033.jpg" are removed if present.
                            foreach (var sFile in Directory.GetFiles(sPath, serviceData.ContentID + "_" + serviceData.ContentLanguage + ".*", SearchOption.TopDirectoryOnly))
                            {
                                File.Delete(sFile);
                                // Companions sit beside the main file with a prefix on its name,
                                // and they are removed only for main files that matched.
                                var sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "thumb_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                                sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "orig_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                            }                            
                        }

                        // The private location is handled the same way, whether or not the public
                        // folder existed.
                        string ps = sourceSiteDb.PrivateAssetLocation.EnsureTrailingSlash().Replace("/", "\\")
                                + Path.DirectorySeparatorChar + (string)mFolderId;

                        if (Directory.Exists(ps))
                        {
                            foreach (var psFile in Directory.GetFiles(ps, serviceData.ContentID + "_" + serviceData.ContentLanguage + ".*", SearchOption.TopDirectoryOnly))
                            {
                                File.Delete(psFile);

                                var psThumbFilePath = Path.Combine(Path.GetDirectoryName(psFile), "thumb_" + Path.GetFileName(psFile));
                                if (File.Exists(psThumbFilePath))
                                {
                                    File.Delete(psThumbFilePath);
                                }
                                psThumbFilePath = Path.Combine(Path.GetDirectoryName(psFile), "orig_" + Path.GetFileName(psFile));
                                if (File.Exists(psThumbFilePath))
                                {
                                    File.Delete(psThumbFilePath);
                                }
                            }
                        }
                    }
                    else
                    {
                        string sPath = sourceSiteDb.AssetLocation.EnsureTrailingSlash().Replace("/", "\\")
                                + Path.DirectorySeparatorChar + (string)mFolderId;

                        if (Directory.Exists(sPath))
                        {
                            // Asset files match "<AssetID>.*": asset "ab12" matches "ab12.pdf" and
                            // "ab12.png", but not "ab12_v2.pdf".
                            foreach (var sFile in Directory.GetFiles(sPath, serviceData.AssetID + ".*", SearchOption.TopDirectoryOnly))
                            {
                                File.Delete(sFile);

                                var sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "thumb_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                                sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "orig_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                            }
                        }

                        string ps = sourceSiteDb.PrivateAssetLocation.EnsureTrailingSlash().Replace("/", "\\")
                                + Path.DirectorySeparatorChar + (string)mFolderId;

                        if (Directory.Exists(ps))
                        {
                            // Same asset pattern and companion removal in the private location's
                            // subfolder.
                            foreach (var psFile in Directory.GetFiles(ps, serviceData.AssetID + ".*", SearchOption.TopDirectoryOnly))
                            {
                                File.Delete(psFile);

                                var psThumbFilePath = Path.Combine(Path.GetDirectoryName(psFile), "thumb_" + Path.GetFileName(psFile));
                                if (File.Exists(psThumbFilePath))
                                {
                                    File.Delete(psThumbFilePath);
                                }
                                psThumbFilePath = Path.Combine(Path.GetDirectoryName(psFile), "orig_" + Path.GetFileName(psFile));
                                if (File.Exists(psThumbFilePath))
                                {
                                    File.Delete(psThumbFilePath);
                                }
                            }
                        }

                        if (serviceData.PerformAction != Jallavik.ASM.AssetConfig.ActionToPerform.DeleteLibrary) // don't remove the library file for library delete actions
                        {
                            // The library folder is named by the asset ID directly under the
                            // library location; this branch does not use the folder value.
                            string sPathLibrary = sourceSiteDb.AssetLibraryLocation.EnsureTrailingSlash().Replace("/", "\\")
                                + Path.DirectorySeparatorChar + serviceData.AssetID;

                            if (Directory.Exists(sPathLibrary))
                            {
                                // All files are removed first, then the folder is deleted together
                                // with any subfolders left behind.
                                foreach (var sFile in Directory.GetFiles(sPathLibrary, "*.*", SearchOption.AllDirectories))
                                {
                                    File.Delete(sFile);
                                }

                                Directory.Delete(sPathLibrary, true);
                            }
                        }
                    }
                    #endregion
                }
                else
                {
                    if ((serviceData.AssetID == "") || (serviceData.AssetID == null) || (serviceData.AssetID == "NULL"))
                    {
                        // With no folder value, the location root itself is the starting point of
                        // the search.
                        string sharedPath = sourceSiteDb.AssetLocation.EnsureTrailingSlash().Replace("/", "\\");
                        if (Directory.Exists(sharedPath))
                        {
                            // AllDirectories makes same-named content files in every subfolder
                            // match, so each of them and its companions are deleted.
                            foreach (var sFile in Directory.GetFiles(sharedPath, serviceData.ContentID + "_" + serviceData.ContentLanguage + ".*", SearchOption.AllDirectories))
                            {
                                File.Delete(sFile);

                                var sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "thumb_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                                sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "orig_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                            }
                        }

                        // The private location tree is searched in the same way.
                        sharedPath = sourceSiteDb.PrivateAssetLocation.EnsureTrailingSlash().Replace("/", "\\");
                        if (Directory.Exists(sharedPath))
                        {
                            foreach (var sFile in Directory.GetFiles(sharedPath, serviceData.ContentID + "_" + serviceData.ContentLanguage + ".*", SearchOption.AllDirectories))
                            {
                                File.Delete(sFile);

                                var sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "thumb_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                                sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "orig_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                            }
                        }
                    }
                    else
                    {
                        string sharedPath = sourceSiteDb.AssetLocation.EnsureTrailingSlash().Replace("/", "\\");
                        if (Directory.Exists(sharedPath))
                        {
                            // Every file named "<AssetID>.*" anywhere under the public location is
                            // deleted, along with its companions.
                            foreach (var sFile in Directory.GetFiles(sharedPath, serviceData.AssetID + ".*", SearchOption.AllDirectories))
                            {
                                File.Delete(sFile);

                                var sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "thumb_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                                sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "orig_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                            }
                        }

                        sharedPath = sourceSiteDb.PrivateAssetLocation.EnsureTrailingSlash().Replace("/", "\\");
                        if (Directory.Exists(sharedPath))
                        {
                            // Same recursive asset search under the private location.
                            foreach (var sFile in Directory.GetFiles(sharedPath, serviceData.AssetID + ".*", SearchOption.AllDirectories))
                            {
                                File.Delete(sFile);

                                var sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "thumb_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                                sThumbFilePath = Path.Combine(Path.GetDirectoryName(sFile), "orig_" + Path.GetFileName(sFile));
                                if (File.Exists(sThumbFilePath))
                                {
                                    File.Delete(sThumbFilePath);
                                }
                            }
                        }

                        // Library removal is the same as in the folder branch and does not depend
                        // on the folder lookup.
                        if (serviceData.PerformAction != Jallavik.ASM.AssetConfig.ActionToPerform.DeleteLibrary) // don't remove the library file for library delete actions
                        {
                            string sPathLibrary = sourceSiteDb.AssetLibraryLocation.EnsureTrailingSlash().Replace("/", "\\")
                                    + Path.DirectorySeparatorChar + serviceData.AssetID;

                            if (Directory.Exists(sPathLibrary))
                            {
                                foreach (var sFile in Directory.GetFiles(sPathLibrary, "*.*", SearchOption.AllDirectories))
                                {
                                    File.Delete(sFile);
                                }

                                Directory.Delete(sPathLibrary, true);
                            }
                        }
                    }
                }
                // Success is reported only after every deletion step finished without an
                // exception.
                ActionResultData arg = new ActionResultData();
                arg.database = serviceConfig.Database;
                arg.actionID = serviceData.ActionID;
                arg.failed = 0;
                arg.message = "";
                UpdateAction(arg);
            }
            catch (Exception e)
            {
                // The failure carries the exception message, and the exception is then passed on
                // to the caller.
                ActionResultData arg2 = new ActionResultData();
                arg2.database = serviceConfig.Database;
                arg2.actionID = serviceData.ActionID;
                arg2.failed = 1;
                arg2.message = e.Message;
                UpdateAction(arg2);
                throw;
            }
        }

        /// <summary>
        /// Calls with a plain ContentKey return at once, deleting nothing and reporting no action
        /// result.
        /// </summary>
        public override void DoDeleteWork(ServiceSpecificConfigData serviceConfig, ContentKey key)
        {
            // We are only interested in the ContentActionKey for the time being.
        }

        /// <summary>
        /// Deletes each file matching searchPattern and ignores files that fail to delete. A
        /// missing directory does nothing, and with AllDirectories subfolders are searched but no
        /// folder is removed.
        /// </summary>
        public static void DeleteFilesInFolder(string directory, string searchPattern, SearchOption option)
        {
            if (Directory.Exists(directory))
            {
                foreach (var fileName in Directory.GetFiles(directory, searchPattern, option).Select(o => o))
                {
                    try
                    {
                        // Failures are caught per file, so one locked or missing file does not
                        // stop the others.
                        File.Delete(fileName);
                    }
                    catch 
                    {
                    }
                }
            }
        }
               
        #endregion
    
        #region Private Methods

        /// <summary>
        /// Deletes at most one file: the first of fileName plus ".html.txt", ".gif.txt" and the
        /// later suffixes that exists, checked in the order written. If both "a.gif.txt" and
        /// "a.png.txt" exist, only "a.gif.txt" is removed.
        /// </summary>
        private void DeleteFileWithName(string fileName)
        {
            if (TryDelete(fileName, ".html.txt"))
                return;

            if (TryDelete(fileName, ".gif.txt"))
                return;

            if (TryDelete(fileName, ".png.txt"))
                return;

            if (TryDelete(fileName, ".jpg.txt"))
                return;

            if (TryDelete(fileName, ".jpeg.txt"))
                return;

            if (TryDelete(fileName, ".bmp.txt"))
                return;

            if (TryDelete(fileName, ".pbm.txt"))
                return;

            if (TryDelete(fileName, ".cmx.txt"))
                return;

            if (TryDelete(fileName, ".ico.txt"))
                return;

            if (TryDelete(fileName, ".cod.txt"))
                return;

            if (TryDelete(fileName, ".ief.txt"))
                return;

            if (TryDelete(fileName, ".jfif.txt"))
                return;

            if (TryDelete(fileName, ".jfif.txt"))
                return;

            if (TryDelete(fileName, ".jpe.txt"))
                return;

            if (TryDelete(fileName, ".pgm.txt"))
                return;

            if (TryDelete(fileName, ".pnm.txt"))
                return;

            if (TryDelete(fileName, ".ras.txt"))
                return;

            if (TryDelete(fileName, ".rgb.txt"))
                return;

            if (TryDelete(fileName, ".tif.txt"))
                return;

            if (TryDelete(fileName, ".tiff.txt"))
                return;

            if (TryDelete(fileName, ".xpm.txt"))
                return;

            if (TryDelete(fileName, ".xbm.txt"))
                return;

            if (TryDelete(fileName, ".xwd.txt"))
                return;
        }

        /// <summary>
        /// Try to delete the file that has extension fileExt.
        /// </summary>
        /// <param name="filePath"></param>
        /// <param name="fileExt"></param>
        /// <returns></returns>
        private bool TryDelete(string filePath, string fileExt)
        {
            // Returns true only when the file existed and was deleted; a failing Delete throws
            // rather than returning false.
            string fullFileName = filePath + fileExt;
            if (File.Exists(fullFileName))
            {
                File.Delete(fullFileName);
                return true;
            }

            return false;
        }
        #endregion
    }
}
