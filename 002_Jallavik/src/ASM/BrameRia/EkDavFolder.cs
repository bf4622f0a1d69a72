/*
 * Presents a CMS folder as a WebDAV collection. It can list its children, take uploads, create
 * subfolders and lock-null placeholders, find children by name, and copy, move or delete subtrees.
 * Uploads go to one of three places: a library item, HTML content built from the cleaned page
 * body, or a stored asset registered as CMS content through CreateCmsContent. Before most CMS
 * calls, the shared ApplicationAPI object is given the user, site path, site id and language.
 * Per-user state sits in the HTTP cache and MemoryCache under keys built from UserId and
 * LoginToken. Copy, move and delete recurse through Children and collect child failures into a
 * MultistatusResponse.
 */
namespace Jallavik.ASM.BrameRia
{
    using System;
    using System.IO;
    using System.Xml.Serialization;
    using Microsoft.VisualBasic;
    using System.Collections.Generic;
    using System.Web;
    using System.Data.SqlClient;
    using System.Data.Common;
    using System.Data;
    using System.Runtime.Caching;

    using Jallavik.ASM.EkDavProtocol;
    using Jallavik.ASM.EkDavProtocol.Logger;
    using Jallavik.ASM.EkDavProtocol.Response;
    using Jallavik.ASM.EkDavProtocol.Server;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Library;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Settings;
    using Jallavik.ASM.AssetConfig;
    using AssetData = Jallavik.Cms.Common.AssetData;
    using Microsoft.Practices.EnterpriseLibrary.Data;
    using System.Text.RegularExpressions;
    using Jallavik.Storage;
    using ASM.FileHandler;
    using Collection = Microsoft.VisualBasic.Collection;

    /// <summary>
    /// A folder node in the DAV tree. Child objects get their paths by appending names to this
    /// folder's Path, and they inherit the user, token, language, taxonomy, content id and
    /// work-area flag of the folder that built them.
    /// </summary>
    public class EkDavFolder : EkFolderPathItem, IEkDavFolder, IEkFolderLock
    {
        /// <summary>
        /// Passed as the last argument to the image resizer in DoImageProcessing.
        /// </summary>
        private static int thumbnailWidth = 125;
        /// <summary>
        /// CreateCmsContent uses entries 0 to 4 as Collection keys: the asset id, an empty version,
        /// the file name, the MIME type and the extension, in that order.
        /// </summary>
        public static string[] AssetInfoKeys = new string[] { "AssetID","AssetVersion","AssetFileName","MimeType","FileExtension","MimeName","ImageUrl","MediaAsset" }; 
        static readonly int bufSize = 1048576; // Use a 1 MB buffer

        /// <summary>
        /// Forwards every argument to EkFolderPathItem. It takes no content-status argument, unlike
        /// EkDavResource, which the listing builds with each row's ContentStatus, and passes a
        /// fixed final argument to the base.
        /// </summary>
        public EkDavFolder(string id, string name, string path, DateTime created, DateTime modified, long userId, int loginToken, int contentLanguage, long taxonomyId, long contentId, bool isWorkArea) : base(id, name, path, created, modified, userId, loginToken, contentLanguage, taxonomyId, contentId, isWorkArea, "") {
        }

        /// <summary>
        /// Returns null for work-area folders and when authentication fails. Otherwise it returns
        /// an array built from three stored-procedure reads; the array is empty when ID is not
        /// numeric.
        /// </summary>
        public IEkFolderPathItem[] Children
        {
            get
            {
                // Returning here means that IsInWorkArea is false in every statement below.
                if (this.IsInWorkArea)
                {
                    // The workarea doesn't list child items.
                    return null;
                }

				List<FolderItem> childList = new List<FolderItem>();
                List<IEkFolderPathItem> items = new List<IEkFolderPathItem>();

                Jallavik.ASM.EkDavProtocol.AuthenicateUserData userData = null; 
                    
                    // When no user id is stored and an HTTP context exists, the user is resolved
                    // from the authenticated identity name. Otherwise the stored user id, login
                    // token and language are used. CreateResource and CreateFolder repeat this
                    // same choice.
                    if (this.UserId == -1 && EkFunctions.IsContextValid()) {
                    userData = EkDavCore.GetAuthInfo(HttpContext.Current.User.Identity.Name);
                } else {
                    userData = EkDavCore.GetAuthInfo(this.UserId, this.LoginToken, this.ContentLanguage); 
                }

                if (userData == null) {
                    return null;
                }

                // Uses the default database from the data access configuration. A new Database
                // object is created on every read of this property.
                DatabaseProviderFactory factory = new DatabaseProviderFactory();
                Database m_DB = factory.CreateDefault();
                long folderID=0;
                // Child queries run only for numeric folder ids. Any other id yields an empty
                // listing.
                if (long.TryParse(this.ID, out folderID))
                {
                    // First query: subfolders of this folder, with inIsParent set to 1, checked
                    // against the resolved user and token.
                    DbCommand cmd = m_DB.GetStoredProcCommand(Utilities.SPGetFolders);                      
                    m_DB.AddInParameter(cmd, "inFolderID", DbType.Int64, folderID);
                    m_DB.AddInParameter(cmd, "inUserId", DbType.Int64, userData.UserId);
                    m_DB.AddInParameter(cmd, "inLoginToken", DbType.Int32, userData.UniqueId);
                    m_DB.AddInParameter(cmd, "inIsParent", DbType.Int32, 1);

                    // Work-area folders already returned at the top of the getter, so this check
                    // always takes the else branch and passes 0.
                    if (this.IsInWorkArea)
                    {
                        m_DB.AddInParameter(cmd, "inWorkarea", DbType.Int32, 1);
                    }
                    else
                    {
                        m_DB.AddInParameter(cmd, "inWorkarea", DbType.Int32, 0);
                    }

                    FolderItem itemData = null;

                    using (IDataReader dbReader = m_DB.ExecuteReader(cmd))
                   {
                    // Add all the folders
                    while (dbReader.Read())
                    {
                        // A failure to copy any row is logged and rethrown, so one bad row aborts
                        // the whole listing. The using block still disposes the reader.
                        try
                        {
                            // Retrieves information like name, id
                            itemData = Utilities.CopyFolderDataFromReader(dbReader);
                            childList.Add(itemData);
                        }
                        catch (Exception ex)
                        {
                            FileLogger.WriteMessage(ex.Message + " Children property");
                            throw;
                        }
                    }
                    dbReader.Close();
                    }
                    // Second query: content items in the folder, filtered by the folder's content
                    // language as well as by user and token.
                    cmd = m_DB.GetStoredProcCommand(Utilities.SPGetContentForFolderId);                    
                    m_DB.AddInParameter(cmd, "inFolderID", DbType.Int64, folderID);
                    m_DB.AddInParameter(cmd, "inUserId", DbType.Int64, userData.UserId);
                    m_DB.AddInParameter(cmd, "inLoginToken", DbType.Int32, userData.UniqueId);
                    m_DB.AddInParameter(cmd, "inLanguageId", DbType.Int32, this.ContentLanguage);

                    using (IDataReader dbReader = m_DB.ExecuteReader(cmd))
                  {
                    while (dbReader.Read())
                    {
                        try
                        {
                            // Retrieves information like name, id
                            itemData = Utilities.CopyContentDataFromReader(dbReader, "");
                            childList.Add(itemData);
                        }
                        catch (Exception ex)
                        {
                            FileLogger.WriteMessage(ex.Message + " Children property");
                            throw;
                        }
                    }
                    dbReader.Close();
                    }
                    // Third query: lock-null placeholders for the folder. It takes only the folder
                    // id, with no user or token.
                    cmd = m_DB.GetStoredProcCommand(Utilities.SPGetLocksForId);                    
                   m_DB.AddInParameter(cmd, "inFolderID", DbType.Int64, folderID);
                    using (IDataReader dbReader = m_DB.ExecuteReader(cmd))
                   {
                    // Add all the items with a lock
                    while (dbReader.Read())
                    {
                        try
                        {
                            // Retrieves information like name, id
                            itemData = Utilities.CopyLockDataFromReader(dbReader);
                            childList.Add(itemData);
                        }
                        catch (Exception ex)
                        {
                            FileLogger.WriteMessage(ex.Message + " Children property");
                            throw;
                        }
                    }
                    dbReader.Close();
                    }
                }//End of if statement for folder ID long value

                // Converts rows in query order: folders, then content, then lock-nulls. Any other
                // ItemType is dropped. Resources and lock-nulls get Path + Name and folders get a
                // trailing slash, so under Path "/docs/" a file "a.pdf" becomes "/docs/a.pdf" and
                // a folder "sub" becomes "/docs/sub/".
                foreach (FolderItem currentItem in childList)
                {
                    switch (currentItem.Type)
                    {
                        case ItemType.Resource:
                            {
                                items.Add(new EkDavResource(
                                    currentItem.Id,
                                    currentItem.Name,
                                    this.Path + currentItem.Name,
                                    currentItem.DateCreated,
                                    currentItem.DateModified,
                                    this.UserId,
                                    this.LoginToken,
                                    this.ContentLanguage,
                                    this.TaxonomyId,
                                    this.ContentId,
                                    this.IsInWorkArea,
                                    currentItem.ContentStatus));
                                break;
                            }
                        case ItemType.Folder:
                            {
                                items.Add(new EkDavFolder(
                                    currentItem.Id,
                                    currentItem.Name,
                                    this.Path + currentItem.Name + "/",
                                    currentItem.DateCreated,
                                    currentItem.DateModified,
                                    this.UserId,
                                    this.LoginToken,
                                    this.ContentLanguage,
                                    this.TaxonomyId,
                                    this.ContentId,
                                    this.IsInWorkArea));
                                break;
                            }
                        case ItemType.LockNull:
                            {
                                items.Add(new EkDavLockNull(
                                    currentItem.Id,
                                    currentItem.Name,
                                    this.Path + currentItem.Name,
                                    currentItem.DateCreated,
                                    currentItem.DateModified,
                                    this.UserId,
                                    this.LoginToken,
                                    this.ContentLanguage,
                                    this.TaxonomyId,
                                    this.ContentId,
                                    this.IsInWorkArea));
                                break;
                            }

                    }
                }
                return items.ToArray();
            }
        }

        /// <summary>
        /// Scans the asset super types for a TypeId between 100 and 1099 inclusive whose PluginType
        /// is "*". The loop never breaks, so the last match wins: types 101 "pdf", 102 "*" and 105
        /// "*" yield 105. It throws when the type list is null or nothing matches.
        /// </summary>
        private int GetAddMultiType()
        {
            int addMultiType = -1;
            Jallavik.Cms.AssetInfoData[] retData = ApplicationAPI.EkContentRef.GetAssetSuperTypes();
            if (retData != null) {
                // Handle multiple types with the '*' value.
                for(int i = 0; i < retData.Length; i++)
                {
                    if(100 <= retData[i].TypeId && retData[i].TypeId <=1099 && "*" == retData[i].PluginType)
                    {
                        addMultiType = retData[i].TypeId;
                    }
                }
            }
            else {
                throw (new Exception("No registration information found. Please register an Asset Management Server"));
            }

            if (addMultiType == -1) {
                throw (new Exception("No registration information found. Please ensure you have registered with Asset Management Server"));
            }

            return addMultiType;
        }

