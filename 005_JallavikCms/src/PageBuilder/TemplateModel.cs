/*
 * Stores and reads page templates. The Create overloads fill in defaults (-1 for the master layout
 * id, an empty template name) and all end in one method that hands a keyed parameter collection to
 * EkContent. Update, Remove and FindByID also delegate to EkContent, while the lookups by master
 * layout and by content run a one-column SQL query for a template id and then resolve the full
 * record through FindByID. The two GenerateThumbnail overloads read the image directory from
 * library settings, build an absolute page URL carrying thumbnail=true, and render a 180 by 180
 * JPEG into a wireframesthumbnails subfolder. Every path that reaches EkContent needs
 * RequestInformation set first, because the shared EkContent is built lazily from it.
 */
using System;
using Jallavik.Cms;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Content;
using Jallavik.Cms.Library;
using Jallavik.Cms.DataIO;
using System.IO;
using System.Web;

namespace Jallavik.Cms.PageBuilder
{
    /// <summary>
    /// Manipulate Template data in the database.
    /// </summary>
    public class TemplateModel : Jallavik.Cms.Widget.BaseDataModel, ITemplateModel
    {
        /// <summary>
        /// Built on first use by EkContentInstance and kept for the life of this model, so every
        /// call reuses the same EkContent and the RequestInformation it was built with.
        /// </summary>
        private EkContent _ekContentInstance;

        #region Public Methods


        #region Ctor

        public TemplateModel() { }

        #endregion


        #region Create

        /// <summary>
        /// Creates new instance in database.
        /// </summary>
        public TemplateData Create(string path, 
                                   TemplateType type, 
                                   TemplateSubType subType,
                                   string thumbnailfile,
                                   string description)
        {
            // Supplies -1 as the master layout id when the caller gives none; the full overload
            // stores that value unchanged.
            return this.Create(path, type, subType, thumbnailfile, description, -1);
        }

        /// <summary>
        /// Creates new instance in database.
        /// </summary>
        public TemplateData Create(string path, 
                                   TemplateType type, 
                                   TemplateSubType subType,
                                   string thumbnailfile,
                                   string description,
                                   long masterLayoutID)
        {
            // Supplies an empty template name, then defers to the full overload.
            return this.Create(path, type, subType, thumbnailfile,
                description, masterLayoutID, string.Empty);
        }

        /// <summary>
        /// Creates new instance in database.
        /// </summary>
        public TemplateData Create(string path, 
                                   TemplateType type, 
                                   TemplateSubType subType,
                                   string thumbnailfile,
                                   string description,
                                   string templateName)
        {
          // Same -1 master layout default as the five-argument overload, keeping the caller's
          // template name.
          return this.Create(path, type, subType, thumbnailfile,
                description, -1, templateName);
        }

        /// <summary>
        /// Creates new instance in database.
        /// </summary>
        public TemplateData Create(string path,
                           TemplateType type,
                           TemplateSubType subType,
                           string thumbnailfile,
                           string description,
                           long masterLayoutID,
                           string templateName)
        {
            var returnValue = new TemplateData();
            // Parameters go into a Visual Basic Collection keyed by name (Add takes the item first
            // and the key second); these keys are the names handed to AddTemplatev2_0.
            var parameters = new Collection();
            parameters.Add(path, "TemplateFileName");
            // The enums are passed as short values rather than enum objects.
            parameters.Add((short)type, "type");
            parameters.Add((short)subType, "SubType");
            parameters.Add(thumbnailfile, "thumbnail");
            parameters.Add(description, "description");
            parameters.Add(masterLayoutID, "layout_id");
            parameters.Add(templateName, "TemplateName");

            // The new id comes from AddTemplatev2_0, and the other fields are copied from the
            // arguments rather than read back. WireframeModel.Create treats an Id of 0 here as a
            // template that already exists.
            returnValue.Id = EkContentInstance.AddTemplatev2_0(parameters);
            returnValue.FileName = path;
            returnValue.Type = type;
            returnValue.SubType = subType;
            returnValue.Thumbnail = thumbnailfile;
            returnValue.Description = description;
            returnValue.MasterLayoutID = masterLayoutID;

            return returnValue;
        }

        #endregion  //Create

