/*
 * Manages library items (images, files, hyperlinks, quick links and forms): adding, updating,
 * deleting and reading them. Add and Update run validation first, then write any uploaded bytes to
 * disk through UpdateFileInfo, and only then hand the item to EkLibrary. Reads go through a lazily
 * created LibraryManagerDal, and each returned item gets its assigned taxonomies attached; GetItem
 * also fills in metadata values. The folder's library settings are loaded into _config on first
 * need by SetFileType or ValidateType. They are then reused for extension checks and for choosing
 * the target directory, so ValidateType must run before any directory is read from _config.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Library;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;
using System.Linq;
using System.Collections.Generic;
using System.IO;

namespace Jallavik.Cms.BusinessObjects.Core.Content
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Localization;

    /// <summary>
    /// LibraryManager class used to manage library.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.CmsBusinessObject" />
    /// <seealso cref="Jallavik.Cms.Content.ILibraryManager" />
    public class LibraryManager : CmsBusinessObject, ILibraryManager
    {
        /// <summary>
        /// The library manager dal
        /// </summary>
        private LibraryManagerDal _libraryManagerDal;

        /// <summary>
        /// The configuration
        /// </summary>
        private LibraryConfigData _config;

        ///<summary>
        /// Initializes a new instance of the LibraryManager class.
        ///</summary>
        ///<remarks>
        /// Requires Jallavik.Cms.ObjectFactory to construct.
        ///</remarks>
        public LibraryManager()
        {
            // The parameterless constructor takes request information from the object factory. A
            // content language of -1 is replaced with the default content language, so later
            // operations run under a concrete language value.
            RequestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            if (RequestInformation.ContentLanguage == -1)
                RequestInformation.ContentLanguage = RequestInformation.DefaultContentLanguage;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LibraryManager"/> class.
        /// </summary>
        /// <param name="requestInformation">The request information.</param>
        public LibraryManager(Jallavik.Cms.Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// The library DAL
        /// </summary>
        /// <value>
        /// The library manager dal.
        /// </value>
        private LibraryManagerDal LibraryManagerDal
        {
            get
            {
                // Created on first access and cached for the life of this instance. The DAL is
                // built from RequestInformation, so reading this property while RequestInformation
                // is null throws InvalidObjectException instead of producing a DAL without a
                // request context.
                if (null == this._libraryManagerDal)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    else
                    {
                        this._libraryManagerDal = new LibraryManagerDal(RequestInformation);
                    }
                }

                return this._libraryManagerDal;
            }
        }
        /// <summary>
        /// create a new library item.
        ///</summary>
        ///<param name="libraryData"> Library entry to update</param>
        ///<returns>A <see cref="LibraryData" /> representing new library item added</returns>
        public LibraryData Add(LibraryData libraryData)
        {
            Log.WriteStartMethod();
            try
            {
                // A TypeId of 0 means no type was supplied. SetFileType then derives LibraryType
                // from the file extension and the folder settings, and loads _config as a side
                // effect.
                if (libraryData.TypeId == 0) // File type not set
                {
                    SetFileType(libraryData);
                }

                // Metadata is checked against the folder's definitions, then the base data object,
                // then the category rules. Any failure throws before a file is written or an item
                // is created.
                ValidateMetadataLibraryData(libraryData);
                this.ValidateDataObject<LibraryBaseData>(libraryData);
                this.ValidateIsCategoryRequired(libraryData);

                // Save the locale override to restore back later, if any
                var preLocaleOverride = RequestInformation.ContentLanguage;

                // Set the locale override for Library object to require operation under.
                // Library locale is required right from the time the item is being created under it
                // because this creation-time flavor of the locale should sticks with the item
                // until and does not get affected by upcoming locale affecting operations like edit, checkin, etc
                RequestInformation.ContentLanguage = libraryData.LanguageId != -1 ? libraryData.LanguageId : preLocaleOverride;

                // EkLibrary receives the same RequestInformation whose ContentLanguage now holds
                // the item's language. For example, LanguageId 1036 with a request language of
                // 1033 creates the item under 1036, while LanguageId -1 keeps 1033.
                var library = new Jallavik.Cms.Library.EkLibrary(RequestInformation);

                // Writes the uploaded bytes, if any, with overwrite off, so a name already on disk
                // gets a numbered variant. FileName is rewritten to the stored server path before
                // the item is saved.
                UpdateFileInfo(libraryData, libraryData.File, false);
                // AddLibraryItem takes the data by ref, and its return value becomes the item's
                // new Id.
                libraryData.Id = library.AddLibraryItem(ref libraryData);

                // restoring the Locale Override back
                RequestInformation.ContentLanguage = preLocaleOverride;

                // The caller gets back the same instance it passed in, now carrying the new Id and
                // the stored FileName.
                return libraryData;
            }
            finally
            {
                // The end-of-method log entry is written even when validation or the file write
                // throws.
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the specified library data.
        /// </summary>
        /// <param name="libraryData">The library data.</param>
        /// <returns>
        /// A Jallavik.Cms.LibraryData representing the updated result
        /// </returns>
        public LibraryData Update(LibraryData libraryData)
        {
            Log.WriteStartMethod();
            try
            {
                // Update skips the type detection and metadata checks that Add runs; only data
                // object validation and the category rules apply here.
                this.ValidateDataObject<LibraryBaseData>(libraryData);
                this.ValidateIsCategoryRequired(libraryData);

                // The stored item is loaded to compare extensions. A new upload must keep the
                // original extension unless the item is a form, hyperlink or quick link. For
                // example, replacing report.pdf with report.docx throws, while replacing
                // report.pdf with new.pdf passes.
                var tempLib = this.GetItem(libraryData.Id);
                if (GetFileExtension(libraryData.FileName) == GetFileExtension(tempLib.FileName)
                    || (libraryData.LibraryType == LibraryType.Form || libraryData.LibraryType == LibraryType.HyperLink || libraryData.LibraryType == LibraryType.QuickLink)
                    )
                {
                    // For items other than links, the stored file name replaces the incoming one.
                    // The upload below therefore rewrites the existing file in place instead of
                    // creating a new name. Hyperlinks and quick links keep their new target.
                    if(libraryData.LibraryType != LibraryType.HyperLink && libraryData.LibraryType != LibraryType.QuickLink)
                        libraryData.FileName = tempLib.FileName;
                    Jallavik.Cms.Library.EkLibrary library = new Jallavik.Cms.Library.EkLibrary(RequestInformation);
                    // Overwrite is true, so an existing file with the same name is truncated and
                    // rewritten rather than given a numbered name.
                    UpdateFileInfo(libraryData, libraryData.File, true);
                    library.UpadateLibraryItem(libraryData);
                    // Returns the input object as modified here, including any FileName rewritten
                    // by UpdateFileInfo.
                    return libraryData;
                }
                else
                    throw new CmsException(this.GetMessage("same file type"));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes a library item.
        /// </summary>
        /// <param name="id">The library item identifier.</param>
        /// <seealso cref="Jallavik.Cms.Content.ILibraryManager.Delete(long)" />
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                var library = new Jallavik.Cms.Library.EkLibrary(RequestInformation);
                // The item is loaded to learn its folder and type. An unknown id throws before any
                // permission check runs.
                var libraryData = this.GetItem(id);
                if (libraryData == null)
                {
                    throw new CmsException(this.GetMessage("library item no exists"));
                }
                // Permission is checked on the item's parent folder. The permission name comes
                // from the library type through GetPermissionType, which throws for a type it does
                // not list.
                if (this.IsAllowed(libraryData.ParentId, 0, "folder", this.GetPermissionType(libraryData.LibraryType), -1))
                {
                    library.DeleteLibraryItemByIDv2_0(libraryData.ParentId, libraryData.Id);
                }
                else
                {
                    // A missing permission raises System.Exception, while a missing item raises
                    // CmsException. Callers that catch by type must handle both.
                    var error = this.GetMessage("com: user does not have permission");
                    throw new System.Exception(error);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the library item.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <returns>
        /// A Jallavik.Cms.LibraryData representing the result
        /// </returns>
        /// <seealso cref="Jallavik.Cms.Content.ILibraryManager.GetItem(long)" />
        public LibraryData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                // GetItem is a GetList call with a single Id filter. Only the first match is used,
                // and null is returned when nothing matches.
                var criteria = new LibraryCriteria();
                criteria.AddFilter(LibraryProperty.Id, CriteriaFilterOperator.EqualTo, id);
                var libraryList = GetList(criteria);
                if(libraryList.Count > 0)
                {
                    var libraryItem = libraryList[0];
                    //get metadata now.
                    var metadataDefinitionList = this.Content.GetMetadataByFolder(libraryItem.ParentId);
                    if (metadataDefinitionList != null && metadataDefinitionList.Count > 0)
                    {
                        var contentMetadataHashtable = this.Content.GetContentMetadata(libraryItem.ContentId);                        
                        foreach (var item in metadataDefinitionList)
                        {
                            item.Text = contentMetadataHashtable[item.Name] as string;
                        }
                        // MetaData is assigned only when the folder has at least one definition;
                        // otherwise the item keeps whatever GetList produced.
                        libraryItem.MetaData = metadataDefinitionList.ToArray();
                    }

                    return libraryItem;
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the library criteria results.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>
        /// A list of Jallavik.Cms.LibraryData representing the results
        /// </returns>
        /// <seealso cref="Jallavik.Cms.Content.ILibraryManager.GetList(LibraryCriteria)" />
        public List<LibraryData> GetList(LibraryCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                // The DAL runs the query, and each returned item then has its assigned taxonomies
                // attached. A null list from the DAL is passed back as null without enrichment.
                var libList = this.LibraryManagerDal.GetList(criteria);
                if(libList != null)
                    libList.ForEach( ldi => FillLibraryDataProperties(ldi));

                return libList;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the list reference obsolete.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns></returns>
        List<Cms.LibraryData> Jallavik.Cms.Content.ILibraryManager.GetListRef(ref LibraryCriteria criteria)
        {
            // Explicit interface member taking criteria by ref. It forwards to GetList and never
            // assigns criteria, so the caller's reference is left unchanged.
            return GetList(criteria);
        }

        /// <summary>
        /// Gets the library item data by content identifier.
        /// </summary>
        /// <param name="contentId">The content identifier.</param>
        /// <param name="languageId">The language identifier.</param>
        /// <returns>
        /// A Jallavik.Cms.LibraryData representing the result
        /// </returns>
        public LibraryData GetLibraryItemByContentId(long contentId, int languageId = -9999)
        {
            // The lookup key is placed in a VB Collection under the key ContentID. The languageId,
            // including the default of -9999, is passed unchanged to EkLibrary.
            var library = new Jallavik.Cms.Library.EkLibrary(RequestInformation);
            var temp = new Microsoft.VisualBasic.Collection();
            temp.Add(contentId, "ContentID");
            var tempCol = library.GetLibraryItemByIDv4_5(temp, true, languageId);
            // An empty result collection converts to null.
            return ConvertCollectionToLibraryData(tempCol);
        }

        /// <summary>
        /// Lazy ContentManager object
        /// </summary>
        private EkContent _ekcontent;

        /// <summary>
        /// Fills the Library data properties.
        /// </summary>
        /// <param name="libdata">The LibraryData instance</param>
        /// <returns></returns>
        private LibraryData FillLibraryDataProperties(LibraryData libdata)
        {
            // Created here on first use. ValidateMetadataLibraryData also assigns this field,
            // replacing it with a fresh instance each time it validates.
            if(this._ekcontent == null)
            {
                this._ekcontent = new EkContent(this.RequestInformation);
            }

            // assigned taxonomies
            var assignedTaxonomies = this._ekcontent.ReadAllAssignedCategory(libdata.ContentId);
            // Taxonomies are assigned only when at least one category exists, so an item with none
            // keeps its existing Taxonomies value.
            if(assignedTaxonomies != null && assignedTaxonomies.Length > 0)
            {
                libdata.Taxonomies = assignedTaxonomies;
            }

            return libdata;
        }

        /// <summary>
        /// Updates the file information.
        /// </summary>
        /// <param name="libraryData">The library data.</param>
        /// <param name="libraryStream">The file contents.</param>
        /// <param name="overwrite">if set to <c>true</c> [overwrite].</param>
        private void UpdateFileInfo(LibraryData libraryData, byte[] libraryStream, bool overwrite)
        {
            // Nothing happens when there is no file content, so metadata-only adds and updates
            // keep FileName exactly as given.
            if (libraryStream != null && libraryStream.Length > 0)
            {
                if (!String.IsNullOrEmpty(libraryData.FileName))
                {
                    // ValidateType runs first so that _config is loaded before its directories and
                    // extension lists are read below.
                    ValidateType(libraryData);
                    string server_path = null;
                    string file_name = null;
                    // Strips any directory part, checking forward slashes before backslashes. For
                    // example, '/uploads/files/a.png' gives 'a.png'.
                    if (libraryData.FileName.Contains("/")) file_name = libraryData.FileName.Substring(libraryData.FileName.LastIndexOf("/") + 1);
                    else if (libraryData.FileName.Contains("\\")) file_name = libraryData.FileName.Substring(libraryData.FileName.LastIndexOf("\\") + 1);
                    else file_name = libraryData.FileName;
                    // file_ext keeps its leading dot, for example '.png'. The dot is removed again
                    // for the list comparison below.
                    string file_ext = file_name.Substring(file_name.LastIndexOf("."));
                    // Image extensions go to the configured image directory and everything else to
                    // the file directory. The chosen directory is also the prefix stored in
                    // FileName.
                    if (IsListedExtension(_config.ImageExtensions, file_ext.Remove(0, 1)))
                    {
                        server_path = _config.ImageDirectory;
                    }
                    else
                    {
                        server_path = _config.FileDirectory;
                    }
                    string sitePath = null;

                    // Both branches map the same virtual directory, with forward slashes turned
                    // into backslashes. Without PhysicalSitePath, an empty mapping throws and any
                    // '\WorkArea' segment is removed from the mapped path.
                    if (!String.IsNullOrEmpty(this.RequestInformation.PhysicalSitePath))
                    {
                        sitePath = RequestInformationManager.MapPath(server_path.Replace("/", "\\"));
                    }
                    else
                    {
                        // we need to undo the API/settings logic which appends /WorkArea
                        sitePath = RequestInformationManager.MapPath(server_path.Replace("/", "\\"));
                        if (String.IsNullOrEmpty(sitePath))
                        {
                            string error = GetMessage("PhysicalSitePath required");
                            throw new CmsException(error);
                        }
                        sitePath = sitePath.Replace("\\WorkArea", "");
                    }

                    // The name without its extension, used to build numbered variants.
                    string _strBase = file_name.Replace(file_ext, "");
                    // The path is plain string concatenation, so sitePath must end with a
                    // separator for the file to land inside the directory.
                    var file = new FileInfo(string.Format("{0}{1}", sitePath, file_name));
                    FileStream fs = null;
                    int version = 0;
                    string new_fname = null;
                    // When the name is taken and overwrite is off, a counter is appended until a
                    // free name is found. With 'a.png' and 'a(1).png' present, the loop tries
                    // a(1).png and then a(2).png and keeps 'a(2).png'. The chosen name replaces
                    // file_name, so the stored FileName and the thumbnail both use it.
                    if (file.Exists && !overwrite)
                    {
                        while (file.Exists)
                        {
                            version += 1;
                            new_fname = string.Format("{0}({1}){2}", _strBase, version, file_ext);
                            file = new FileInfo(string.Format("{0}{1}", sitePath, new_fname));
                        }
                        file_name = new_fname;
                        fs = File.Create(file.FullName, libraryStream.Length);
                    }
                    else if (file.Exists & overwrite)
                    {
                        // FileMode.Create truncates the existing file before the new bytes are
                        // written.
                        fs = File.Open(file.FullName, FileMode.Create);
                    }
                    else if (!file.Exists)
                    {
                        // The target directory is created on demand when the first file is stored
                        // there.
                        if (!(Directory.Exists(sitePath)))
                        {
                            Directory.CreateDirectory(sitePath);
                        }
                        fs = File.Create(file.FullName, libraryStream.Length);
                    }
                    // The whole byte array is written in a single call.
                    fs.Write(libraryStream, 0, libraryStream.Length);
                    fs.Close();
                    fs.Dispose();

                    //Update the content object to reflect the name of the library item.
                    libraryData.FileName = string.Format("{0}{1}", server_path, file_name);

                    //Update the goodies if this is an image.
                    if (server_path == this._config.ImageDirectory)
                    {
                        //Update the thumbnail images.
                        EkFunctions.GenerateAssetthumbnail(sitePath, file_name);
                    }

                }
                else
                {
                    // Content with an empty file name is rejected rather than stored under no
                    // name.
                    string error = GetMessage("incorrect file name");
                    throw new CmsException(error);
                }
            }
        }

        /// <summary>
        /// Gets the file extension.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <returns></returns>
        private string GetFileExtension(string fileName)
        {
            // Returns the extension without its dot and with its case kept; for example,
            // 'report.PDF' gives 'PDF'. A name with no extension gives an empty string. A null
            // name also ends as an empty string, because the exception from calling Replace on the
            // null result is caught.
            string strReturnValue = "";
            try
            {
                strReturnValue = Path.GetExtension(fileName).Replace(".", "");
            }
            catch { strReturnValue = ""; }
            return strReturnValue;
        }

        /// <summary>
        /// Validates the type.
        /// </summary>
        /// <param name="libraryData">The library data.</param>
        private void ValidateType(LibraryData libraryData)
        {
            // Loads the folder settings on first use. The cached _config then stays tied to the
            // first ParentId seen by this instance.
            if (_config == null)
            {
                _config = this.GetLibrarySettings(libraryData.ParentId);
            }

            // The extension is lower-cased before checking. A name with no extension skips the
            // check entirely.
            string ext = GetFileExtension(libraryData.FileName).ToLower();
            if (!String.IsNullOrEmpty(ext))
            {
                bool validType = false;
                // TypeId 1 is checked against the image list and TypeId 2 against the file list;
                // any other TypeId is accepted. For example, TypeId 1 with 'doc.pdf' throws unless
                // 'pdf' is among the image extensions.
                switch (libraryData.TypeId)
                {
                    case 1:
                        validType = IsListedExtension(_config.ImageExtensions, ext);
                        break;
                    case 2:
                        validType = IsListedExtension(_config.FileExtensions, ext);
                        break;
                    default:
                        validType = true;
                        break;
                }
                if (!validType)
                {
                    throw new CmsException(GetMessage("invalid library item type"));
                }
            }
        }

        /// <summary>
        /// Determines whether an extension is one of the entries of a configured extension list.
        /// </summary>
        /// <param name="extensionList">The configured extension list.</param>
        /// <param name="ext">The extension without the leading dot.</param>
        /// <returns><c>true</c> if the extension matches an entry of the list.</returns>
        private static bool IsListedExtension(string extensionList, string ext)
        {
            // An empty list or an empty extension never matches.
            if (String.IsNullOrEmpty(extensionList) || String.IsNullOrEmpty(ext))
            {
                return false;
            }
            // Separators are inferred from the list itself: every character that is not a letter
            // or digit splits it. For example, '*.jpg;*.png' splits on '*', '.' and ';' into 'jpg'
            // and 'png'.
            char[] separators = extensionList.Where(c => !char.IsLetterOrDigit(c)).Distinct().ToArray();
            // Matching is case-insensitive and compares whole entries, so 'JPG' matches 'jpg' but
            // 'jp' does not.
            return extensionList.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                .Any(entry => String.Equals(entry.Trim(), ext, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Sets the type of the file.
        /// </summary>
        /// <param name="libraryData">The library data.</param>
        private void SetFileType(LibraryData libraryData)
        {
            if (_config == null)
            {
                _config = this.GetLibrarySettings(libraryData.ParentId);
            }

            bool fileTypeSet = false;
            // The extension keeps its case here; IsListedExtension compares case-insensitively.
            // The image list is checked first, so an extension listed in both lists becomes Image.
            var fileExt = GetFileExtension(libraryData.FileName);

            if (!string.IsNullOrEmpty(fileExt))
            {
                // check image extensions
                if (IsListedExtension(_config.ImageExtensions, fileExt))
                {
                    libraryData.LibraryType = LibraryType.Image;
                    fileTypeSet = true;
                }
                else if (IsListedExtension(_config.FileExtensions, fileExt))
                {
                    libraryData.LibraryType = LibraryType.File;
                    fileTypeSet = true;
                }
            }

            // Without a listed extension, the item becomes a quick link if it has a file name and
            // a ContentId, a hyperlink if it has only a file name, and is rejected otherwise. For
            // example, a name with no extension, such as 'About', with ContentId 0 becomes
            // HyperLink.
            if(!fileTypeSet)
            {
                if (!string.IsNullOrEmpty(libraryData.FileName) && libraryData.ContentId != 0)
                {
                    libraryData.LibraryType = LibraryType.QuickLink;
                }
                else if (!string.IsNullOrEmpty(libraryData.FileName))
                {
                    libraryData.LibraryType = LibraryType.HyperLink;
                }
                else{
                    throw new CmsException(GetMessage("invalid library item type"));
                }
            }
        }

        /// <summary>
        /// Gets the library settings.
        /// </summary>
        /// <param name="parentId">The parent identifier.</param>
        /// <returns></returns>
        private LibraryConfigData GetLibrarySettings(long parentId)
        {
            // A new EkLibrary is created for each call; callers cache the result in _config.
            var library = new Jallavik.Cms.Library.EkLibrary(RequestInformation);
            var config = library.GetLibrarySettings(parentId);
            return config;
        }

        /// <summary>
        /// Gets the type of the permission.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns></returns>
        /// <exception cref="System.Exception">com: unknown library type</exception>
        private string GetPermissionType(LibraryType type)
        {
            string permType = null;
            // Maps each library type to the permission name that Delete checks; any other value
            // throws.
            switch (type)
            {
                case LibraryType.Image:
                    permType = "AddToImageLib";
                    break;
                case LibraryType.File:
                    permType = "AddToFileLib";
                    break;
                case LibraryType.HyperLink:
                    permType = "AddToHyperlinkLib";
                    break;
                case LibraryType.QuickLink:
                    permType = "AddToQuicklinkLib";
                    break;
                case LibraryType.Form:
                    permType = "AddToFormLib";
                    break;
                default:
                    var error = this.GetMessage("com: unknown library type");
                    throw new Exception(error);
            }
            return permType;
        }

        /// <summary>
        /// Validates the metadata library data.
        /// </summary>
        /// <param name="libraryData">The Library data instance</param>
        private void ValidateMetadataLibraryData(LibraryData libraryData)
        {
            //validate metadata that is assigned to Library
            //if metatdata is required then to proceed add it must exists in metadata collection
            //if metadata is not required then it should not add any additional metadata else it would break.
            //exception should be thrown, if folder metadata does not match
            if (libraryData.TypeId == 2 || libraryData.TypeId == 3 || libraryData.TypeId == 1)
            {
                // Only TypeIds 1, 2 and 3 reach this check, and it replaces the shared _ekcontent
                // with a new instance.
                _ekcontent = new Jallavik.Cms.Content.EkContent(RequestInformation);
                var folderMetadataList = _ekcontent.GetMetadataByFolder(libraryData.ParentId);
                // Every required folder definition must appear, by Id, in the supplied MetaData. A
                // null MetaData throws as soon as any definition is required.
                foreach (var item in folderMetadataList)
                {
                    if (item.Required)
                    {
                        if (libraryData.MetaData != null)
                        {
                            var maxMetadata = libraryData.MetaData.Where(l => l.Id == item.Id);
                            if (maxMetadata == null || maxMetadata.Count() == 0)
                            {
                                throw new Exception(GetMessage("required metadata"));
                            }
                        }
                        else
                        {
                            throw new Exception(GetMessage("required metadata"));
                        }
                    }
                }

                // Every supplied entry must then match a folder definition by Id, so extra
                // metadata is rejected even when nothing is required. For example, if the folder
                // defines ids 5 (required) and 7, supplying 5 passes but supplying 5 and 9 throws.
                if (libraryData.MetaData != null)
                {
                    foreach (var metadata in libraryData.MetaData)
                    {
                        var maxMetadata = folderMetadataList.Where(m => m.Id == metadata.Id);
                        if (maxMetadata == null || maxMetadata.Count() == 0)
                        {
                            throw new Exception(GetMessage("only assigned folder metadata"));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Validates if category is required
        /// </summary>
        /// <param name="libraryData">The Library data instance</param>
        private void ValidateIsCategoryRequired(LibraryData libraryData)
        {
            // The folder decides the rules. When categories are required, at least one taxonomy
            // must be given, and every given taxonomy must be assigned to the folder.
            var folderData = this.Content.GetFolderById(libraryData.ParentId);

            if (folderData.IsCategoryRequired)
            {
                if (libraryData.Taxonomies == null || libraryData.Taxonomies.Length == 0)
                {
                    throw new Exception("Category required option is enabled, atleast one category is required.");
                }
                else
                {
                    var assignedTaxonomyStrList = this.LibraryManagerDal.GetAssignedTaxonomyForFolder(libraryData.ParentId);
                    // Ids are compared as strings against the folder's assigned list, and Except
                    // keeps any supplied id that is not assigned. For example, supplying 12 and 40
                    // against an assigned list of '12' and '15' leaves '40', which throws.
                    var inputTaxnomyStrList = Array.ConvertAll(libraryData.Taxonomies.Select(x => x.Id).ToArray(), lNumber => lNumber.ToString()).ToList<string>();
                    var unassignedTaxonomies = inputTaxnomyStrList.Except(assignedTaxonomyStrList.ToArray()).ToList();
                    if (unassignedTaxonomies.Count > 0)
                    {
                        throw new Exception("Only Assigned Folder category have to be set");
                    }
                }
            }
            else
            {
                // When categories are optional, supplied taxonomies are checked against the folder
                // only if the folder does not inherit taxonomy. With inheritance, any supplied
                // taxonomies are accepted.
                if (folderData.IsTaxonomyInherited == false)
                {
                    if (libraryData.Taxonomies != null && libraryData.Taxonomies.Length > 0)
                    {
                        var assignedTaxonomyStrList = this.LibraryManagerDal.GetAssignedTaxonomyForFolder(libraryData.ParentId);
                        var inputTaxnomyStrList = Array.ConvertAll(libraryData.Taxonomies.Select(x => x.Id).ToArray(), lNumber => lNumber.ToString()).ToList<string>();
                        var unassignedTaxonomies = inputTaxnomyStrList.Except(assignedTaxonomyStrList.ToArray()).ToList();
                        if (unassignedTaxonomies.Count > 0)
                        {
                            throw new Exception("Only Assigned Folder category have to be set");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Converts VB collection to Libarydata.
        /// </summary>
        /// <param name="tempCol">The temporary collection.</param>
        /// <returns>The Library data</returns>
        private LibraryData ConvertCollectionToLibraryData(Microsoft.VisualBasic.Collection tempCol)
        {
            // Returns null for an empty collection; otherwise the fields are read by fixed key
            // names.
            LibraryData tempData = null;
            if (tempCol.Count > 0)
            {
                tempData = new LibraryData();
                long db_val_l;
                int db_val_i;

                // TryParse leaves 0 on failure, so a non-numeric LibraryID yields Id 0.
                long.TryParse(tempCol["LibraryID"].ToString(), out db_val_l);
                tempData.Id = db_val_l;
                // ContentType, LibraryTypeId and FolderName are read only when their key is
                // present; the other keys are read directly.
                if (Common.EkFunctions.DoesKeyExist(tempCol, "ContentType"))
                {
                    int.TryParse(tempCol["ContentType"].ToString(), out db_val_i);
                    tempData.ContentType = db_val_i;
                }
                if (Common.EkFunctions.DoesKeyExist(tempCol, "LibraryTypeId"))
                {
                    int.TryParse(tempCol["LibraryTypeId"].ToString(), out db_val_i);
                    tempData.TypeId = db_val_i;
                }
                tempData.Title = tempCol["LibraryTitle"].ToString();
                tempData.LastEditDate = tempCol["LastEditDate"].ToString();
                tempData.DisplayLastEditDate = tempCol["DisplayLastEditDate"].ToString();
                tempData.DisplayDateCreated = tempCol["DisplayDateCreated"].ToString();
                DateTime db_val_d;
                DateTime.TryParse(tempCol["DateCreated"].ToString(), out db_val_d);
                tempData.DateCreated = db_val_d;
                // File names that point at downloadasset.aspx are made relative to the
                // application: the SitePath part of ApplicationPath becomes '/', and doubled
                // slashes are collapsed. For example, ApplicationPath '/site/WorkArea/', SitePath
                // '/site/' and file 'downloadasset.aspx?id=3' give
                // '/WorkArea/downloadasset.aspx?id=3'.
                if (tempCol["LibraryFileName"].ToString().ToLower().Contains("downloadasset.aspx"))
                {
                    tempData.FileName = (RequestInformation.ApplicationPath.Replace(RequestInformation.SitePath, "/") + tempCol["LibraryFileName"]).ToString().Replace("//", "/");
                }
                else
                {
                    tempData.FileName = tempCol["LibraryFileName"].ToString();
                }

                // Numeric fields are copied only when they parse to a positive value. Zero,
                // negative or non-numeric values leave the LibraryData defaults in place.
                if (int.TryParse(tempCol["ContentId"].ToString(), out db_val_i) && db_val_i > 0)
                {
                    tempData.ContentId = db_val_i;
                }

                if (long.TryParse(tempCol["UserId"].ToString(), out db_val_l) && db_val_l > 0)
                {
                    tempData.UserId = db_val_l;
                }

                if (int.TryParse(tempCol["Relative"].ToString(), out db_val_i) && db_val_i > 0)
                {
                    tempData.Relative = db_val_i;
                }

                tempData.EditorFirstName = tempCol["EditFname"].ToString();
                tempData.EditorLastName = tempCol["EditLname"].ToString();
                if (int.TryParse(tempCol["ContentLanguage"].ToString(), out db_val_i) && db_val_i > 0)
                {
                    tempData.LanguageId = db_val_i;
                }

                if (Common.EkFunctions.DoesKeyExist(tempCol, "FolderName"))
                {
                    tempData.FolderName = tempCol["FolderName"].ToString();
                }

                tempData.Type = tempCol["LibraryType"].ToString();

                if (long.TryParse(tempCol["ParentID"].ToString(), out db_val_l) && db_val_l > 0)
                {
                    tempData.ParentId = db_val_l;
                }

                // Searchable is set to true only for 1. Any other positive value sets it to false,
                // and non-positive values leave the default.
                if (int.TryParse(tempCol["Searchable"].ToString(), out db_val_i) && db_val_i > 0)
                {
                    tempData.Searchable = db_val_i == 1;
                }
            }
            return tempData;
        }
    }
}
