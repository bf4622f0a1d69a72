/*
 * Serves one stored asset file as a WebDAV resource. It reports the file's MIME type and size,
 * streams its bytes to a client, and takes uploaded bytes that it writes to the web share,
 * post-processes when the file is an image, and registers as CMS content through the parent
 * folder. Copy, move and delete first check the client's lock tokens on this item and on the
 * folders involved, then run the inherited helpers. Reads find the file through the asset record's
 * storage location, while writes go to a path built from the web share path, the item name and the
 * asset id.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.IO;
using System.Data;
using System.Text;
using System.Collections.Generic;
using System.Runtime.Caching;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.ASM.EkDavProtocol;
using Jallavik.ASM.EkDavProtocol.Server;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.AssetConfig;
using AssetData = Jallavik.ASM.AssetConfig.AssetData;
using Jallavik.Storage;

namespace Jallavik.ASM.BrameRia
{
    public class EkDavResource : EkFolderPathItem, IEkResource
    {
        /// <summary>
        /// 1048576 is 1024 × 1024 bytes; each read of the file during streaming asks for at most
        /// this many bytes.
        /// </summary>
        private static readonly int bufSize = 1048576; // 1MB file buffer size.

        public EkDavResource( string id, string name, string path, DateTime created, DateTime modified, long userId, int loginToken, int contentLanguage, long taxonomyId, long contentId, bool isInWorkArea, string contentStatus )
            : base( id, name, path, created, modified, userId, loginToken, contentLanguage, taxonomyId, contentId, isInWorkArea, contentStatus ) { }

        public string ContentType
        {
            get
            {
                // Stays empty when no row matches or the column is NULL, so the fallback below
                // applies.
                string mimeType = "";

                SqlConnection conn = new SqlConnection(ConnectionString);
                SqlCommand cmd;
                SqlDataReader r = null;

                conn.Open();

                try
                {
                    cmd = conn.CreateCommand();
                    cmd.CommandText = "SELECT mimetype FROM AssetDataTable WHERE id = @ID";
                    cmd.Parameters.Add("@ID", SqlDbType.VarChar).Value = ID;

                    r = cmd.ExecuteReader();

                    if ( r.Read() && ! r.IsDBNull( r.GetOrdinal( "mimetype" ) ) )
                    {
                        mimeType = r.GetString( r.GetOrdinal( "mimetype" ) );
                    }
                }
                finally
                {
                    if ( r != null ) r.Close();

                    conn.Close();
                }

                // An empty string stored in the column also lands here, so callers always get a
                // non-empty type.
                if ( mimeType == "" ) mimeType = "application/octet-stream";

                return mimeType;
            }
        }

        public long ContentLength
        {
            get
            {
                long len = 0;
                AssetData assetData = new AssetData();
                assetData.AssetDataFromAssetID(ID);
                // The physical path is the storage root, then the asset's storage folder, a
                // separator, then the stored file name; WriteToStream builds the same path.
                string fPath = DocumentManagerData.Instance.StorageLocation + assetData.Storage + ConfigManager.pathChar + assetData.Name;

                if (StorageClient.Context.File.Exists(fPath))
                {
                    return StorageClient.Context.File.Length(fPath);
                }

                // A missing file reports a length of 0 rather than throwing.
                return len;
            }
        }

        public EkDAVResponse WriteToStream( Stream output, long startIndex, long count )
        {
            if (Cms.Common.EkFunctions.IsContextValid())
            {
                // 1200 seconds gives a large download twenty minutes before the request times out.
                HttpContext.Current.Server.ScriptTimeout = 1200;
            }
            AssetData assetData = new AssetData();
            assetData.AssetDataFromAssetID(ID);
            string fPath = DocumentManagerData.Instance.StorageLocation + assetData.Storage + ConfigManager.pathChar + assetData.Name;

            if (StorageClient.Context.File.Exists(fPath))
            {
                using (Stream fStream = StorageClient.Context.File.DownloadStream(fPath))
                using (BinaryReader fileReader = new BinaryReader(fStream))
                {
                    // ReadBytes returns fewer bytes than asked near the end of the file and an
                    // empty array at the end, which ends the loop; a 2.5 MB file is written as 1
                    // MB, 1 MB and 0.5 MB, then the fourth read returns nothing.
                    byte[] buf = fileReader.ReadBytes(bufSize);
                    try
                    {
                        int bytesWritten = 0;
                        while (buf.Length > 0)
                        {
                            output.Write(buf, 0, buf.Length);
                            bytesWritten += buf.Length;
                            buf = fileReader.ReadBytes(bufSize);
                        }
                        fileReader.Close();
                    }
                    catch (HttpException)
                    {
                        // We are just being lazy and assuming if we get an error here it is because the client has aborted the connection.  
                        // It could be some other error but we have no way of finding out 
                        // and the rest of the code does not seem to be able to handle a failure in this method gracefully.
                        return new OkResponse(-1);
                    }
                }
            }

            // Success, a missing file and a caught HttpException all give the same OkResponse(-1),
            // so callers cannot tell them apart.
            return new OkResponse(-1);
        }

        public EkDAVResponse SaveFromStream( Stream content, string contentType )
        {
            // Saving requires the client to hold this item's lock token; without it nothing is
            // written.
            if ( ! ClientHasToken ) { return new LockedResponse(); }

            EkDAVResponse r = null;


            try
            {

                string assetId = ID;
                AuthenicateUserData auth = null;
                // With no user id and a live HTTP context, the signed-in identity name is used;
                // otherwise the stored user id, login token and language are used to authenticate.
                if (this.UserId == -1 && Cms.Common.EkFunctions.IsContextValid())
                {
                    auth = EkDavCore.GetAuthInfo(HttpContext.Current.User.Identity.Name);
                }
                else
                {
                    auth = EkDavCore.GetAuthInfo(this.UserId, this.LoginToken, this.ContentLanguage);
                }
                if (auth == null)
                {
                    // A failed authentication returns null rather than a response object, before
                    // any bytes are written.
                    return null;
                }

                long cmsId = -1;
                EkDavFolder parentFolder = this.Parent as EkDavFolder;

                // When the item is backed by content, the asset id is looked up for that content
                // and language, and both the file write and the later content update use it
                // instead of ID.
                if (ContentId != -1)
                {
                    assetId = ApplicationAPI.EkContentRef.GetAssetIDForContentID(ContentId, ContentLanguage);

                    WriteContent(assetId, Name, content, contentType);
                }
                else
                {
                    WriteContent(ID, Name, content, contentType);
                }
                PhotoGalleryMetadata data = null;

                if (ConfigManager.IsImageAsset(ConfigManager.GetExtensionFromName(Name)))
                {
                    //resize and copy+rename when an image is uploaded
                    string webSharePath = DocumentManagerData.Instance.WebSharePath;
                    if (!System.IO.Path.IsPathRooted(webSharePath))
                    {
                        webSharePath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() + webSharePath;
                    }
                    // The same path WriteContent just wrote to: web share path, then item name,
                    // then asset id, with no separator.
                    string dstFile = webSharePath + Name + assetId;

                    if (parentFolder != null)
                    {
                        data = parentFolder.FillImageGalleryMetadata();
                    }

                    // The original is kept under an "orig_" name built from ID and the item's
                    // extension; ID "17" and Name "a.jpg" give "orig_17.jpg" in the web share
                    // folder, and Copy overwrites any existing file.
                    string newFile = webSharePath + "orig_" + ID + System.IO.Path.GetExtension(Name);

                    try
                    {
                        StorageClient.Context.File.Copy(dstFile, newFile, true);
                    }
                    catch (Exception ex)
                    {
                        // Failures go both to the file log and to the Windows Application event
                        // log under source CMS400, then are rethrown so the save fails.
                        Jallavik.ASM.EkDavProtocol.Logger.FileLogger.WriteMessage("Error copying " + dstFile + " to " + newFile + ": " + ex.Message);
                        System.Diagnostics.EventLog el = new System.Diagnostics.EventLog();
                        el.Log = "Application";
                        el.Source = "CMS400";
                        el.WriteEntry("Error copying " + dstFile + " to " + newFile + ": " + ex.Message);
                        throw ex;
                    }
                    // Thumbnail processing runs only when the parent folder supplied gallery
                    // metadata with a positive width.
                    if (data != null && data.Width > 0)
                    {
                        try
                        {
                            parentFolder.DoImageProcessing(dstFile, data, assetId);
                        }
                        catch (Exception ex)
                        {
                            Jallavik.ASM.EkDavProtocol.Logger.FileLogger.WriteMessage("Error creating thumbnail for " + dstFile + ": " + ex.Message);
                            System.Diagnostics.EventLog el = new System.Diagnostics.EventLog();
                            el.Log = "Application";
                            el.Source = "CMS400";
                            el.WriteEntry("Error creating thumbnail for " + dstFile + ": " + ex.Message);
                            throw ex;
                        }
                    }
                }

                // Without an EkDavFolder parent no CMS content is created and cmsId stays -1,
                // which also skips the cache update below.
                if (parentFolder != null)
                {
                    string folderDescription = "";
                    if (data != null && data.Description != "")
                    {
                        folderDescription = data.Description;
                    }

                    // Added to resolve an issue with save-as
                    if (ContentId != -1)
                    {
                        cmsId = parentFolder.CreateCmsContent(Name, contentType, assetId, auth, ContentAction.Update, data, folderDescription, true); //fix for content title and quicklink
                    }
                    else
                    {
                        cmsId = parentFolder.CreateCmsContent(Name, contentType, ID, auth, ContentAction.Update, data, folderDescription, true);
                    }
                }
                if (cmsId != -1 && this.IsInWorkArea)
                {
                    string assetName = this.Name;

                    // Any cached entry under the user's "#CU#;" key is dropped.
                    string key = string.Format("{0}_{1}#CU#;", this.UserId, this.LoginToken);
                    if (MemoryCache.Default.Contains(key))
                        MemoryCache.Default.Remove(key);

                    key = string.Format("{0}_{1}#CD#;", this.UserId, this.LoginToken);
                    string cachedData = (string)MemoryCache.Default[key];
                    if (cachedData == null)
                    {
                        cachedData = "";
                    }
                    // Each save appends one record to the user's "#CD#;" entry; for UserId 5,
                    // LoginToken 42, cmsId 100 and Name "a.jpg", key "5_42#CD#;" gains
                    // "100#a.jpg#;#CD#;".
                    cachedData = cachedData + string.Format("{0}#{1}#;#CD#;", cmsId, assetName);
                    // Set replaces the entry, so every save restarts the ten-minute absolute
                    // expiry for the whole accumulated list.
                    MemoryCache.Default.Set(key, cachedData, new CacheItemPolicy() { AbsoluteExpiration = DateTimeOffset.UtcNow.AddMinutes(10) });

                }
                r = new OkResponse(cmsId);
            }
            catch (Exception e)
            {
                Jallavik.ASM.EkDavProtocol.Logger.FileLogger.WriteMessage(e.Message);
                throw e; // for now pass it up...
            }
            return r;
        }

        public void WriteContent(string assetId, string name, Stream content, string contentType)
        {
            if (Cms.Common.EkFunctions.IsContextValid())
            {
                HttpContext.Current.Server.ScriptTimeout = 1200;
            }
            if (content.Length >= 0)
            {
                try
                {
                    string webSharePath = DocumentManagerData.Instance.WebSharePath; ;
                    if (!System.IO.Path.IsPathRooted(webSharePath))
                    {
                        webSharePath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() + webSharePath;
                    }
                    // The name and asset id are joined directly: name "a.jpg" and id "17" give
                    // "a.jpg17" under the web share path.
                    string fPath = webSharePath + name + assetId;

                    StorageClient.Context.File.UploadStream(content, fPath);
                }
                catch (Exception ex)
                {
                    Jallavik.ASM.EkDavProtocol.Logger.FileLogger.WriteMessage(ex.Message + " assetID = " + assetId + " Name = " + name);
                    throw ex; // pass it up and let the base class handle it for now...
                }
            }
        }

        public override EkDAVResponse CopyTo( IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep )
        {
            // Only an EkDavFolder destination is accepted; any other folder type gives a conflict.
            EkDavFolder destFolder = folder as EkDavFolder;

            if ( destFolder == null ) { return new ConflictResponse(); }
            if ( ! destFolder.ClientHasToken ) { return new LockedResponse(); }

            EkFolderPathItem destItem = destFolder.FindChild( destName );

            if ( destItem != null )
            {
                // An existing folder is replaced only when DelWhenReplace is set and the client
                // holds tokens for its whole tree; the tree is removed before the copy.
                if ( DelWhenReplace && destItem is IEkDavFolder )
                {
                    EkDavFolder childFolder = destItem as EkDavFolder;
                    if ( ! childFolder.ClientHasTokenForTree() ) { return new LockedResponse(); }
                    childFolder.RemoveTree();

                    this.CopyThisItem( destFolder, item, null, destName );
                    return new NoContentResponse();
                }
                else if ( destItem is IEkResource )
                {
                    if ( destItem.ClientHasToken )
                    {
                        // The existing resource is passed as the copy target with no folder,
                        // whereas a new item gets the folder and a null target.
                        this.CopyThisItem( null, item, destItem, destName );
                        return new NoContentResponse();
                    }
                    else
                    {
                       return new LockedResponse();
                    }
                }
                else
                {
                    return new ConflictResponse();
                }
            }

            this.CopyThisItem( destFolder, item, null, destName );
            return new CreatedResponse(-1);
        }

        public override EkDAVResponse Delete()
        {
            EkDavFolder parentFolder = this.Parent as EkDavFolder;
            // Deleting needs an EkDavFolder parent and lock tokens on both the parent and this
            // item.
            if ( parentFolder == null ) { return new ConflictResponse(); }

            if ( ! parentFolder.ClientHasToken ) { return new LockedResponse(); }
            if ( ! ClientHasToken ) { return new LockedResponse(); }

            this.DeleteThisItem();
            return new NoContentResponse();
        }

        public override EkDAVResponse MoveTo( IEkDavFolder folder, IEkFolderPathItem item, string destName )
        {
            EkDavFolder destFolder = folder as EkDavFolder;
            if ( destFolder == null ) { return new ConflictResponse(); }

            EkDavFolder srcFolder = this.Parent as EkDavFolder;
            if ( srcFolder == null ) { return new ConflictResponse(); }

            // A move changes the source folder, the destination folder and this item, so the
            // client must hold tokens on all three.
            if ( ! this.ClientHasToken || ! destFolder.ClientHasToken || ! srcFolder.ClientHasToken ) { return new LockedResponse(); }

            EkFolderPathItem destItem = destFolder.FindChild( destName );

            if ( destItem != null )
            {
                if ( DelWhenReplace && destItem is IEkDavFolder )
                {
                    EkDavFolder childFolder = destItem as EkDavFolder;
                    if ( ! childFolder.ClientHasTokenForTree() ) { return new LockedResponse(); }
                    childFolder.RemoveTree();

                    this.MoveThisItem( destFolder, destName, srcFolder );
                    return new NoContentResponse();
                }
                else if ( destItem is IEkResource )
                {
                    // The existing resource is removed through its own Delete, which applies its
                    // own token checks; if that fails, its response is returned unchanged and
                    // nothing is moved.
                    EkDAVResponse deleteResponse = destItem.Delete();
                    if ( ! deleteResponse.IsSuccess ) { return deleteResponse; }

                    this.MoveThisItem( destFolder, destName, srcFolder );
                    return new NoContentResponse();
                }
                else
                {
                    return new ConflictResponse();
                }
            }


            this.MoveThisItem( destFolder, destName, srcFolder );
            return new CreatedResponse(-1);
        }
    }

}