        /// <summary>
        /// Handles an upload into this folder. The lock check comes first, then image validation,
        /// user resolution and ApplicationAPI setup. After that the upload goes to the library,
        /// HTML or asset branch. Every exception raised inside is logged and turned into a
        /// FailedDependencyResponse, while a failed user lookup returns null instead of a response.
        /// </summary>
        public EkDAVResponse CreateResource(string name, Stream content, string contentType)
        {
            try {
             // Without the lock token the client gets a locked response before any data is read.
             if (!this.ClientHasToken)
             {
                return new LockedResponse();         
             }
             // For images, the whole upload is copied into memory and checked. Both streams are
             // rewound, so the content stream must be seekable. A corrupt image throws, which the
             // outer catch turns into FailedDependency.
             bool isImageAsset = ConfigManager.IsImageAsset(ConfigManager.GetExtensionFromName(name));
             Stream tempstream;                   
             if (isImageAsset)
             {
                  tempstream = new MemoryStream();
                  content.Position = 0;
                  content.CopyTo(tempstream);
                  content.Position = 0;
                  tempstream.Position = 0;

                 if (!Jallavik.Cms.Common.EkFunctions.isImageStreamValid(tempstream))
                 {
                     throw (new Exception("The image is corrupted or not in correct format."));
                 }
             }
             // The length decides whether the asset branch writes anything. With zero bytes, no
             // asset and no CMS content are created, and contId stays -1.
             long ContentLength = content.Length;
             bool notNewContent = false;

            //If we have obtained valid folder item then that means that we can create the item
            //Create the item by making calls to CMS API

            Jallavik.ASM.EkDavProtocol.AuthenicateUserData userData = null;
                if (this.UserId == -1 && EkFunctions.IsContextValid()) {
                userData = EkDavCore.GetAuthInfo(HttpContext.Current.User.Identity.Name);
            } else {
                userData = EkDavCore.GetAuthInfo(this.UserId, this.LoginToken, this.ContentLanguage);
            }
            if (userData==null)
            {
                // This path returns null, not a response object.
                return null;
            }
            // A fresh GUID is the asset id for new items. The lines below may replace it with the
            // asset id already stored for ContentId.
            String assetId=  Guid.NewGuid().ToString();


            // Configures the shared ApplicationAPI for this user. SitePath keeps exactly one
            // trailing slash: an application path "/site" gives "/site/", and "/" gives "/".
            // SiteId is SitePath + "," + UniqueId, for example "/site/,7".
            ApplicationAPI.UserId = userData.UserId;
                
                if (EkFunctions.IsContextValid())
            {
                ApplicationAPI.SitePath = HttpContext.Current.Request.ApplicationPath.TrimEnd(new char[] { '/' }) + "/";
            }
            ApplicationAPI.SiteId = ApplicationAPI.SitePath + "," + userData.UniqueId;
            ApplicationAPI.ContentLanguage = this.ContentLanguage;
            ApplicationAPI.RequestInformationRef.ContentLanguage = this.ContentLanguage;
            ApplicationAPI.SitePreview = 0;
            // A ContentId other than -1 means the upload targets an existing content item, so its
            // stored asset id is reused.
            if (ContentId != -1)
            {
                    // if this item is already in place, use its saved asset id
                    // instead of the new one
                    assetId = ApplicationAPI.EkContentRef.GetAssetIDForContentID(ContentId,ContentLanguage);
            }

          // If the existing content has no stored asset id, a new GUID is issued and notNewContent
          // is set. The asset branch then adds content under the existing ContentId instead of
          // updating it.
          if (assetId.Length == 0 && ContentId > 0)
          {
                // Fail Safe incase reserved asset id is not used for content.

             assetId = Guid.NewGuid().ToString();
             notNewContent = true;
          }


          long contId = -1;

          string ext = ConfigManager.GetExtensionFromName(name);
          // CreateHtmlContent and UpdateHtmlContent store the UTC time under this per-user key.
          // Its presence is what routes later uploads into "_files/" folders to the library
          // branch.
          string firstTimeHtmlUploadKey = string.Format("UploadedHTML_{0}_{1}", UserId, LoginToken);
          object firstTimeHtml = null;

          if (EkFunctions.IsContextValid())
          {
                firstTimeHtml = HttpContext.Current.ApplicationInstance.Context.Cache[firstTimeHtmlUploadKey];
          }

                // Removes the flag when the Minutes component of the elapsed time is greater than
                // 3. The cache insert also gives the entry a 3-minute absolute expiry.
                if (firstTimeHtml!=null)
                {
                    DateTime CurrentTime = DateTime.UtcNow;
                    TimeSpan diffTime = CurrentTime.Subtract((DateTime)firstTimeHtml);

					
                    if (diffTime.Minutes > 3 && EkFunctions.IsContextValid())
                        HttpContext.Current.ApplicationInstance.Context.Cache.Remove(firstTimeHtmlUploadKey);
                }

                // Library branch: taken when the HTML-upload flag is still cached and this
                // folder's path ends in "_files/", compared case-insensitively.
                if (EkFunctions.IsContextValid() &&
                    ((HttpContext.Current.ApplicationInstance.Context.Cache[firstTimeHtmlUploadKey] != null) &&
                     (this.Path.EndsWith("_files/", StringComparison.CurrentCultureIgnoreCase))))
          {//This is Library

            EkLibrary lib = ApplicationAPI.EkLibraryRef;
				Collection libConfigData = lib.GetLibrarySettingsv2_0();
				string path = "";
				string libRoot = "";

            // The library root is chosen by file type. The target is root + folder path (spaces
            // become underscores) + name. For example, root "/uploadedimages", Path "/My
            // Docs/page_files/" and name "a.png" give "/uploadedimages/My Docs/page_files/a.png"
            // with "My Docs" written as "My_Docs".
            if (isImageAsset)
            {
                libRoot = string.Format("{0}", libConfigData["ImageRoot"]);
                path = string.Format("{0}{1}{2}", libConfigData["ImageRoot"], this.Path.Replace(" ","_"), name);
                
            }
            else
            {
                libRoot = string.Format("{0}", libConfigData["FileRoot"]);
                path = string.Format("{0}{1}{2}", libConfigData["FileRoot"], this.Path.Replace(" ", "_"), name);
            }

            // Both paths are made physical and checked with IsPathUnderFolder. A name that
            // resolves outside the library root, for example through "..", throws before any file
            // is written.
            string OutputPath = string.Format("{0}{1}", Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath(), path);
            string libRootPath = string.Format("{0}{1}", Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath(), libRoot);
            if (!IsPathUnderFolder(OutputPath, libRootPath))
            {
                throw (new Exception("The file name is not valid for the library."));
            }
            // Writes the upload through the storage client to the physical path just checked.
            CopyStream(OutputPath, content);

            // The folder ID must be numeric here. Convert.ToInt64 throws otherwise, and the outer
            // catch returns FailedDependency.
            long lParentID = System.Convert.ToInt64(this.ID);

            // Builds the keyed Collection that the library API reads. LibraryID -1 and an empty
            // ContentId describe a new library entry.
            Collection libraryitem = new Collection();
            libraryitem.Add(lParentID, "ParentID", null, null);
            if (ConfigManager.IsImageAsset(ConfigManager.GetExtensionFromName(name)))
            {
                libraryitem.Add("images", "LibraryType", null, null);
            }
            else
            {
                libraryitem.Add("files", "LibraryType", null, null);
            }
            libraryitem.Add(name, "LibraryTitle", null, null);
            libraryitem.Add(path, "LibraryFileName", null, null);
            libraryitem.Add("", "ContentId", null, null);
            libraryitem.Add(-1, "LibraryID", null, null);
            libraryitem.Add(UserId, "UserId", null, null);
                libraryitem.Add(ContentLanguage, "ContentLanguage", null, null);

            // Looks up an existing library item with the same title under this parent. None found
            // means add; otherwise the found item is flagged with UpdateLibData and updated in
            // place.
            Collection libItem = ApplicationAPI.EkLibraryRef.GetChildLibraryItemByTitlev2_0(libraryitem, UserId, -1);
            if (libItem == null || libItem.Count == 0)
            {
                ApplicationAPI.EkLibraryRef.AddLibraryItemv2_0(libraryitem, UserId, -1);
            }
            else
            {
                libItem.Add(1, "UpdateLibData", null, null);
                ApplicationAPI.EkLibraryRef.UpdateLibraryItemByIDv2_0(libItem, UserId, -1);
            }

            // Content Id should always be zero whne dealing with the library
            contId = 0;
          }
                else if ((string.Compare(ext, "HTM", true) == 0) || (string.Compare(ext, "HTML", true) == 0)) {
                // check if uploading new html content or updating existing html file
                ContentData cdata = ApplicationAPI.EkContentRef.GetContentByTitle(name.Replace(".html", "").Replace(".htm", ""), Convert.ToInt64(this.ID));
                // HTML branch, chosen by a case-insensitive "HTM" or "HTML" extension. The title
                // lookup strips ".html" and then ".htm" with case-sensitive Replace: "page.html"
                // becomes "page", but "PAGE.HTML" stays unchanged. No match creates content; a
                // match updates it and returns that item's id.
                if (cdata == null)
                {
                    contId = CreateHtmlContent(
                        assetId,
                        name,
                        content,
                        userData.UserName,
                        userData.UserId);
                }
                else {
                    UpdateHtmlContent(
                        cdata.Id,
                        name,
                        content,
                        userData.UserName,
                        userData.UserId);
                    contId = cdata.Id;
                }
          }
          else
          {
            //First Create the actual asset
            if (ContentLength > 0)
            {
                // Asset branch. A temporary resource whose id is the asset id writes the bytes
                // through WriteContent. This only happens for non-empty uploads.
                EkDavResource tempAsset = new EkDavResource(
                                        assetId,
                                        name,
                                        this.Path,
                                        DateTime.UtcNow,
                                        DateTime.UtcNow,
                                        this.UserId,
                                        this.LoginToken,
                                        this.ContentLanguage,
                                        this.TaxonomyId,
                                        this.ContentId,
                                        this.IsInWorkArea,
                                        "L");

                tempAsset.WriteContent(assetId, name, content, contentType);
            }

            PhotoGalleryMetadata photoMetaData = null;
            
                // Image post-processing needs the written file at WebSharePath + name + assetId. A
                // relative WebSharePath is resolved against the application's physical path first.
                if (ContentLength > 0 && ConfigManager.IsImageAsset(ConfigManager.GetExtensionFromName(name)))
              {
                  string wsharepath = DocumentManagerData.Instance.WebSharePath;
                  // This might be a relative path:
                  if (!System.IO.Path.IsPathRooted(wsharepath))
                      wsharepath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() + wsharepath;

                  String fileName = wsharepath + name + assetId;

                  // Applies the same containment check to name, so a name that climbs out of the
                  // web share throws before any copy.
                  if (!IsPathUnderFolder(wsharepath + name, wsharepath))
                  {
                      throw (new Exception("The file name is not valid."));
                  }

                  // Gallery metadata comes from MemoryCache (see FillImageGalleryMetadata) and may
                  // be null. Resizing runs only when it supplies a width greater than zero.
                  photoMetaData = FillImageGalleryMetadata();

                  //make a copy of the file with a filename prefix of orig_ 
                  Jallavik.Storage.StorageClient.Context.File.Copy(wsharepath + name + assetId, wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name), true);
                  // before perform the resizing operation so that it needs to
                  //available for the unit tests which operate on the original file
                  if (photoMetaData != null && photoMetaData.Width > 0)
                  {
                      // The "orig_" copy was made before this call, so it keeps the unresized
                      // image.
                      DoImageProcessing(fileName, photoMetaData, assetId);
                  }
              }

            //if we arrived here then we are fairly confident the resource was added
              string teaser = "";
              // The gallery description, when non-empty, becomes the content teaser. Otherwise the
              // teaser stays empty.
              if (ContentLength > 0 && photoMetaData != null && photoMetaData.Description != "")
              {
                  teaser = photoMetaData.Description;
              }

              // Chooses the CMS action for non-empty uploads. ContentId 42 with a stored asset id
              // gives Update with publish. ContentId 42 without a stored asset id (notNewContent)
              // gives Add under id 42. ContentId -1 gives Add of new content with publish.
              // Zero-length uploads reach none of these, and contId stays -1.
              if (ContentLength > 0 && ContentId != -1 && !notNewContent)
              {
                  contId = CreateCmsContent(name, contentType, assetId, userData, ContentAction.Update,
                      photoMetaData, teaser, true);
              }
              else if (ContentLength > 0 && !notNewContent)
              {
                  contId = CreateCmsContent(name, contentType, assetId, userData, ContentAction.Add, 
                      photoMetaData, teaser, true);
              }
              else if (ContentLength > 0 && notNewContent != false)
              {
                  contId = CreateCmsContent(name, contentType, assetId, userData, ContentAction.Add, 
                      photoMetaData, teaser, true, ContentId);
              }
              else if (ContentLength > 0 && ContentId == -1 && !notNewContent)
              {
                  contId = CreateCmsContent(name, contentType, assetId, userData, ContentAction.Add, 
                      photoMetaData, teaser, false);
              }
              else if (ContentLength > 0 &&(ContentId == -1) )  
              {
                  if (notNewContent)
                  {
                      contId = CreateCmsContent(name, contentType, assetId, userData, ContentAction.Add, photoMetaData, teaser, false, ContentId);
                  }
              }
          }
          
                // For work-area uploads that produced content, the "#CU#" entry for this user is
                // dropped. "contId#name#;#CD#;" is then appended to the "#CD#" string, which is
                // kept for 10 minutes; for example, id 55 and "a.pdf" append "55#a.pdf#;#CD#;".
                if (contId!=-1 && IsInWorkArea && (0 < ContentLength))
                {
                    string docName = name;
                    string folderUserKey = string.Format("{0}_{1}#CU#;", this.UserId, this.LoginToken);

                    if (MemoryCache.Default.Contains(folderUserKey))
                    {
                        MemoryCache.Default.Remove(folderUserKey);
                    }

                    string docUserKey = string.Format("{0}_{1}#CD#;", this.UserId, this.LoginToken);
                    String docList = (String)MemoryCache.Default[docUserKey];
                    
                    if (docList == null)
                    {
                        docList = "";
                    }

                    docList += string.Format("{0}#{1}#;{2}", contId, docName, @"#CD#;");
                    MemoryCache.Default.Set(docUserKey, docList, new CacheItemPolicy { AbsoluteExpiration = DateTime.UtcNow.AddMinutes(10) });
                }

                // Carries the resulting id: 0 for the library, the HTML content id, the asset
                // content id, or -1 when nothing was created.
                return new CreatedResponse(contId);
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " CreateResource Name = " + name);
                return new FailedDependencyResponse();
            }

        }

        /// <summary>
        /// Rebuilds the thumbnail for an "orig_" image file. If the path is missing, the whole path
        /// is lowercased and its "\assets\" segment is swapped for "\privateassets\". The thumbnail
        /// name drops "orig_" and turns .gif into .png, so "c:\web\assets\12\orig_abc.gif" gives
        /// "c:\web\assets\12\thumb_abc.png".
        /// </summary>
        private void GenerateThumbNailFromImage(string sourcepath)
        {
            // WebSharePath may not be absolute.
            if (!Jallavik.Storage.StorageClient.Context.File.Exists(sourcepath))
            {
                sourcepath = sourcepath.ToLower().Replace("\\assets\\", "\\privateassets\\");
            }

            if (Jallavik.Storage.StorageClient.Context.File.Exists(sourcepath))
            {
                // Fixed to true, so the thumbnail is always deleted and regenerated, whether or
                // not it already exists.
                bool forcethumbs = true;

                string filename = System.IO.Path.GetFileName(sourcepath);
                string extension = System.IO.Path.GetExtension(sourcepath).ToLower();

                if (extension == ".gif")
                {
                    extension = ".png";
                }

                string thumbpath = System.IO.Path.GetDirectoryName(sourcepath) + "\\thumb_" + System.IO.Path.GetFileNameWithoutExtension(sourcepath).Replace("orig_", "") + extension;

                if (forcethumbs || (!forcethumbs && !Jallavik.Storage.StorageClient.Context.File.Exists(thumbpath)))
                {
                    if (Jallavik.Storage.StorageClient.Context.File.Exists(thumbpath))
                    {
                        Jallavik.Storage.StorageClient.Context.File.Delete(thumbpath);
                    }

                    Jallavik.Storage.StorageClient.Context.File.CreateThumbnail(
                        sourcepath,
                        thumbpath,
                        -1,
                        -1);
                }
            }
        }

        /// <summary>
        /// Resolves both paths with GetFullPath, so ".." segments are collapsed before comparing.
        /// Adding the separator keeps "C:\lib" from matching "C:\library\x". For example,
        /// "C:\site\files\..\web.config" resolves to "C:\site\web.config" and is rejected for the
        /// root "C:\site\files". The comparison ignores case.
        /// </summary>
        private static bool IsPathUnderFolder(string fullPath, string baseFolder)
        {
            string root = System.IO.Path.GetFullPath(baseFolder);
            if (!root.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
            {
                root += System.IO.Path.DirectorySeparatorChar;
            }
            string target = System.IO.Path.GetFullPath(fullPath);
            return target.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Uploads the stream to the destination through the storage client. The stream position is
        /// not changed here.
        /// </summary>
        private void CopyStream(String destFileName, Stream content)
        {

            StorageClient.Context.File.UploadStream(content, destFileName);

        }

        /// <summary>
        /// Resizes an uploaded image in place. Removing assetId from the name gives a working copy,
        /// for example "...\photo.jpg&lt;assetId&gt;" becomes "...\photo.jpg". The resizer modifies
        /// that copy using the metadata width and height, and the result is copied back and the
        /// copy deleted. Errors are logged and swallowed, so the upload continues with the
        /// unresized file.
        /// </summary>
        public void DoImageProcessing(String fileName, PhotoGalleryMetadata metaInfo, String assetId)
        {
            try
            {
                string orgFileName = fileName.Replace(assetId, "");                
                //copy the new file from websync to orig file.
                Jallavik.Storage.StorageClient.Context.File.Copy(fileName, orgFileName, true);

                ImageGalleryInterop.CImageResizerClass imageResize = new ImageGalleryInterop.CImageResizerClass();
                imageResize.ModifyImageFile(
                    orgFileName,
                    metaInfo.Width,
                    metaInfo.Height,
                    -1,
                    thumbnailWidth);//could be input argument.

                //Copy  back the new resized file from orig  to public asset folder
                Jallavik.Storage.StorageClient.Context.File.Copy(orgFileName, fileName, true);

                Jallavik.Storage.StorageClient.Context.File.Delete(orgFileName);            
               

            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " Method = DoImageProcessesing");
            }
        }

        /// <summary>
        /// Reads a string array cached under "{UserId}_{LoginToken}_MapMeta". It returns null when
        /// the key is absent, when no metadata type is named "mapaddress" (any case), or when an
        /// exception occurs. Otherwise it returns an object carrying that type's id.
        /// </summary>
        public Jallavik.ASM.BrameRia.PhotoGalleryMetadata FillImageGalleryMetadata()
        {

            PhotoGalleryMetadata metaData;
            try
            {
                metaData = new PhotoGalleryMetadata();
                string imgMetaKey = string.Format("{0}_{1}_MapMeta", this.UserId, this.LoginToken);
                if (MemoryCache.Default[imgMetaKey] != null)
                {
                    string[] imgMeta = (string[])MemoryCache.Default[imgMetaKey];
                    if (imgMeta != null)
                    {
                        // Needs at least four entries: width, height, map address and description.
                        // A width or height of 0 or -1 is ignored, and so is an unparseable one
                        // because TryParse yields 0. With fewer entries the fields keep their
                        // defaults, but the type lookup below still runs.
                        if (imgMeta.Length > 3)
                        {
                            int val;
                            int.TryParse(imgMeta[0], out val);
                            if (val != -1 && val != 0)
                                metaData.Width = val;
                            int.TryParse(imgMeta[1], out val);
                            if (val != -1 && val != 0)
                                metaData.Height = val;
                            metaData.MapAddress = imgMeta[2];
                            metaData.Description = imgMeta[3];
                        }
                        long metaId = 0;
                        ContentMetaData[] metaTypes = MetaDataAPI.GetMetaDataTypes("Name");
                        foreach (ContentMetaData metaDataType in metaTypes)
                        {
                            if (metaDataType.Name.ToLower() == "mapaddress")
                            {
                                metaId = metaDataType.Id;
                                metaData.MetaTypeId = metaId;
                                break;
                            }
                        }
                        if (metaId == 0)
                        {
                            return null;
                        }
                    }
                    else
                    {
                        return metaData;
                    }
                }
                else
                {
                    return null;
                }

            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " Method = FillImageGalleryMetaData");
                return null;
            }

            return metaData;
        }

        // Retrieve the folder item for query purposes.
        private FolderItem GetFolderItem(long user_id, int user_uniqueID)
        {
            // Resolves this folder's database row. A path containing "_ektid_" is looked up by the
            // id that follows it; any other path is looked up by name. The id lookup returns null
            // when no row exists, while the path lookup throws.
            FolderItem folderData = null;
            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database m_DB = factory.CreateDefault();

            // Appends Name when the path does not already contain "/" + Name, so Path "/docs/"
            // with Name "sub" becomes "/docs/sub/". Contains also accepts "/subfolder/" for Name
            // "sub".
            string sPath = this.Path;
            if (!sPath.Contains("/" + this.Name))
            {
                // This is necessary b/c some of the EkDavFolder instances that
                // are created are done with "item" domain URLs that have an extra element ".."
                // prepended.
                // For now - appending folder name if not contained in path during
                // creating EkDavFolder item, and making sure the logic stays for here for now.
                sPath = sPath + this.Name + "/";
            }

            // Tests Path, not sPath. Trailing slashes are trimmed and everything after "_ektid_"
            // is parsed as the id, so "/x/pub_ektid_77/" gives 77. A non-numeric tail makes
            // Convert.ToInt64 throw.
            if (Path.IndexOf("_ektid_") >= 0)
            {
                string temp = Path;
                temp = temp.TrimEnd(new char[] { '/' });

                // Remove any foldering mapping that has happened as a result of publishing
                // the folder.
                string folderId = temp.Substring(temp.IndexOf("_ektid_") + "_ektid_".Length);
                DbCommand cmd = m_DB.GetStoredProcCommand(Utilities.SPGetFolders);                
                m_DB.AddInParameter(cmd, "inFolderId", DbType.Int64, Convert.ToInt64(folderId));
                m_DB.AddInParameter(cmd, "inUserId", DbType.Int64, user_id);
                m_DB.AddInParameter(cmd, "inLoginToken", DbType.Int32, user_uniqueID);
                m_DB.AddInParameter(cmd, "inWorkarea", DbType.Int32, this.IsInWorkArea);
                using (IDataReader dbReader = m_DB.ExecuteReader(cmd))
               {
                    if (dbReader.Read())
                    {
                        // Retrieves information like name, id
                        folderData = Utilities.CopyFolderDataFromReader(dbReader);
                    }
                    dbReader.Close();
                }                
            }
            else
            {
                // Path lookup: slashes become backslashes and the trailing one is removed before
                // normalizing, so "/docs/sub/" is passed as "\docs\sub".
                DbCommand cmd = m_DB.GetStoredProcCommand(Utilities.SPGetFolderNamesForPath);                
                m_DB.AddInParameter(cmd, "inFolderPath", DbType.String, Utilities.NormalizeData(sPath.Replace("/", "\\").TrimEnd(new char[] { '\\' })));
                m_DB.AddInParameter(cmd, "inUserId", DbType.Int64, user_id);
                m_DB.AddInParameter(cmd, "inLoginToken", DbType.Int32, user_uniqueID);

                using (IDataReader dbReader = m_DB.ExecuteReader(cmd))
                 {
                    if (dbReader.Read())
                    {
                        // Retrieves information like name, id
                        folderData = Utilities.CopyFolderDataFromReader(dbReader);
                    }
                    else
                    {
                        dbReader.Close();
                        throw new Exception("Folder requested doesn't exist in the system");
                    }
                    dbReader.Close();
                    }
            }
            return folderData;
        }

        /// <summary>
        /// Convenience overload. Passing -1 means no explicit content id is added when new content
        /// is created.
        /// </summary>
        public long CreateCmsContent(String name
            , String contentType
            , String assetId
            , ASM.EkDavProtocol.AuthenicateUserData userData
            , ContentAction action
            , PhotoGalleryMetadata metaInfo
            , String contentTeaser
            , bool isPublish)
        {
            return CreateCmsContent(name, contentType, assetId, userData, action, metaInfo, contentTeaser, isPublish, -1);
        }

        /// <summary>
        /// Creates or updates CMS content for an asset. Replace and Update read the existing
        /// content by asset id and save over it. Every other action builds a new content record and
        /// adds it with AddMultiContent, then copies folder subscriptions onto it. For images, each
        /// path moves the "orig_" file into the folder's asset directory and builds a thumbnail. It
        /// returns the content id and throws on failure.
        /// </summary>
        public long CreateCmsContent(String name
            , String contentType
            , String assetId
            , ASM.EkDavProtocol.AuthenicateUserData userData
            , ContentAction action
            , PhotoGalleryMetadata metaInfo
            , String contentTeaser
            , bool isPublish
            , long contentId)
        {
            bool isPrivate = false;

            // An empty content type, or "application/Mozilla", is replaced by the MIME type for
            // the file extension.
            if ((contentType == "") || (contentType == "application/Mozilla"))
            {
                contentType = ConfigManager.GetMimeTypeForExt(ConfigManager.GetExtensionFromName(name));
            }

            FolderItem folderData = this.GetFolderItem(userData.UserId, userData.UniqueId);

            Jallavik.Cms.DataIO.EkContentRW dataIO = new Jallavik.Cms.DataIO.EkContentRW(ApplicationAPI.RequestInformationRef);

            // Called for every action, so an unregistered asset server makes updates fail too, not
            // only adds.
            int addMultiType = this.GetAddMultiType();

            Collection result = new Collection();
            Collection contentData = new Collection();
            Collection metaInfoCollection = new Collection();
            long contId = -1;
            // Update and Replace start from the stored content: the content id comes from the
            // asset id, and the existing fields are copied into contentData. The metadata entry
            // array holds "" at [0], the type id at [1], the content id at [2] and the map address
            // at [3].
            if (action == ContentAction.Replace || action == ContentAction.Update )
            {
                contId = ApplicationAPI.EkContentRef.GetContentIDForAssetID(assetId);
                result = ApplicationAPI.EkContentRef.GetContentByIDv2_0(contId);                
                isPrivate = (Convert.ToInt32(result["PrivateContent"]) == 0) ? false : true;
                metaInfoCollection = new Collection();
                string[] imginfokey = new string[4];
                if (metaInfo != null)
                {
                    imginfokey[0] = "";
                    imginfokey[1] = metaInfo.MetaTypeId.ToString();
                    imginfokey[2] = contId.ToString(); 
                    imginfokey[3] = metaInfo.MapAddress;
                    
                }
                contentData.Add(result["ContentHtml"], "ContentHtml", null, null);
                contentData.Add(result["ContentType"], "ContentType", null, null);
                contentData.Add(result["ContentTitle"], "ContentTitle", null, null);
                contentData.Add(result["Comment"], "Comment", null, null);
                contentData.Add(result["ContentId"], "ContentId", null, null);
                contentData.Add(0, "CreateTask", null, null);   
                contentData.Add(0, "AddToCollectionType", null, null);

                if (result["ContentMetadata"] != null)
                {
                    metaInfoCollection = (Collection)result["ContentMetadata"];
                }

                // VB Collection.Add throws on a duplicate key, so any existing entry for this
                // metadata type is removed before the new one is added.
                if (metaInfo != null)
                {
                    if (EkFunctions.DoesKeyExist(metaInfoCollection, metaInfo.MetaTypeId.ToString()))
                    {
                        metaInfoCollection.Remove(metaInfo.MetaTypeId.ToString());
                    }
                    
                    metaInfoCollection.Add(imginfokey, metaInfo.MetaTypeId.ToString(), null, null);
                }
                contentData.Add(metaInfoCollection, "ContentMetadata", null, null);
               
                if (contentTeaser != "")
                {
                    contentData.Add(contentTeaser, "ContentTeaser", null, null);
                }
                else
                {
                    contentData.Add(result["ContentTeaser"], "ContentTeaser", null, null);
                }
                
                contentData.Add(0, "SearchText", null, null);
                contentData.Add(result["GoLive"], "GoLive", null, null);
                contentData.Add(result["EndDate"], "EndDate", null, null);
                contentData.Add(result["EndDateAction"], "EndDateAction", null, null);
                contentData.Add(true, "AddToQlink", null, null);
                contentData.Add(result["IsSearchable"], "IsSearchable", null, null);
                contentData.Add(false, "BatchProcess", null, null);

                // The extra MediaText field is added only for this stored content type value.
                if ((int)result["ContentType"] == 104)
                {
                    contentData.Add("", "MediaText", null, null);
                }
            }
            else
            {
                // New content: the fields start blank, and BatchProcess is true. The metadata
                // collection is empty here, so its single entry is keyed "1". It is added even
                // when metaInfo is null, in which case the array holds four nulls.
                contentData.Add("", "ContentHtml", null, null);
                contentData.Add("", "ContentTitle", null, null);
                contentData.Add("", "Comment", null, null);
                contentData.Add(true, "BatchProcess", null, null);
                metaInfoCollection = new Collection();
                string[] imginfokey = new string[4];
                if (metaInfo != null)
                {
                    imginfokey[0] = "";
                    imginfokey[1] = metaInfo.MetaTypeId.ToString();
                    imginfokey[2] = "";
                    imginfokey[3] = metaInfo.MapAddress;
                }
                metaInfoCollection.Add(imginfokey, (metaInfoCollection.Count + 1).ToString(), null, null);
                contentData.Add(metaInfoCollection, "ContentMetadata", null, null);
                contentData.Add(contentTeaser, "ContentTeaser", null, null);
                contentData.Add("", "GoLive", null, null);
                contentData.Add("", "EndDate", null, null);
                contentData.Add(true, "AddToQlink", null, null);
                contentData.Add(true, "IsSearchable", null, null);
                contentData.Add("", "AddToCollectionType", null, null);
                contentData.Add("", "MyCollection", null, null);
                // The type found by GetAddMultiType serves as both the content type and the asset
                // type. A single AssetData entry plus its id array describe the uploaded file.
                contentData.Add(addMultiType, "ContentType", null, null);
                Jallavik.Cms.Common.AssetData[] assetDataList = new AssetData[1];
                assetDataList[0] = new AssetData();
                assetDataList[0].FileExtension = ConfigManager.GetExtensionFromName(name);
                assetDataList[0].FileName = System.IO.Path.GetFileName(name);
                assetDataList[0].Id = assetId;
                assetDataList[0].MimeType = contentType;
                assetDataList[0].Type = addMultiType;
                assetDataList[0].Language = ContentLanguage;

                String[] assetIds = new String[1];
                assetIds[0] = assetDataList[0].Id;

                contentData.Add(assetIds, "AssetIds", null, null);
                contentData.Add(assetDataList, "AssetInfo", null, null);

            }

            // When the folder defines IscontentSearchable, that value replaces IsSearchable. The
            // old key is removed first because Collection keys must be unique.
            Collection folderDataCollection = dataIO.GetFolderInfov2_0(long.Parse(folderData.Id), false, false, false);                 

            if (EkFunctions.DoesKeyExist(folderDataCollection, "IscontentSearchable"))
            {
                if (EkFunctions.DoesKeyExist(contentData, "IsSearchable"))
                    contentData.Remove("IsSearchable");

                //content data template should be same as the current folder.
                contentData.Add(folderDataCollection["IscontentSearchable"], "IsSearchable", null, null);
            }

            // Update asset info for this document.
            contentData.Add(assetId, AssetInfoKeys[0], null, null);
            contentData.Add("", AssetInfoKeys[1], null, null);
            contentData.Add(System.IO.Path.GetFileName(name), AssetInfoKeys[2], null, null);
            contentData.Add(contentType, AssetInfoKeys[3], null, null);
            contentData.Add(System.IO.Path.GetExtension(name), AssetInfoKeys[4], null, null);
            // Asset details and the folder id are added last for all actions, keyed by
            // AssetInfoKeys.
            contentData.Add(ContentLanguage, "ContentLanguage", null, null);

            contentData.Add(folderData.Id, "FolderID", null, null);

            // Without an explicit taxonomy, a folder that requires metadata or taxonomy keeps the
            // item checked in rather than published. With a taxonomy set, that id is attached
            // below instead.
            if (this.TaxonomyId == -1)
            {
                // Determine if taxonomy is required.  If taxonomy is required, then keep in checkout state.
                if (ApplicationAPI.EkContentRef.DoesFolderRequireMetadataOrTaxonomy(System.Convert.ToInt64(this.ID), this.ContentLanguage))
                {
                    isPublish = false;
                }
            }


            // Non-image files also stay unpublished when manual aliasing is on and the target
            // folder requires an alias.
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings aliasSetting = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).Get();
            // Determine if page alias is required.
            if (EkFunctions.IsImage(System.IO.Path.GetExtension(name)) == false && aliasSetting.IsManualAliasingEnabled)
            {

                Jallavik.Cms.FolderData folderdata = this.ApplicationAPI.EkContentRef.GetFolderById((long.Parse(folderData.Id)));
                if (folderdata.AliasRequired == true)
                {
                    // If yes, then keep in checkout state.
                    isPublish = false;
                }
            }

            // The final Mode value carries the publish decision made above.
            if (isPublish)
            {
                contentData.Add("publish", "Mode", null, null);
            }
            else
            {
                contentData.Add("checkin", "Mode", null, null);
            }

            if (this.TaxonomyId != -1)
            {
                contentData.Add(this.TaxonomyId.ToString(), "Taxonomy", null, null);
            }

            // Replace: the item is checked out, saved and checked in with the file name as the
            // comment, then always submitted for publication, whatever isPublish says.
            if (action == ContentAction.Replace && (contId != -1))
            {
                contentData.Remove("ContentId");
                contentData.Add(contId, "ContentId", null, null);

                try
                {
                    this.ApplicationAPI.EkContentRef.CheckContentOutv2_0(contId);
                    this.ApplicationAPI.EkContentRef.SaveContentv2_0(contentData);
                    this.ApplicationAPI.EkContentRef.CheckIn(contId, System.IO.Path.GetFileName(name));
                    this.ApplicationAPI.EkContentRef.SubmitForPublicationv2_0(contId, long.Parse(folderData.Id), "");
                    // Moves "orig_{assetId}{ext}" from the web share into the folder's asset
                    // directory, creating the directory if needed. The directory is public or
                    // private depending on the content's PrivateContent flag. The thumbnail is
                    // then built from the moved file.
                    bool isImageAsset = ConfigManager.IsImageAsset(ConfigManager.GetExtensionFromName(name));
                    if (isImageAsset)
                    {
                        string relWebShare = "";
                        if (EkFunctions.IsContextValid())
                        {
                            // Internal ContentBlock paths work fine
                            relWebShare = Jallavik.Cms.WebSearch.Utils.GetFolderPathForID(System.Convert.ToInt64(this.ID), isPrivate, HttpContext.Current);
                        }
                        String sExt = relWebShare.Replace("/", "\\") + System.IO.Path.DirectorySeparatorChar;

                        string wsharepath = DocumentManagerData.Instance.WebSharePath;
                        // This might be a relative path:
                        if (!System.IO.Path.IsPathRooted(wsharepath))
                            wsharepath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() + wsharepath;
                        if (Jallavik.Storage.StorageClient.Context.File.Exists(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name)))
                        {
                            if (!Jallavik.Storage.StorageClient.Context.Directory.Exists(sExt))
                            {
                                Jallavik.Storage.StorageClient.Context.Directory.CreateDirectory(sExt);
                            }
                            Jallavik.Storage.StorageClient.Context.File.Copy(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name), sExt + "orig_" + assetId + System.IO.Path.GetExtension(name), true);
                            Jallavik.Storage.StorageClient.Context.File.Delete(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name));
                        }
                        GenerateThumbNailFromImage(sExt + "orig_" + assetId + System.IO.Path.GetExtension(name));
                    }
                }
                catch (Exception ex)
                {
                    FileLogger.WriteMessage(ex.Message + " Method = replace");
                    throw;
                }
                return contId;
            }

            // Update: the same save cycle with an empty check-in comment. Here submission for
            // publication happens only when isPublish is still true.
            if (action == ContentAction.Update && (contId != -1))
            {
                contentData.Remove("ContentId");
                contentData.Add(contId, "ContentId", null, null);

                try
                {
                    this.ApplicationAPI.EkContentRef.CheckContentOutv2_0(contId);
                    this.ApplicationAPI.EkContentRef.SaveContentv2_0(contentData);                    
                    this.ApplicationAPI.EkContentRef.CheckIn(contId, "");
                    if (isPublish == true)
                    {
                        this.ApplicationAPI.EkContentRef.SubmitForPublicationv2_0(contId, long.Parse(folderData.Id), "");
                    }
                    bool isImageAsset = ConfigManager.IsImageAsset(ConfigManager.GetExtensionFromName(name));
                    if (isImageAsset)
                    {
                        string relWebShare = "";
                        if (EkFunctions.IsContextValid())
                        {
                            // Internal ContentBlock paths work fine
                            relWebShare = Jallavik.Cms.WebSearch.Utils.GetFolderPathForID(System.Convert.ToInt64(this.ID), isPrivate, HttpContext.Current);
                        }
                        String sExt = relWebShare.Replace("/", "\\") + System.IO.Path.DirectorySeparatorChar;

                        string wsharepath = DocumentManagerData.Instance.WebSharePath;
                        // This might be a relative path:
                        if (!System.IO.Path.IsPathRooted(wsharepath))
                            wsharepath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() + wsharepath;
                        if (Jallavik.Storage.StorageClient.Context.File.Exists(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name)))
                        {
                            if (!Directory.Exists(sExt))
                            {
                                Directory.CreateDirectory(sExt);
                            }
                            Jallavik.Storage.StorageClient.Context.File.Copy(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name), sExt + "orig_" + assetId + System.IO.Path.GetExtension(name), true);
                            Jallavik.Storage.StorageClient.Context.File.Delete(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name));
                        }
                        GenerateThumbNailFromImage(sExt + "orig_" + assetId + System.IO.Path.GetExtension(name));
                    }
                }
                catch (Exception ex)
                {
                    FileLogger.WriteMessage(ex.Message + " Method = update");
                    throw;
                }

                return contId;
            }

            
            // Add path. A positive contentId (the notNewContent case in CreateResource) asks the
            // CMS to use that id for the new record.
            contentData.Add("", "CreateTask", null, null);
            if (contentId > 0)
            {
                contentData.Add(contentId, "ContentId", null, null);
            }

            ContentResponseData[] response;
            try
            {
                // Refreshes the request information on ApplicationAPI and on the content object,
                // so AddMultiContent runs as this user and site. ContentLanguage is taken from
                // ApplicationAPI, which CreateResource set from the folder.
                ApplicationAPI.UserId = userData.UserId;
                if (EkFunctions.IsContextValid())
                {
                    ApplicationAPI.SitePath = HttpContext.Current.Request.ApplicationPath.TrimEnd(new char[] { '/' }) + "/";
                }
                ApplicationAPI.SiteId = ApplicationAPI.SitePath + "," + userData.UniqueId;
                ApplicationAPI.RequestInformationRef.ContentLanguage = ApplicationAPI.ContentLanguage;
                ApplicationAPI.RequestInformationRef.UserId = userData.UserId; ;
                ApplicationAPI.RequestInformationRef.SitePath = ApplicationAPI.SitePath;
                ApplicationAPI.RequestInformationRef.UniqueId = userData.UniqueId;
                ApplicationAPI.SitePreview = 0;
                ApplicationAPI.EkContentRef.RequestInformation = ApplicationAPI.RequestInformationRef;
                // Only the first response is examined. A ContentId greater than zero means
                // success; otherwise its ErrorMessage is thrown.
                response = ApplicationAPI.EkContentRef.AddMultiContent(contentData);
                               
                if (response[0].ContentId > 0)
                {
                    SubscriptionPropertiesData folderSpd = new SubscriptionPropertiesData();
                    Collection folderSubscriptions = new Collection();
                    List<long> folderSubscriptionIds = new List<long>();
                    long thisFolder = long.Parse(folderData.Id);
                    long currentID = 0;
                    // Copies subscription settings to the new content. If the folder has no
                    // properties, or does not break inheritance, the properties of the folder it
                    // inherits from are used. BreakInheritance is then set true, so the content
                    // keeps its own copy. Errors are logged only, and the content stays created.
                    try
                    {
                        //update subscription properties on new content by copying inherited from current folder.
                        folderSpd = ConvertToSubscriptionProperties(this.ApplicationAPI.EkContentRef.GetSubscriptionPropertiesForFolder(thisFolder));
                        if ((thisFolder > 0 && folderSpd == null) || (folderSpd != null && folderSpd.BreakInheritance == false))
                        {
                            currentID = this.ApplicationAPI.EkContentRef.GetFolderInheritedFrom(thisFolder);
                            folderSpd = ConvertToSubscriptionProperties(this.ApplicationAPI.EkContentRef.GetSubscriptionPropertiesForFolder(currentID));
                        }
                        else
                        {
                            currentID = thisFolder;
                        }

                        if (folderSpd != null)
                        {
                            folderSpd.BreakInheritance = true;
                        }

                        folderSubscriptions = this.ApplicationAPI.EkContentRef.GetSubscriptionsForFolder(currentID);

                        if (folderSubscriptions.Count > 0)
                        {
                            //update subscription properties on new content
                            this.ApplicationAPI.EkContentRef.UpdateSubscriptionPropertiesForContent(response[0].ContentId, folderSpd);

                            // VB Collections are indexed from 1. Each subscription's "id" is
                            // collected so the same subscriptions can be attached to the content.
                            for (int cnt = 1; cnt <= folderSubscriptions.Count; cnt++)
                            {
                                Collection oneFolderSubscription = (Collection)folderSubscriptions[cnt];
                                folderSubscriptionIds.Add((long)oneFolderSubscription["id"]);
                            }
                            //update subscriptions on new content record
                            this.ApplicationAPI.EkContentRef.UpdateSubscriptionsForContent(response[0].ContentId, folderSubscriptionIds);
                            //notify users of subscriptions.
                            this.ApplicationAPI.EkContentRef.NotifySubscriptionSubsystem(response[0].ContentId);
                        }
                    }
                    catch (Exception ex)
                    {
                        EkException.LogException(ex);
                    }
                    finally
                    {
                        folderSpd = null;
                        folderSubscriptions = null;
                    }

                    // Re-reads the new content to learn whether it is private, which picks the
                    // asset directory used in the image move below.
                    result = ApplicationAPI.EkContentRef.GetContentByIDv2_0(response[0].ContentId);
                    isPrivate = (Convert.ToInt32(result["PrivateContent"]) == 0) ? false : true;
                    bool isImageAsset = ConfigManager.IsImageAsset(ConfigManager.GetExtensionFromName(name));
                    if (isImageAsset)
                    {
                        string relWebShare = "";
                        if (EkFunctions.IsContextValid())
                        {
                            // Internal ContentBlock paths work fine
                            relWebShare = Jallavik.Cms.WebSearch.Utils.GetFolderPathForID(System.Convert.ToInt64(this.ID), isPrivate, HttpContext.Current);
                        }
                        String sExt = relWebShare.Replace("/", "\\") + System.IO.Path.DirectorySeparatorChar;

                        string wsharepath = DocumentManagerData.Instance.WebSharePath;
                        // This might be a relative path:
                        if (!System.IO.Path.IsPathRooted(wsharepath))
                            wsharepath = Jallavik.ASM.AssetConfig.Utilities.UrlHelper.GetAppPhysicalPath() + wsharepath;
                        if (Jallavik.Storage.StorageClient.Context.File.Exists(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name)))
                        {
                            if (!Jallavik.Storage.StorageClient.Context.Directory.Exists(sExt))
                            {
                                Jallavik.Storage.StorageClient.Context.Directory.CreateDirectory(sExt);
                            }
                            Jallavik.Storage.StorageClient.Context.File.Copy(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name), sExt + "orig_" + assetId + System.IO.Path.GetExtension(name), true);
                            Jallavik.Storage.StorageClient.Context.File.Delete(wsharepath + "orig_" + assetId + System.IO.Path.GetExtension(name));
                        }
                        GenerateThumbNailFromImage(sExt + "orig_" + assetId + System.IO.Path.GetExtension(name));
                    }
                    return response[0].ContentId;
                }
                else
                {
                    throw new Exception("AddContent method failed, no content was added in to CMS system with exception " + response[0].ErrorMessage);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }

            
        }

        /// <summary>
        /// Parses the ';'-separated "value_string" by position. Index 0 is break inheritance, 1 the
        /// notification type name, 2 and 3 the flags, 4 to 8 strings, 9 to 12 numeric ids, and 14
        /// the unsubscribe id. An optional 16th field sets UseContentLink; with 15 fields it is 0.
        /// An empty collection returns null.
        /// </summary>
        private Jallavik.Cms.SubscriptionPropertiesData ConvertToSubscriptionProperties(Collection subProperties)
        {
            Jallavik.Cms.SubscriptionPropertiesData spd = null;
            string[] spdProperties = null;
            string properties = "";
            if (subProperties.Count > 0)
            {
                properties = subProperties["value_string"].ToString();
                spdProperties = properties.Split(new char[] { ';' });
                spd = new Jallavik.Cms.SubscriptionPropertiesData();

                spd.BreakInheritance = Convert.ToBoolean(spdProperties[0]);
                spd.NotificationType = (Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes)Enum.Parse(typeof(Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes), spdProperties[1].ToString());
                spd.SuspendNextNotification = Convert.ToBoolean(spdProperties[2]);
                spd.SendNextNotification = Convert.ToBoolean(spdProperties[3]);
                spd.Subject = System.Convert.ToString(spdProperties[4]);
                spd.URL = System.Convert.ToString(spdProperties[5]);
                spd.EmailFrom = System.Convert.ToString(spdProperties[6]);
                spd.FileLocation = System.Convert.ToString(spdProperties[7]);
                spd.WebLocation = System.Convert.ToString(spdProperties[8]);
                spd.OptOutID = System.Convert.ToInt64(spdProperties[9]);
                spd.DefaultMessageID = System.Convert.ToInt64(spdProperties[10]);
                spd.SummaryID = System.Convert.ToInt64(spdProperties[11]);
                spd.ContentID = System.Convert.ToInt64(spdProperties[12]);

                //See if contentid property was set, if so, get its title for ui purposes.
                if (spd.ContentID == -1)
                {
                    spd.UseContentTitle = "[[use current]]";
                }
                else if (spd.ContentID > 0)
                {
                    try
                    {
                        ContentData content = this.ApplicationAPI.EkContentRef.GetContentById(spd.ContentID, Jallavik.Cms.Content.EkContent.ContentResultType.Published);
                        if (content != null)
                        {
                            spd.UseContentTitle = content.Title;
                        }
                        else
                        {
                            spd.UseContentTitle = "";
                        }
                        content = null;
                    }
                    catch
                    {
                        spd.UseContentTitle = "";
                    }
                }
                else
                {
                    //no content was provided.
                    spd.UseContentTitle = "";
                }
                spd.UnsubscribeID = System.Convert.ToInt64(spdProperties[14]);
                if (spdProperties.Length == 16)
                {
                    spd.UseContentLink = int.Parse(spdProperties[15]);
                }
                else
                {
                    spd.UseContentLink = 0;
                }
            }
            else
            {
                //we'll return an empty folder subscription properties.
                spd = null;
            }

            return spd;
        }

        /// <summary>
        /// Creates a subfolder called name under the folder found for this Path. It returns
        /// CreatedResponse(-1) when the folder already exists or the parent is not found, and
        /// FailedDependency when any step throws.
        /// </summary>
        public EkDAVResponse CreateFolder(string name)
        {
            try
            {
                 if (!this.ClientHasToken)
                 {
                    return new LockedResponse();         
                 }
                

                Jallavik.ASM.EkDavProtocol.AuthenicateUserData userData = null;
                if (this.UserId == -1 && EkFunctions.IsContextValid())
                {
                    userData = EkDavCore.GetAuthInfo(HttpContext.Current.User.Identity.Name);
                }
                else
                {
                    userData = EkDavCore.GetAuthInfo(this.UserId, this.LoginToken, this.ContentLanguage);
                }
                if (userData == null)
                {
                    return null;
                }
                
                ApplicationAPI.UserId = userData.UserId;
                // Unlike CreateResource, this line reads HttpContext.Current without first calling
                // IsContextValid.
                ApplicationAPI.SitePath = HttpContext.Current.Request.ApplicationPath.TrimEnd(new char[] { '/' }) + "/";
                ApplicationAPI.SiteId = ApplicationAPI.SitePath + "," + userData.UniqueId;
                ApplicationAPI.ContentLanguage = this.ContentLanguage;
                ApplicationAPI.RequestInformationRef.ContentLanguage = this.ContentLanguage;
                ApplicationAPI.SitePreview = 0;

                // A scalar database function maps the backslash form of Path to a folder id. The
                // cast needs a bigint result; a null or other type throws, and the outer catch
                // turns that into FailedDependency.
                SqlConnection connection = new SqlConnection(ConnectionString);
                SqlCommand command;
                long SenderID = -1;
                try
                {
                    connection.Open();

                    command = connection.CreateCommand();
                    command.CommandText = "SELECT [dbo].[FindFolderId] (@Path)";
                    command.Parameters.Add("@Path", SqlDbType.VarChar);
                    command.Parameters["@Path"].Value = Path.Replace("/", "\\");
                    SenderID = (long)command.ExecuteScalar();
                }
                catch (Exception ex)
                {
                    FileLogger.WriteMessage(ex.Message + " EkDavFolder CreateFolder ");
                    throw ex;    
                }
                finally 
                {
                    connection.Close();
                }                

                // The folder is created only when the parent id was found and no sibling already
                // has this name. DoesFolderExistsWithName fills folderID for an existing folder.
                if(SenderID != -1)
                {
                    long folderID = 0;
                    if (!DoesFolderExistsWithName(name, SenderID, ref folderID))
                    {
                        // Populate content folder data structure
                        FolderInformation folderData = MakeFolderData(name, SenderID);
                        CreateFolder(ref folderData);
                    }

                    
                }

            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " CreateFolder Path = " + name); 
                return new FailedDependencyResponse();
            }
            
            // The BaseFolder should already be in place and as a result a location 
            // has been determiined for the new folder.

            return new CreatedResponse(-1);
        }

        // Populate the folder data
        private FolderInformation MakeFolderData(string folderName, long parentID)
        {
            // Sets only Name, Parent and a Description equal to the name. All other settings go to
            // the CMS at their defaults.
            return (new FolderInformation()
            {
                Description = folderName,
                Name = folderName,
                Parent = parentID
            });
        }

        // Make sure the folder doesn't already exist with the given name
        // returns false if it can be created, true if it's already created.
        private bool DoesFolderExistsWithName(string folderName, long parentID, ref long folderID)
        {
            // Asks the CMS whether a folder with this name exists under parentID. The ref folderID
            // receives the existing folder's id.
            EkContent content = ApplicationAPI.EkContentRef;

            if (content.DoesFolderExistsWithName(folderName, parentID, ref folderID))
            {
                return true;
            }
            return false;
        }

        // Create the folder
        private void CreateFolder(ref FolderInformation folderData)
        {
            // Builds the keyed Collection for AddContentFolderv2_0 from folderData, plus library
            // directories and load-balance paths. After creation, folderData.Path is set to the
            // path of the parent id read back from the collection. Errors are logged and rethrown.
            try
            {
                EkContent content = ApplicationAPI.EkContentRef;
                EkEnumeration.FolderType parentFolderType = content.GetFolderType(folderData.Parent);

                Collection folderDataCollection = new Collection();

                folderDataCollection.Add(folderData.Name, "FolderName", null, null);
                folderDataCollection.Add(folderData.Description, "FolderDescription", null, null);
                folderDataCollection.Add(folderData.Parent, "ParentID", null, null);
                folderDataCollection.Add(folderData.Template, "TemplateFileName", null, null);
                folderDataCollection.Add(folderData.Stylesheet, "StyleSheet", null, null);

                // The workarea folders seem to be community folders. So put in the collection.
                if (parentFolderType == EkEnumeration.FolderType.Community)
                {
                    // A new folder under a community folder is marked as a community folder too.
                    folderDataCollection.Add(true, "IsCommunityFolder", null, null);
                }
                
                // The image and file directories are mapped to physical paths, but only when an
                // HTTP context exists. Without one those keys are left out.
                Jallavik.Cms.Library.EkLibrary lib = ApplicationAPI.EkLibraryRef;
                Collection libData = lib.GetLibrarySettingsv2_0();
                string temp = (string)libData["ImageDirectory"];

                if (EkFunctions.IsContextValid())
                {
                    folderDataCollection.Add(HttpContext.Current.Server.MapPath(temp), "AbsImageDirectory", null, null);
                }
                
                temp = (string)libData["FileDirectory"];

                if (EkFunctions.IsContextValid())
                {
                    folderDataCollection.Add(HttpContext.Current.Server.MapPath(temp), "AbsFileDirectory", null, null);
                }
                libData = null;

                // Each image load-balance path is mapped to disk and stored under
                // "LoadBalanceImagePath_" plus the loop index. The final count key holds the
                // number of rows iterated.
                Collection lbData = lib.GetAllLBPaths("images");

                int index = 0;
                for (; index < lbData.Count; ++index)
                {
                    Collection lbRow = (Collection)lbData[index];

                    if (EkFunctions.IsContextValid())
                    {
                        folderDataCollection.Add(HttpContext.Current.Server.MapPath((string)lbRow["LoadBalancePath"]), "LoadBalanceImagePath_" + index, null, null);

                    }
                    lbRow = null;
                }
                lbData = null;

                folderDataCollection.Add(index, "LoadBalanceImageCount", null, null);

                // The same scheme runs for file load-balance paths, with the index reset to 0.
                lbData = lib.GetAllLBPaths("files");
                index = 0;

                for (; index < lbData.Count; ++index)
                {
                    Collection lbRow = (Collection)lbData[index];

                    if (EkFunctions.IsContextValid())
                    {
                        folderDataCollection.Add(HttpContext.Current.Server.MapPath((string)lbRow["LoadBalancePath"]), "LoadBalanceFilePath_" + index, null, null);
                    }
                    lbRow = null;
                }
                lbData = null;
                folderDataCollection.Add(index, "LoadBalanceFileCount", null, null);

                // XML Config Stuff
                
                if (folderData.XmlInherited)
                    folderDataCollection.Add(true, "XmlInherited", null, null);
                else
                    folderDataCollection.Add(false, "XmlInherited", null, null);

                folderDataCollection.Add(folderData.XmlConfiguration, "XmlConfiguration", null, null);

                // Auto Page Generation Stuff
                
                if (folderData.PublishPdfActive)
                {
                    folderDataCollection.Add(true, "PublishPdfActive", null, null);
                }
                else
                {
                    folderDataCollection.Add(false, "PublishPdfActive", null, null);
                }

                if (folderData.PublishHtmlActive)
                {
                    folderDataCollection.Add(true, "PublishHtmlActive", null, null);
                }
                else
                {
                    folderDataCollection.Add(false, "PublishHtmlActive", null, null);
                }

                // Sitemap settings are fixed to these values rather than taken from folderData.
                folderDataCollection.Add(1, "SitemapPathInherit", null, null);
                folderDataCollection.Add(0, "InheritSitemap", null, null);

                // Inherit Flag Stuff
                folderDataCollection.Add(folderData.InheritFlag, "InheritFlag", null, null);
                folderDataCollection.Add(folderData.InheritAlias, "InheritAlias", null, null);

                // Searchable Flag Stuff
                folderDataCollection.Add(folderData.IsContentSearchableInherited, "IsContentSearchableInherited", null, null);
                folderDataCollection.Add(folderData.IscontentSearchable, "IscontentSearchable", null, null);
                // Find Content Flag Stuff
                folderDataCollection.Add(folderData.DisplaySettings, "DisplaySettings", null, null);
                folderDataCollection.Add(folderData.DisplaySettingsInheritedFrom, "DisplaySettingsInheritedFrom", null, null);
                folderDataCollection.Add(folderData.IsDisplaySettingsInherited, "IsDisplaySettingsInherited", null, null);

                folderDataCollection.Add(folderData.FolderCfldAssignments, "folder_cfld_assignments", null, null);

                // The collection is passed by ref, and ParentID is read back from it afterwards to
                // set folderData.Path.
                content.AddContentFolderv2_0(ref folderDataCollection);

                folderData.Path = content.GetFolderPath(Convert.ToInt64(folderDataCollection["ParentID"]));
                
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " CreateFolder Path = "+ Name);
                throw ex;
            }
        }

        /// <summary>
        /// Creates a placeholder child named newItemName and locks it. A deep existing lock refuses
        /// the request unless both locks are shared. When any lock exists, the client must also
        /// hold the token. The insert is committed before Lock runs, so the row stays even if
        /// locking fails.
        /// </summary>
        public EkDAVResponse CreateLockNull(string newItemName, ref EkLockInfo lockInfo)
        {
            // If there are any other existing locks that have been shared... 
            EkLockInfo[] otherLocks = this.ActiveLocks;
            int index;
            if (otherLocks.Length > 0)
            {
                for(index = 0; index < otherLocks.Length; ++index)
                {
                    if (otherLocks[index].Deep)
                    {
                        // ... and the request isn't shared.
                        if (!lockInfo.Shared || !otherLocks[index].Shared)
                        {
                            return (new LockedResponse());
                        }
                    }
                }

                // If we didn't process an exclusive lock then create the lock
                // if the client has the token needed to lock this folder.
                if (!ClientHasToken)
                {
                    return (new LockedResponse());
                }
            }
            
            SqlConnection connection = new SqlConnection(ConnectionString);
            SqlTransaction transaction = null;
            
            connection.Open();
            EkFolderPathItem child;
            try
            {
                // The insert runs in a transaction that is rolled back on error. The connection is
                // closed in every case.
                transaction = connection.BeginTransaction();
                child = CreateChild(transaction, newItemName, ItemType.LockNull);
                
                transaction.Commit();
            }
            catch (Exception ex)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                FileLogger.WriteMessage(ex.Message + " CreateLockNull ");
                throw ex;
            }
            finally
            {
                connection.Close();
            }

            child.Lock(ref lockInfo);
            
            return (new CreatedResponse(-1));
        }
        
        /// <summary>
        /// Inserts a Dav_LockNull row with a GUID id and this folder's ID as a string parent. The
        /// server sets the timestamps in UTC; the returned object uses the local UtcNow instead.
        /// </summary>
        private EkFolderPathItem CreateChild(SqlTransaction trans, string name, ItemType itemType)
        {
            string ID = Guid.NewGuid().ToString();

            SqlCommand command = trans.Connection.CreateCommand();
            command.Transaction = trans;
            command.CommandText = "INSERT INTO Dav_LockNull (lock_Name, date_created, date_modified, parent_id, item_type,id) VALUES(@Name, GETUTCDATE(), GETUTCDATE(), @Parent, @ItemType,@ID);";
            command.Parameters.Add("@Name", SqlDbType.NVarChar).Value = name;
            command.Parameters.Add("@Parent", SqlDbType.VarChar).Value = this.ID;
            command.Parameters.Add("@ItemType", SqlDbType.TinyInt).Value = itemType;
            command.Parameters.Add("@ID", SqlDbType.VarChar).Value = ID;

            command.ExecuteNonQuery();

            return (new EkDavLockNull(
                ID,
                name,
                this.Path + name,
                DateTime.UtcNow,
                DateTime.UtcNow,
                this.UserId, this.LoginToken, this.ContentLanguage, this.TaxonomyId, this.ContentId, this.IsInWorkArea));
        }

        /// <summary>
        /// Looks up a child by name in three places: content first, then subfolders, then
        /// lock-nulls, and the first hit wins. Any exception is logged and returns null, the same
        /// result as not found. Each finally block closes the reader and connection, and the shared
        /// connection is reopened for the next query.
        /// </summary>
        public EkFolderPathItem FindChild(string childName)
        {

            // Perform some searches
            SqlConnection connection = new SqlConnection(ConnectionString);
            SqlCommand command;
            SqlDataReader reader = null;
            FolderItem data;
            long folderID;
            // Check at the content level
            try
            {
                if (long.TryParse(this.ID, out folderID))
                {
                    connection.Open();

                    command = connection.CreateCommand();
                    // Content types strictly between 100 and 1099 are matched. The title is
                    // compared with LIKE against childName + "%", so "report" also matches
                    // "report2" and wildcard characters in childName are honoured. The extension
                    // parameter comes from this folder's Name.
                    command.CommandText = "SELECT content_id,content_title,date_created,last_edit_date,asset_version FROM content WHERE (content_type > 100 and content_type < 1099) and folder_id=@Parent  AND content_title like @Name and dbo.getfileextensionfromname(asset_version) = @Version";
                    command.Parameters.Add("@Parent", SqlDbType.BigInt).Value = folderID;
                    command.Parameters.Add("@Name", SqlDbType.NVarChar).Value = childName + "%";

                    command.Parameters.Add("@Version", SqlDbType.NVarChar).Value = System.IO.Path.GetExtension(Name);

                    reader = command.ExecuteReader();
                    if (reader.Read())
                    {
                        data = Utilities.CopyContentDataFromReader(reader, this.Name);

                        return (new EkDavResource(
                            data.Id,
                            data.Name,
                            this.Path + data.Name,
                            data.DateCreated,
                            data.DateModified,
                            this.UserId,
                            this.LoginToken,
                            this.ContentLanguage,
                            this.TaxonomyId,
                            this.ContentId,
                            this.IsInWorkArea,
                            data.ContentStatus));
                    }
                }
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " EkDavFolder FindChild SELECT content");
                return null;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                }
                connection.Close();
            }

            // Check at the folder level
            try
            {
                if (long.TryParse(this.ID, out folderID))
                {
                    connection.Open();

                    command = connection.CreateCommand();
                    // Matches a subfolder by exact name under this parent. Both the content and
                    // folder queries run only when ID is numeric.
                    command.CommandText = "SELECT folder_id,folder_Name,last_edit_date,last_edit_date  FROM content_folder_tbl WHERE parent_id=@Parent  AND folder_Name = @Name";
                    command.Parameters.Add("@Parent", SqlDbType.BigInt).Value = this.ID;
                    command.Parameters.Add("@Name", SqlDbType.NVarChar).Value = childName;

                    reader = command.ExecuteReader();
                    if (reader.Read())
                    {
                        data = Utilities.CopyFolderDataFromReader(reader);

                        return (new EkDavFolder(
                            data.Id,
                            data.Name,
                            this.Path + data.Name + "/",
                            data.DateCreated,
                            data.DateModified,
                            this.UserId,
                            this.LoginToken,
                            this.ContentLanguage,
                            this.TaxonomyId,
                            this.ContentId,
                            this.IsInWorkArea));
                    }
                }
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " EkDavFolder FindChild SELECT content_folder_tbl");
                return null;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                }
                connection.Close();
            }

            // Check for any locknull resources
            try
            {
                connection.Open();

                command = connection.CreateCommand();
                // Lock-null rows use a string parent id, so this query runs for any ID, numeric or
                // not.
                command.CommandText = "SELECT id, item_type, lock_Name, date_created, date_modified FROM Dav_LockNull WHERE parent_id = @Parent AND lock_Name = @Name";
                command.Parameters.Add("@Parent", SqlDbType.VarChar).Value = this.ID;
                command.Parameters.Add("@Name", SqlDbType.NVarChar).Value = childName;

                reader = command.ExecuteReader();
                if (reader.Read())
                {
                    data = Utilities.CopyLockDataFromReader(reader);

                    return (new EkDavLockNull(
                        data.Id,
                        data.Name,
                        this.Path + data.Name,
                        data.DateCreated,
                        data.DateModified,
                        this.UserId, this.LoginToken, this.ContentLanguage, this.TaxonomyId, this.ContentId, this.IsInWorkArea));
                }
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.Message + " EkDavFolder FindChild SELECT Dav_LockNull");
                return null;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                }
                connection.Close();
            }
            return null;
        }

        /// <summary>
        /// Copies this folder into folder under destName. A non-EkDavFolder target returns
        /// Conflict, and the destination must have the client's token. An existing resource is
        /// deleted first when DelWhenReplace is set; an existing folder is reused; anything else is
        /// a conflict. With deep set, children are copied recursively and failures gathered.
        /// </summary>
        public override EkDAVResponse CopyTo(IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep)
        {
            EkDavFolder destFolder = folder as EkDavFolder; 

            if (destFolder == null)
            {
                // It was either not a folder or not an EkDavFolder object
                // There is little we can do to be of assistance
                return new ConflictResponse();
            }

            // We (server) must "own" the lock(s) held by the client to operate
            // on the resources ("file").  We don't verify the client holds a lock
            // unless the sever is holding one.  Clients can perform modification
            // opererationss w/o ever obtaining a lock on a resource.

            if (!destFolder.ClientHasToken)
            {
                return new LockedResponse();
            }

            IEkFolderPathItem destItem = destFolder.FindChild(destName);

            EkDavFolder destinationFolder = null;

            if(destItem != null)
            {
                if (this.DelWhenReplace && (destItem is IEkResource))
                {
                    EkDAVResponse delResult = destItem.Delete();
                    if (!delResult.IsSuccess)
                    {
                        return delResult;
                    }
                    destinationFolder = CopyThisItem(destFolder, item, null, destName);
                }
                else
                {
                    destinationFolder = destItem as EkDavFolder;
                    if (destinationFolder == null)
                    {
                        // Odds are, we failed becuase the request expects folder but
                        // it was a resource.
                        return (new ConflictResponse());
                    }
                }
            }
            else
            {
                destinationFolder = CopyThisItem(destFolder, item, null, destName);
            }
            
            // Since this can contain independendent results, we'll have to create a
            // MultistatusResponse.
            MultistatusResponse responses = new MultistatusResponse();
            
            if (deep)
            {
                // Each failing child adds one entry with its path. Successful children that return
                // a multistatus have their entries merged in.
                foreach(IEkFolderPathItem child in this.Children)
                {
                    EkFolderPathItem fpi = child as EkFolderPathItem;
                    EkDAVResponse copyResult = fpi.CopyTo(destinationFolder, item, child.Name, deep);
                    if (!copyResult.IsSuccess)
                    {
                        responses.AddResponses(new EkMethodResponse[] { new EkMethodResponse(fpi.Path, copyResult) });
                    }
                    else
                    {
                        MultistatusResponse subResults = copyResult as MultistatusResponse;
                        if (subResults != null)
                        {
                            responses.AddResponses(subResults.Responses);
                        }
                    }
                }
            }

            // The copy operation is complete, but perhaps there were some child
            // items that double not be copied to the new locatione. If there
            // were errors we need to provide back a detailed response.
            if (responses.Responses.Length > 0)
            {
                // Any gathered entry makes the whole result a multistatus. Otherwise the response
                // is Created for a new destination and NoContent for an overwritten one.
                return responses;
            }

            // Success: If the destItem was not null, then it was
            // overwritten. Otherwise it is new item.
            
            if (destItem == null)
            {
                return (new CreatedResponse(-1));
            }

            return (new NoContentResponse());
        }

        /// <summary>
        /// Moves this folder's children into folder under destName. The root cannot be moved, and
        /// this folder, its parent and the destination must all have the client's token. The
        /// destination is resolved as in CopyTo, and the children are always processed, with no
        /// deep flag.
        /// </summary>
        public override EkDAVResponse MoveTo(IEkDavFolder folder, IEkFolderPathItem item, string destName)
        {

            EkDavFolder destFolder = folder as EkDavFolder;

            if (destFolder == null)
            {
                // It was either not a folder or not an EkDavFolder object
                // There is little we can do to be of assistance
                return new ConflictResponse();
            }

            EkDavFolder Parent = this.Parent as EkDavFolder;
            if (Parent == null)
            {
                // We can not move the root folder.
                return new ConflictResponse();
            }

            // We (server) must "own" the lock(s) held by the client to operate
            // on the resources ("file").  We don't verify the client holds a lock
            // unless the sever is holding one.  Clients can perform modification
            // opererationss w/o ever obtaining a lock on a resource.
            if (!this.ClientHasToken || !destFolder.ClientHasToken || !Parent.ClientHasToken)
            {
                return new LockedResponse();
            }

            IEkFolderPathItem destItem = destFolder.FindChild(destName);

            EkDavFolder destinationFolder;
            
            if (destItem != null)
            {
                if ((this.DelWhenReplace) && (destItem is IEkResource))
                {
                    EkDAVResponse delResult = destItem.Delete();
                    if (!delResult.IsSuccess)
                    {
                        return delResult;
                    }
                    destinationFolder = CopyThisItem(destFolder, item, null, destName);
                }
                else
                {
                    destinationFolder = destItem as EkDavFolder;
                    if (destinationFolder == null)
                    {
                        return new ConflictResponse();
                    }
                }
            }
            else
            {
                destinationFolder = CopyThisItem(destFolder, item, null, destName);
            }
            
            // Since this can contain independendent results, we'll have to create a
            // MultistatusResponse.
            MultistatusResponse responses = new MultistatusResponse();
            
            // Each child moves itself into the destination folder. Failures and nested multistatus
            // entries are gathered as in CopyTo.
            foreach(IEkFolderPathItem child in this.Children)
            {
                EkFolderPathItem fpi = child as EkFolderPathItem;
                EkDAVResponse copyResult = fpi.MoveTo(destinationFolder, item, child.Name);
                if (!copyResult.IsSuccess)
                {
                    responses.AddResponses(new EkMethodResponse[] { new EkMethodResponse(fpi.Path, copyResult) });
                }
                else
                {
                    MultistatusResponse subResults = copyResult as MultistatusResponse;
                    if (subResults != null)
                    {
                        responses.AddResponses(subResults.Responses);
                    }
                }
            }

            // The move operation is complete, but perhaps there were some child
            // items that could not be moved to the new location. If there
            // were errors we need to provide back a detailed response.
            if (responses.Responses.Length > 0)
            {
                return responses;
            }

            // Success: If the destItem was not null, then it was
            // overwritten. Otherwise it is new item.
            
            if (destItem == null)
            {
                return (new CreatedResponse(-1));
            }

            return (new NoContentResponse());
        }

        /// <summary>
        /// Deletes children first. If any child fails, the multistatus is returned and this folder
        /// is kept. The root cannot be deleted, and both the parent and this folder need the
        /// client's token.
        /// </summary>
        public override EkDAVResponse Delete()
        {
            // We (server) must "own" the lock(s) held by the client to operate
            // on the resources ("file").  We don't verify the client holds a lock
            // unless the sever is holding one.  Clients can perform modification
            // opererationss w/o ever obtaining a lock on a resource.
            EkDavFolder Parent = this.Parent as EkDavFolder;
            if (Parent == null)
            {
                // We can not delete the root folder. If we somehow 
                // got a delete on the root item so we can report an error.
                return new ConflictResponse();
            }

            if (!Parent.ClientHasToken)
            {
                return new LockedResponse();
            }

            if (!this.ClientHasToken)
            {
                return new LockedResponse();
            }

            MultistatusResponse responses = new MultistatusResponse();
            
            foreach(IEkFolderPathItem child in this.Children)
            {
                EkFolderPathItem fpi = child as EkFolderPathItem;
                EkDAVResponse delResult = fpi.Delete();
                if (!delResult.IsSuccess)
                {
                    responses.AddResponses(new EkMethodResponse[] { new EkMethodResponse(fpi.Path, delResult) });
                }
                else
                {
                    MultistatusResponse subResults = delResult as MultistatusResponse;
                    if (subResults != null)
                    {
                        responses.AddResponses(subResults.Responses);
                    }
                }
            }
            
            if (responses.Responses.Length > 0)
            {
                return responses;
            }

            DeleteThisItem();

            return (new NoContentResponse());
        }

        // Removes the tree of objects below this folder.
        internal void RemoveTree()
        {
            // Depth-first: subfolders recurse and other items are deleted directly with no lock
            // checks. The folder itself is deleted last.
            EkDavFolder childFolder;
            foreach(IEkFolderPathItem child in this.Children)
            {
                childFolder = child as EkDavFolder;
                if (childFolder != null)
                {
                    childFolder.RemoveTree();
                }
                else
                {
                    (child as EkFolderPathItem).DeleteThisItem();
                }
            }
            DeleteThisItem();
        }
        
        /// <summary>
        /// True only when this folder and every descendant report the client's token. The walk
        /// stops at the first one that does not.
        /// </summary>
        internal bool ClientHasTokenForTree()
        {
            if (!this.ClientHasToken)
            {
                return false;
            }

            EkDavFolder folder;
            foreach(IEkFolderPathItem child in this.Children)
            {
                folder = child as EkDavFolder;
                if (folder != null)
                {
                    if (!folder.ClientHasTokenForTree())
                    {
                        return false;
                    }
                }
                else
                {
                    if (!(child as EkFolderPathItem).ClientHasToken)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        // Deletes the content rows that use the given asset id
        internal void DeleteExistingAsset(string ID)
        {
            // Deletes every content row carrying this asset id. Errors are swallowed. A null ID is
            // sent as DBNull, which an "=" comparison matches with no row.
            SqlConnection connection = new SqlConnection(ConnectionString);
            SqlCommand command = connection.CreateCommand();
            
            try
            {
                connection.Open();

                command.CommandText = "DELETE from content where asset_id = @AssetId";
                command.Parameters.Add("@AssetId", SqlDbType.NVarChar).Value = (object)ID ?? DBNull.Value;
                command.ExecuteNonQuery();
            }
            catch (Exception) { }
            finally
            {
                connection.Close();
            }
        }
        
        // Inserts the HTML content of HTML files into the CMS.
        private string ConvertHtmlContentStreamToString(string assetID, Stream content, ref string Title)
        {
            // Seek to the beginning of the content stream. 
            Title = string.Empty;
            // Tidies the upload to XHTML; if Tidy throws, the raw bytes are used instead. The text
            // is decoded with the system default code page. The method extracts the body and
            // title, then rewrites relative links to the upload folders. The request script
            // timeout is raised to 1200 seconds first.
            MemoryStream tidyStream = new MemoryStream();
            content.Seek(0, SeekOrigin.Begin);
            if (EkFunctions.IsContextValid())
            {
                HttpContext.Current.Server.ScriptTimeout = 1200;
            } //20 minutes

            if (content.Length >= 0)
            {
                try
                {
                    string htmlContent = "";
                    try
                    {
                        // Test is Tidy throws an unexpected exception.
                        TidyNet.TidyMessageCollection messageCollection;
                        HTML2XHTML(content, tidyStream, out messageCollection);
                        tidyStream.Seek(0, SeekOrigin.Begin);
                        byte[] tidyByte = new byte[tidyStream.Length];
                        tidyStream.Read(tidyByte, 0, (int)tidyStream.Length);
                        htmlContent = System.Text.Encoding.Default.GetString(tidyByte);
                    }
                    catch (Exception)
                    {
                        content.Seek(0, SeekOrigin.Begin);
                        byte[] tidyByte = new byte[content.Length];
                        content.Read(tidyByte, 0, (int)content.Length);
                        htmlContent = System.Text.Encoding.Default.GetString(tidyByte);
                    }
                    finally
                    {
                        tidyStream.Close();
                    }

                    // Extract just the Body elelment of the HTML.  This may want to be made configurable.
                    int nStart = htmlContent.IndexOf("<body", StringComparison.CurrentCultureIgnoreCase);
                    string body = "";
                    // Takes the text between the opening body tag's ">" and "</body". The closing
                    // search is case-sensitive; when it fails, the text runs to the end.
                    // "<html><body class=x>Hi</body></html>" gives "Hi", and with no body tag the
                    // whole text is kept.
                    if (nStart >= 0)
                    {
                        nStart = htmlContent.IndexOf(">", nStart);
                        int nEnd = htmlContent.IndexOf("</body", nStart);
                        if (nEnd < 0) nEnd = htmlContent.Length;

                        body = htmlContent.Substring(nStart + 1, nEnd - nStart - 1);
                    }
                    if (body.Length == 0) body = htmlContent;

                    // Get the Title
                    nStart = htmlContent.IndexOf("<title", StringComparison.CurrentCultureIgnoreCase);
                    // The title is cut out the same way, from the ">" after "<title" up to
                    // "</title" or the end of the text.
                    if (nStart >= 0)
                    {
                        nStart = htmlContent.IndexOf(">", nStart);
                        int nEnd = htmlContent.IndexOf("</title", nStart);
                        if (nEnd < 0) nEnd = htmlContent.Length;

                        Title = htmlContent.Substring(nStart + 1, nEnd - nStart - 1);
                    }

                    // Relative img sources get SitePath + "uploadedimages" + the folder path
                    // (spaces made underscores). With SitePath "/" and Path "/docs/", src="a.png"
                    // becomes "/uploadedimages/docs/a.png". Link and anchor hrefs get the
                    // "uploadedfiles" prefix the same way.
                    body = this.ModifyAttributeValue(body, "img", "src", string.Format("{0}uploadedimages{1}", this.ApplicationAPI.SitePath, Path.Replace(" ", "_")));
                    body = this.ModifyAttributeValue(body, "href", "src", string.Format("{0}uploadedfiles{1}", this.ApplicationAPI.SitePath, Path.Replace(" ", "_")));

                    body = this.ModifyAttributeValue(body, "link", "href", string.Format("{0}uploadedfiles{1}", this.ApplicationAPI.SitePath, Path.Replace(" ", "_")));

                    body = this.ModifyAttributeValue(body, "a", "href", string.Format("{0}uploadedfiles{1}", this.ApplicationAPI.SitePath, Path.Replace(" ", "_")));

                    return body;
                }
                catch (Exception ex)
                {
                    FileLogger.WriteMessage(ex.Message + " assetID = " + assetID + " Name = "+ this.Name);
                    throw;
                }
            }
            else
            {
                return "";
            }
        }

        private string ModifyAttributeValue(string originalText, string tagName, string attribute, string insertionString)
        {
            // Make sure to escape the string link properly using <tagname and >, because tagnames share 
            // the first few characters sometimes (img and imgmap for instance)
            Regex reg = new Regex(string.Format("<{0}(.|\n)+?>", tagName));

            MatchCollection mc = reg.Matches(originalText);
            foreach (Match m in mc)
            {
                string mString = m.ToString();
                int attStart = mString.IndexOf(string.Format("{0}=", attribute));
                if (attStart >= 0)
                {
                    int quoteStart = mString.IndexOf("\"", attStart);
                    if (attribute.ToLower() == "href" || attribute.ToLower() == "src")
                    {
                        if ((mString.ToLower().IndexOf("http://") < 0) && (mString.ToLower().IndexOf("https://") < 0) && (mString.ToLower().IndexOf("javascript:") < 0) && (mString.ToLower().IndexOf("mailto:") < 0) && (mString.ToLower().IndexOf("ftp://") < 0) && (mString.ToLower().IndexOf("#") < 0) && (quoteStart >= 0))
                        {
                            // The prefix goes right after the opening quote. The quoted value is
                            // then URL-decoded and its spaces become underscores, so
                            // src="my%20pic.png" with prefix "/img/" becomes
                            // src="/img/my_pic.png".
                            mString = mString.Insert(quoteStart + 1, insertionString);
                            int endQuote = mString.IndexOf("\"", quoteStart + 1);
                            string oldString = mString.Substring(quoteStart, endQuote - quoteStart);
                            string newString = System.Web.HttpUtility.UrlDecode(oldString);
                            newString = newString.Replace(" ", "_");
                            mString = mString.Replace(oldString, newString);
                        }
                    }
                    // String.Replace changes every identical copy of this tag at once. Later
                    // matches with the same text no longer occur, so they change nothing.
                    originalText = originalText.Replace(m.ToString(), mString);
                }
            }
            return originalText;
        }

        /// <summary>
        /// Streams HTML nodes from a reader into a filtering writer until EOF, then flushes.
        /// Disposing the StreamReader also closes the input stream.
        /// </summary>
        private void CleanHTML(Stream input, Stream output)
        {
            using (StreamReader sr = new StreamReader(input))
            {
                HtmlReader hr = new HtmlReader(sr);
                StreamWriter sw = new StreamWriter(output);
                HtmlWriter hw = new HtmlWriter(sw);
                hw.FilterOutput = true;
                hr.Read();

                while (!hr.EOF)
                    hw.WriteNode(hr, true);

                hw.Flush();

                sr.Close();
            }
        }

        /// <summary>
        /// Runs Tidy into output with XHTML, Word 2000 cleanup, dropped font tags and empty
        /// paragraphs, numeric entities and raw encoding. Any reported error throws, and
        /// ConvertHtmlContentStreamToString catches that and falls back to the raw upload.
        /// </summary>
        private void HTML2XHTML(Stream input, Stream output, out TidyNet.TidyMessageCollection messageCollection)
        {
            TidyNet.Tidy tidy = null;
            messageCollection = new TidyNet.TidyMessageCollection();
            tidy = new TidyNet.Tidy();
            tidy.Options.MakeClean = true;
            tidy.Options.RawOut = true;
            tidy.Options.CharEncoding = TidyNet.CharEncoding.Raw;
            tidy.Options.DocType = TidyNet.DocType.Auto;
            tidy.Options.DropEmptyParas = true;
            tidy.Options.DropFontTags = true;
            tidy.Options.LogicalEmphasis = true;
            tidy.Options.QuoteNbsp = true;
            tidy.Options.Xhtml = true;
            tidy.Options.Word2000 = true;
            tidy.Options.QuoteAmpersand = true;
            tidy.Options.NumEntities = true;
            tidy.Options.QuoteMarks = true;
            tidy.Parse(input, output, messageCollection);
            if (messageCollection.Errors > 0)
            {
                throw new Exception("Errors occured in saving as HTML " + messageCollection.ToString());
            }
        }

        /// <summary>
        /// Sets the HTML-upload flag for this folder's UserId and LoginToken with a 3-minute
        /// absolute expiry, then adds the cleaned body as new content titled by the file name. The
        /// flag makes CreateResource send uploads to "_files/" folders to the library branch. An
        /// empty body adds nothing and returns 0.
        /// </summary>
        public long CreateHtmlContent(string assetId, string documentName, Stream content, string userName, long UserID)
        {
            string firstTimeHtmlUploadKey = string.Format("UploadedHTML_{0}_{1}", UserId, LoginToken);
            if (EkFunctions.IsContextValid() && HttpContext.Current.ApplicationInstance.Context.Cache[firstTimeHtmlUploadKey] != null)
            {
                HttpContext.Current.ApplicationInstance.Context.Cache.Remove(firstTimeHtmlUploadKey);
            }
            if (EkFunctions.IsContextValid())
            {
                HttpContext.Current.ApplicationInstance.Context.Cache.Insert(firstTimeHtmlUploadKey, DateTime.UtcNow, null, DateTime.UtcNow.AddMinutes(3), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, null);
            }

            string title = "";
            long ContId = 0;
            string body = ConvertHtmlContentStreamToString(assetId, content, ref title);
            FolderItem folderData = this.GetFolderItem(UserId, LoginToken);

            if (body.Length > 0)
            {
                ContId = ApplicationAPI.AddContent(
                                                        userName,
                                                        "",
                                                        "",
                                                        documentName.Replace(".html", "").Replace(".htm", ""),
                                                        "",
                                                        body,
                                                        "",
                                                        ContentLanguage.ToString(),
                                                        folderData.Id,
                                                        "",
                                                        "",
                                                        "",
                                                        "");
                // A set taxonomy is attached to the new item. If the folder requires metadata or
                // taxonomy, the item is checked out and back in rather than left as added.
                if (TaxonomyId != -1)
                {
                    TaxonomyContentRequest taxRequest=new TaxonomyContentRequest();
                    taxRequest.ContentId=ContId;
                    taxRequest.TaxonomyList=TaxonomyId.ToString();
                    ApplicationAPI.AddTaxonomyItem(taxRequest);
                }
                if (ApplicationAPI.EkContentRef.DoesFolderRequireMetadataOrTaxonomy(Convert.ToInt64(folderData.Id),ContentLanguage))
                {
                    ApplicationAPI.EkContentRef.CheckContentOutv2_0(ContId);
                    ApplicationAPI.EkContentRef.CheckIn(ContId, "");
                }
            } //valid content.
            return ContId;
        }

        /// <summary>
        /// Here UserId is the parameter, which hides the property, so the cache key and
        /// GetFolderItem use the caller's user id. The existing item is saved with the new body and
        /// title, then submitted for publication unless the folder requires metadata or taxonomy.
        /// </summary>
        public long UpdateHtmlContent(long contentId, string documentName, Stream content, string userName, long UserId) {
            string firstTimeHtmlUploadKey = string.Format("UploadedHTML_{0}_{1}", UserId, LoginToken);
            if (EkFunctions.IsContextValid() && HttpContext.Current.ApplicationInstance.Context.Cache[firstTimeHtmlUploadKey] != null) {
                HttpContext.Current.ApplicationInstance.Context.Cache.Remove(firstTimeHtmlUploadKey);
            }
            if (EkFunctions.IsContextValid()) {
                HttpContext.Current.ApplicationInstance.Context.Cache.Insert(firstTimeHtmlUploadKey, DateTime.UtcNow, null, DateTime.UtcNow.AddMinutes(3), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, null);
            }
            string title = "";
            long ContId = 0;
            string body = ConvertHtmlContentStreamToString(contentId.ToString(), content, ref title);
            FolderItem folderData = GetFolderItem(UserId,LoginToken);
            if (body.Length > 0) {
                Collection contentData = new Collection();
                contentData.Add(contentId, "ContentID", null, null);
                contentData.Add(documentName.Replace(".html", "").Replace(".htm", ""), "ContentTitle", null, null);
                contentData.Add(body, "ContentHtml", null, null);
                contentData.Add(this.ID, "FolderId", null, null);
                contentData.Add("", "Comment", null, null);
                contentData.Add("", "GoLive", null, null);
                contentData.Add(1, "ContentType", null, null);
                contentData.Add(ApplicationAPI.RequestInformationRef.ContentLanguage, "ContentLanguage", null, null);
                contentData.Add("", "EndDate", null, null);

                ApplicationAPI.EkContentRef.CheckContentOutv2_0(contentId);
                ApplicationAPI.EkContentRef.SaveContentv2_0(contentData);

                ApplicationAPI.EkContentRef.CheckIn(contentId, "");
                if (TaxonomyId != -1) {
                    TaxonomyContentRequest taxRequest = new TaxonomyContentRequest();
                    taxRequest.ContentId = contentId;
                    taxRequest.TaxonomyList = TaxonomyId.ToString();
                    ApplicationAPI.AddTaxonomyItem(taxRequest);
                }
                if (!ApplicationAPI.EkContentRef.DoesFolderRequireMetadataOrTaxonomy(Convert.ToInt64(folderData.Id), ContentLanguage)) {
                    ApplicationAPI.EkContentRef.SubmitForPublicationv2_0(contentId, Convert.ToInt64(this.ID), "");
                }
            }// content not empty
            // ContId is never reassigned, so this returns 0. CreateResource takes the id from
            // cdata.Id instead.
            return ContId;
        }
    }
}