        /// <summary>
        /// Writes the whole TemplateData back through EkContent; WireframeModel uses this to change
        /// a template's subtype, file name, thumbnail and name.
        /// </summary>
        public void Update(TemplateData template)
        {
            EkContentInstance.UpdateTemplatev2_0(template);
        }

        /// <summary>
        /// Deletes records that have the passed in id.
        /// </summary>
        public void Remove(long id)
        {
            // Purges the template through EkContent; wireframe rows that point at it are not
            // touched here.
            EkContentInstance.PurgeTemplate(id);
        }

        /// <summary>
        /// Retrieve TemplateData with the given Id.
        /// </summary>
        /// <param name="id">Id of the desired TemplateData.</param>
        /// <returns>TemplateData with the given Id.</returns>
        public TemplateData FindByID(long id)
        {
            // The new instance is replaced at once, so the caller gets whatever
            // GetTemplateInfoByID returns for the id.
            var returnValue = new TemplateData();
            returnValue = EkContentInstance.GetTemplateInfoByID(id);
            return returnValue;
        }

        /// <summary>
        /// Find Template with the given MasterLayoutID.
        /// </summary>
        public TemplateData FindByMasterLayoutID(long masterlayoutid)
        {
            // Stays null when no template row has this layout id.
            TemplateData returnValue = null;

            // The connection and the command from the base class are both disposed when these
            // blocks end.
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = "SELECT template_id FROM templates_tbl WHERE layout_id = @layout_id;";
                    command.Parameters.Add("@layout_id", System.Data.SqlDbType.BigInt).Value = masterlayoutid;

                    var resultReader = command.ExecuteReader();
                    try
                    {
                        // Only the first matching row is used, and FindByID runs while this reader
                        // is still open.
                        if (resultReader.Read())
                        {
                            returnValue = FindByID(resultReader.GetInt64(resultReader.GetOrdinal("template_id")));
                        }
                    }
                    finally
                    {
                        // Closing in finally releases the reader even if FindByID throws.
                        resultReader.Close();
                    }
                }
            }

            return returnValue;
        }
    
        /// <summary>
        /// Same pattern as FindByMasterLayoutID, but reads template_id from the content table. It
        /// returns the template a content item is assigned to, or null when the content id has no
        /// row.
        /// </summary>
        public TemplateData FindByContentID(long contentid)
        {
            TemplateData returnValue = null;

            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = "SELECT template_id FROM content WHERE content_id = @content_id;";
                    command.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = contentid;

                    var resultReader = command.ExecuteReader();
                    try
                    {
                        if (resultReader.Read())
                        {
                            returnValue = FindByID(resultReader.GetInt64(resultReader.GetOrdinal("template_id")));
                        }
                    }
                    finally
                    {
                        resultReader.Close();
                    }
                }
            }

            return returnValue;
        }

        #endregion


        #region Internal Methods


        /// <summary>
        /// Creates thumbnail for passed in filename.
        /// </summary>
        public string GenerateThumbnail(string Filename)
        {
            // Returns the thumbnail file name, such as home.aspx.jpg for templates/home.aspx, or
            // an empty string when no image directory is configured.
            string imgFolderPath = "";
            Collection requestParameters = new Collection();
            EkLibrary library = new EkLibrary(this.EkContentInstance.RequestInformation);
            // Folder id 0 is the folder whose library settings are read; only the ImageDirectory
            // entry of the result is used.
            requestParameters.Add(0, "FolderID");

            requestParameters = library.GetLibrarySettingsv2_2(requestParameters);
            // A settings collection without ImageDirectory leaves the path empty, and the method
            // then returns an empty string without rendering anything.
            if ((requestParameters.Count > 0) && requestParameters.Contains("ImageDirectory"))
            {
                imgFolderPath = (string)requestParameters["ImageDirectory"];
            }
            if (!string.IsNullOrEmpty(imgFolderPath)) { 

                // MapPath turns the virtual image directory into a physical path. The folder name
                // is appended directly, so ImageDirectory is expected to end with a slash.
                string thumbnailFolderPath = HttpContext.Current.Server.MapPath(imgFolderPath + "wireframesthumbnails");
                
                // The folder is created on demand through the storage client, so the first
                // thumbnail has somewhere to go.
                if (!Storage.StorageClient.Context.Directory.Exists(thumbnailFolderPath) )
                {
                    Storage.StorageClient.Context.Directory.CreateDirectory(thumbnailFolderPath);
                }

                string filename;
                string fileExtention = ".jpg";
                // Only the last path segment is kept: templates/home.aspx gives home.aspx, and
                // .jpg is appended further down.
                filename = System.IO.Path.GetFileName(Filename);
                string newFilename = "";
                newFilename = filename;
                // The thumbnail=true flag is added to the page URL that the generator will render.
                var jpegLink = ResolveUrl("~/" + Filename) + "?thumbnail=true";

                string protocol;
                // HttpsProtocol is compared case-insensitively against on to choose the scheme.
                if (this.RequestInformation.HttpsProtocol.ToLower() == "on")
                {
                    protocol = "https://";
                }
                else
                {
                    protocol = "http://";
                }
                string port;
                // Any port other than 80 is written into the URL: 8080 gives :8080, and 80 gives
                // nothing.
                if (this.RequestInformation.HostPort != "80")
                {
                    port = ":" + this.RequestInformation.HostPort;
                }
                else
                {
                    port = "";
                }
                // The final URL is the scheme, the host, the optional port, a slash and the
                // resolved page path.
                jpegLink = protocol + this.RequestInformation.HostUrl + port + "/" + jpegLink;

                try
                {
                    newFilename = filename + fileExtention;
                    // An existing thumbnail with the same name is deleted first, so the new render
                    // replaces it.
                    if (Storage.StorageClient.Context.File.Exists(thumbnailFolderPath + "\\" + newFilename)  )
                    {
                        Storage.StorageClient.Context.File.Delete(thumbnailFolderPath + "\\" + newFilename);
                    }

                    string localFilePath = string.Empty;
                    // In cloud mode the image is rendered into the machine's temp folder, uploaded
                    // to the thumbnail path in storage, and then deleted locally. The upload
                    // happens only when the render actually produced a file.
                    if (this.RequestInformation.IsCloud)
                    {
                        localFilePath = System.IO.Path.GetTempPath() + "\\" + newFilename;

                        ThumbnailGenerator.Generate(localFilePath, jpegLink, 180, 180);
                        if (System.IO.File.Exists(localFilePath))
                        {
                            Storage.StorageClient.Context.File.UploadFile(localFilePath, thumbnailFolderPath + "\\" + newFilename);
                            System.IO.File.Delete(localFilePath);
                        }
                    }
                    else
                    {
                        // Outside cloud mode the generator writes directly to the final thumbnail
                        // path.
                        ThumbnailGenerator.Generate(thumbnailFolderPath + "\\" + newFilename, jpegLink, 180, 180);
                    }
                }
                catch (Exception ex)
                {
                    // Failures are logged and swallowed, so the file name is still returned even
                    // when no thumbnail was written.
                    EkException.LogException(ex);
                }

                return newFilename;
            }

            return "";

        }

        /// <summary>
        /// Inside a Page request this defers to Page.ResolveUrl. Otherwise, URLs containing ://
        /// pass through, a leading ~ is replaced by the application path, and anything else is
        /// returned as is.
        /// </summary>
        private static string ResolveUrl(string originalUrl)
        {
            System.Web.UI.Page page = System.Web.HttpContext.Current.Handler as System.Web.UI.Page;
            if (page != null)
            {
                return page.ResolveUrl(originalUrl);
            }

            if (originalUrl == null)
                return null;

            if (originalUrl.IndexOf("://") != -1)
                return originalUrl;

            // *** Fix up image path for ~ root app dir directory
            if (originalUrl.StartsWith("~"))
            {
                string appPath = "";
                if (System.Web.HttpContext.Current != null)
                {
                    // For ApplicationPath /cms, ~/templates/home.aspx becomes
                    // /cms/templates/home.aspx; double slashes are collapsed only in the part
                    // after the ~.
                    appPath = System.Web.HttpContext.Current.Request.ApplicationPath + originalUrl.Substring(1).Replace("//", "/");
                }
                else
                    throw new ArgumentException("Invalid URL: Relative URL not allowed.");
                return appPath;
            }
            else
                return originalUrl;
        }

        /// <summary>
        /// Renders a thumbnail for a master layout page. The file is named MasterLayout_ plus the
        /// id plus .jpg, so 42 gives MasterLayout_42.jpg, and the page URL comes from the content's
        /// quick link or else from its template file. Returns an empty string when no image
        /// directory is configured.
        /// </summary>
        public string GenerateThumbnail(long MasterLayoutID)
        {
            string imgFolderPath = "";
            Collection requestParameters = new Collection();
            EkLibrary library = new EkLibrary(this.EkContentInstance.RequestInformation);
            requestParameters.Add(0, "FolderID");

            requestParameters = library.GetLibrarySettingsv2_2(requestParameters);
            if ((requestParameters.Count > 0) && requestParameters.Contains("ImageDirectory"))
            {
                imgFolderPath = (string)requestParameters["ImageDirectory"];
            }
            if (!string.IsNullOrEmpty(imgFolderPath))
            {

                string thumbnailFolderPath = HttpContext.Current.Server.MapPath(imgFolderPath + "wireframesthumbnails");

                if (!Storage.StorageClient.Context.Directory.Exists(thumbnailFolderPath))
                {
                    Storage.StorageClient.Context.Directory.CreateDirectory(thumbnailFolderPath);
                }

                string filename;
                string fileExtention = ".jpg";
                filename = System.IO.Path.GetFileName("MasterLayout_" + MasterLayoutID.ToString());
                string newFilename = "";
                newFilename = filename;

                // Loads the master layout content so that its quick link can serve as the page
                // address.
                var content = this.EkContentInstance.LoadContent(MasterLayoutID, true, CMSContentSubtype.PageBuilderMasterData, false);
                string jpegLink = (RequestInformation.HttpsProtocol.ToLower() == "on") ? "https://" : "http://";
                jpegLink += this.RequestInformation.HostUrl;
                // Unlike the other overload, this one also leaves an empty HostPort out of the
                // URL.
                jpegLink += (this.RequestInformation.HostPort != "80" && this.RequestInformation.HostPort != "") ? ":" + this.RequestInformation.HostPort : "";
                // A null content or an empty quick link falls back to the content's template: for
                // template file layout.aspx and id 42 the path is /layout.aspx?Pageid=42. When no
                // template is found either, the link stays at the bare host.
                if (content != null && content.QuickLink != "")
                {
                    jpegLink += content.QuickLink;
                }
                else
                {
                    var template = FindByContentID(MasterLayoutID);
                    if (template != null)
                    {
                        jpegLink += "/" + template.FileName + "?Pageid=" + MasterLayoutID;
                    }
                }
                // The flag is joined with & when the URL already has a query, so
                // /layout.aspx?Pageid=42 ends in &thumbnail=true.
                jpegLink += (jpegLink.Contains("?")) ? "&thumbnail=true" : "?thumbnail=true";

                // This uses the same delete-then-render sequence, 180 by 180 size, cloud upload
                // path and logged-and-swallowed failures as the file-name overload.
                try
                {
                    newFilename = filename + fileExtention;
                    
                    if (Storage.StorageClient.Context.File.Exists(thumbnailFolderPath + "\\" + newFilename))
                    {
                        Storage.StorageClient.Context.File.Delete(thumbnailFolderPath + "\\" + newFilename);
                    }

                    string localFilePath = string.Empty;
                    if (this.RequestInformation.IsCloud)
                    {
                        localFilePath = System.IO.Path.GetTempPath() + "\\" + newFilename;
                        ThumbnailGenerator.Generate(localFilePath, jpegLink, 180, 180);
                        if (System.IO.File.Exists(localFilePath))
                        {
                            // As in the other overload, the local file is uploaded to the full
                            // thumbnail file path.
                            Storage.StorageClient.Context.File.UploadFile(localFilePath, thumbnailFolderPath + "\\" + newFilename);
                            System.IO.File.Delete(localFilePath);
                        }
                    }
                    else
                    {
                        ThumbnailGenerator.Generate(thumbnailFolderPath + "\\" + newFilename, jpegLink, 180, 180);
                    }
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                }

                return newFilename;
            }

            return "";

        }

        #endregion

        #region Private Properties


        /// <summary>
        /// Creates the EkContent from RequestInformation on first access and throws
        /// InvalidObjectException if RequestInformation is still null. After that, the cached
        /// instance is returned even if RequestInformation changes.
        /// </summary>
        private EkContent EkContentInstance
        {
            get
            {
                if (_ekContentInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new Jallavik.Cms.Common.InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _ekContentInstance = new EkContent(RequestInformation);
                }
                return _ekContentInstance;
            }
        }

        #endregion Private Properties

    }
}
