/*
 * Packs and unpacks the image behind a ResponsiveImage.ascx widget. PackWidgetDependencies reads
 * the library id stored under ContentBlockId in the widget's XML settings. It downloads that
 * image, base64-encodes it into a PackedResponsiveImage, serializes it into a WidgetDependency and
 * replaces the settings value with the dependency's new Guid. UnpackWidgetDependencies reverses
 * this: it finds the dependency by that Guid, writes the decoded file under uploadedimages in the
 * target folder's path, adds a library entry and writes the new library id back into the settings.
 * Entries already in the dependency list are reused, so an image referenced by several widgets is
 * handled once per list.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPages.CMS.Resolvers
{
    using Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Contracts.CampaignManagement;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.PageBuilder;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.Composition;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Security.Cryptography;
    using System.Text;
    using System.Xml.Linq;

    public class ResponsiveImageDependencyResolver : CmsBusinessObject, IDependencyResolver
    {
        /// <summary>
        /// Serializable carrier for one image: Id becomes the dependency's Guid, FileName holds
        /// only the bare file name, and Base64File holds the whole file content as base64 text.
        /// </summary>
        [Serializable]
        public class PackedResponsiveImage
        {
            public Guid Id;
            public string Title;
            public string FileName;
            public string Base64File;
        }

        /// <summary>
        /// Null when the parameterless constructor is used; the properties below then supply
        /// default services.
        /// </summary>
        private Jallavik.Storage.IFileService _fileService = null;
        private IFolderManager _folderManager = null;
        private ILibraryManager _libraryManager = null;

        public ResponsiveImageDependencyResolver()
        { }

        /// <summary>
        /// Streams the file at the physical site path plus fileNameAndPath through
        /// ToBase64Transform into memory. For example, a 10-byte file gives three 4-character
        /// blocks plus a padded final block, 16 characters in all.
        /// </summary>
        public PackedResponsiveImage PackResponsiveImage(Guid id, string title, string fileNameAndPath)
        {
            PackedResponsiveImage packed = new PackedResponsiveImage() 
            { 
                Id = id, 
                Title = title, 
                FileName = System.IO.Path.GetFileName(fileNameAndPath)
            };

            using (System.IO.Stream fileStream = FileService.DownloadStream(RequestInformation.PhysicalSitePath + fileNameAndPath))
            using (MemoryStream base64Stream = new MemoryStream())
            using(CryptoStream base64CryptoStream = new CryptoStream(base64Stream, new ToBase64Transform(), CryptoStreamMode.Write))
            {

                // Rewinds so the copy starts at the first byte; setting Position needs the
                // downloaded stream to support seeking.
                fileStream.Position = 0;
                fileStream.CopyTo(base64CryptoStream);
                // FlushFinalBlock writes the last partial 3-byte group with its = padding; without
                // it that trailing block would be missing from the text.
                base64CryptoStream.FlushFinalBlock();
                base64Stream.Position = 0;
                // Base64 output holds only ASCII characters, so it is turned back into a string
                // with the same encoding that UnpackResponsiveImageFile uses to get the bytes
                // again.
                packed.Base64File = Encoding.Default.GetString(base64Stream.ToArray());

            }

            return packed;
        }

        /// <summary>
        /// Decodes the base64 text as it is read through FromBase64Transform, buffers the binary in
        /// memory and uploads it to the physical site path under uploadedimages, the formatted
        /// folder path and the checked file name.
        /// </summary>
        public void UnpackResponsiveImageFile(PackedResponsiveImage packedResponsiveImage, FolderData folderdata)
        {
            string path = System.IO.Path.Combine(RequestInformation.PhysicalSitePath, "uploadedimages", FormatFolderPath(folderdata.NameWithPath), PackedFileName(packedResponsiveImage));

            using (MemoryStream binStream = new MemoryStream()) // File to upload
            using (MemoryStream base64Stream = new MemoryStream(Encoding.Default.GetBytes(packedResponsiveImage.Base64File))) // base64string to File binary
            using (CryptoStream base64CryptoStream = new CryptoStream(base64Stream, new FromBase64Transform(), CryptoStreamMode.Read))
            {
                base64CryptoStream.CopyTo(binStream);
                // Rewinds the buffer so UploadStream reads from the start instead of from the end
                // of the copied data.
                binStream.Position = 0;

                FileService.UploadStream(binStream, path);
            }
        }

        /// <summary>
        /// Uses the same relative path as UnpackResponsiveImageFile, without the physical site
        /// root, so the entry points at the uploaded file. The object returned by Add supplies the
        /// Id that becomes the dependency's LocalId.
        /// </summary>
        public LibraryData AddLibraryEntry(PackedResponsiveImage packedResponsiveImage, FolderData folderdata)
        {
            string path = System.IO.Path.Combine("uploadedimages", FormatFolderPath(folderdata.NameWithPath), PackedFileName(packedResponsiveImage));

            LibraryData libraryData = new LibraryData()
            {
                Teaser = "",
                Title = packedResponsiveImage.Title,
                ParentId = folderdata.Id,
                Type = "images",
                FileName = path,
            };

            libraryData = LibraryManager.Add(libraryData);

            return libraryData;
        }

        /// <summary>
        /// Turns spaces and apostrophes into underscores and drops dots; for example "Team's
        /// Files/v1.2" becomes "Team_s_Files/v12".
        /// </summary>
        private string FormatFolderPath(string path)
        {
            return path.Replace(" ", "_").Replace("'", "_").Replace(".", "");
        }

        /// <summary>
        /// Rejects an empty name, "." and "..", and any name that has a directory part. For
        /// example, "sub/pic.png" differs from its GetFileName result "pic.png" and throws, so the
        /// file always lands directly in the formatted folder.
        /// </summary>
        private static string PackedFileName(PackedResponsiveImage packedResponsiveImage)
        {
            string fileName = packedResponsiveImage.FileName;
            if (string.IsNullOrEmpty(fileName) || fileName == "." || fileName == ".." || fileName != System.IO.Path.GetFileName(fileName))
            {
                throw new ArgumentException("Invalid file name for responsive image: " + fileName);
            }

            return fileName;
        }

        /// <summary>
        /// Lets callers inject the request information and services; any service left null falls
        /// back in the properties below.
        /// </summary>
        internal ResponsiveImageDependencyResolver(Jallavik.Cms.Common.EkRequestInformation requestInformation,
            Jallavik.Storage.IFileService fileService, IFolderManager folderManager, ILibraryManager libraryManager)
        {
            base.RequestInformation = requestInformation;
            _fileService = fileService;
            _folderManager = folderManager;
            _libraryManager = libraryManager;
        }

        private Jallavik.Storage.IFileService FileService
        {
            // Without an injected service, every access creates a new FileService; nothing is
            // cached. The two manager properties below behave the same way with ObjectFactory.
            get { return _fileService ?? new Jallavik.Storage.FileService(); }
        }

        private IFolderManager FolderManager
        {
            get
            {
                return _folderManager ?? Jallavik.Cms.ObjectFactory.GetFolder();
            }
        }

        private ILibraryManager LibraryManager
        {
            get
            {
                return _libraryManager ?? Jallavik.Cms.ObjectFactory.GetLibraryManager();
            }
        }

        #region IDependencyResolver Members

        /// <summary>
        /// WidgetResolverManager compares this value to a widget's ControlURL, and it also tags
        /// this resolver's entries in the dependency list.
        /// </summary>
        public string WidgetTypeName
        {
            get { return "ResponsiveImage.ascx"; }
        }

        public Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData PackWidgetDependencies(Jallavik.Cms.Common.ContentBase pageBeingPacked, Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData dependencyData)
        {
            if (dependencyData == null) { throw new ArgumentNullException("dependencyData"); }
            if (dependencyData.CurrentWidget == null) { throw new ArgumentNullException("dependencyData.CurrentWidget"); }
            if (dependencyData.DependencyState == null) { throw new ArgumentNullException("dependencyData.DependencyState"); }
            if (pageBeingPacked == null) { throw new ArgumentNullException("pageBeingPacked"); }

            WidgetData currentWidget = dependencyData.CurrentWidget;
            List<WidgetDependency> dependencyState = dependencyData.DependencyState;

            // Widgets of any other type are returned with their settings and dependency list
            // unchanged.
            if (currentWidget.ControlURL != WidgetTypeName)
            {
                return new Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData() { DependencyState = dependencyState, CurrentWidget = currentWidget };
            }

            // Works on a copy, so the caller's list gains no entries; the copy is returned.
            List<WidgetDependency> newDependencies = new List<WidgetDependency>(dependencyState);

            XElement settings = XElement.Load(new StringReader(currentWidget.Settings));
            // The matching dataStore is the first one whose Property child reads ContentBlockId;
            // its Value child holds the library id. First() and Convert.ToInt64 throw if that
            // Value is missing or not numeric.
            XElement contentBlockSetting = settings.Descendants("dataStore").FirstOrDefault(a => { XElement element = a.Element("Property"); return element != null && element.Value == "ContentBlockId"; });

            if (contentBlockSetting != null)
            {
                XElement contentBlockId = contentBlockSetting.Descendants("Value").First();
                long responsiveImageId = Convert.ToInt64(contentBlockId.Value);

                // Matches on type and the invariant-culture id, so a second widget showing the
                // same image reuses the existing entry and its Guid instead of packing the file
                // again.
                WidgetDependency responsiveImageDependency = dependencyState.Find(d => d.DependencyType == this.WidgetTypeName && d.LocalId == responsiveImageId.ToString(CultureInfo.InvariantCulture));

                if (responsiveImageDependency == null)
                {
                    LibraryData responsiveImage = null;
                    try
                    {
                        responsiveImage = this.LibraryManager.GetItem(responsiveImageId);
                    }
                    catch
                    {
                        // Any failure from GetItem is replaced by this exception without the
                        // original as its inner exception; a null result throws the same message
                        // below.
                        throw new Cms.Common.CmsException("Could not retrieve referenced responsive image: " + responsiveImageId);
                    }

                    if (responsiveImage == null)
                    {
                        throw new Jallavik.Cms.Common.CmsException("Could not retrieve referenced responsive image: " + responsiveImageId);
                    }

                    // Each newly packed image gets a fresh Guid, which becomes the dependency's
                    // DependencyId.
                    PackedResponsiveImage packedResponsiveImage = PackResponsiveImage(Guid.NewGuid(), responsiveImage.Title, responsiveImage.FileName);
                    Guid newImageDependencyId = packedResponsiveImage.Id;
                    string serializedImage = Jallavik.Cms.Widget.Serialization.PBXmlSerializer.SerializeObject<PackedResponsiveImage>(packedResponsiveImage);

                    responsiveImageDependency = new WidgetDependency()
                    {
                        DependencyData = serializedImage,
                        DependencyType = this.WidgetTypeName,
                        DependencyId = newImageDependencyId,
                        LocalId = responsiveImageId.ToString(CultureInfo.InvariantCulture)
                    };

                    newDependencies.Add(responsiveImageDependency);
                }

                // The packed settings now hold the dependency Guid instead of the local library
                // id; UnpackWidgetDependencies parses it back with Guid.Parse.
                contentBlockId.Value = responsiveImageDependency.DependencyId.ToString();
            }

            StringBuilder settingsBuilder = new StringBuilder();
            TextWriter tw = new StringWriter(settingsBuilder);

            // A StringWriter reports UTF-16, so the saved text begins with a utf-16 declaration.
            // The next line removes that exact string so only the element markup is stored.
            settings.Save(tw, SaveOptions.DisableFormatting);

            currentWidget.Settings = settingsBuilder.ToString().Replace("<?xml version=\"1.0\" encoding=\"utf-16\"?>", "");

            // When no ContentBlockId setting exists, the settings are still re-serialized and the
            // copied list is returned without new entries.
            return new Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData() { DependencyState = newDependencies, CurrentWidget = currentWidget };
        }

        public Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData UnpackWidgetDependencies(long containerFolderId, Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData dependencyData)
        {
            if (dependencyData == null) { throw new ArgumentNullException("dependencyData"); }
            if (dependencyData.CurrentWidget == null) { throw new ArgumentNullException("dependencyData.CurrentWidget"); }
            if (dependencyData.DependencyState == null) { throw new ArgumentNullException("dependencyData.DependencyState"); }

            WidgetData currentWidget = dependencyData.CurrentWidget;
            List<WidgetDependency> dependencyState = dependencyData.DependencyState;

            if (currentWidget.ControlURL != WidgetTypeName)
            {
                return new Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData() { DependencyState = dependencyState, CurrentWidget = currentWidget };
            }

            XElement settings = XElement.Load(new StringReader(currentWidget.Settings));
            XElement contentBlockSetting = settings.Descendants("dataStore").FirstOrDefault(a => { XElement element = a.Element("Property"); return element != null && element.Value == "ContentBlockId"; });

            if (contentBlockSetting != null)
            {
                XElement contentBlockId = contentBlockSetting.Descendants("Value").First();
                // Throws FormatException when the value is not a Guid, for example settings that
                // still hold a plain library id.
                Guid responsiveImageGuid = Guid.Parse(contentBlockId.Value);

                // The Guid must have a matching entry of this type in the list; a missing entry is
                // reported as a manifest error.
                WidgetDependency responsiveImageDependency = dependencyState.FirstOrDefault(d => d.DependencyType == this.WidgetTypeName && d.DependencyId == responsiveImageGuid);
                if (responsiveImageDependency == null)
                {
                    throw new Jallavik.Cms.Common.CmsException("Missing data from manifest - ResponsiveImage: " + responsiveImageGuid);
                }

                // An empty LocalId means the image has not been created on this site yet. An entry
                // created earlier in this list already has a LocalId, so the file and library
                // entry are made only once.
                if (String.IsNullOrEmpty(responsiveImageDependency.LocalId))
                {
                    PackedResponsiveImage packedResponsiveImage;
                    try
                    {
                        packedResponsiveImage = Jallavik.Cms.Widget.Serialization.PBXmlSerializer.DeserializeObject<PackedResponsiveImage>(responsiveImageDependency.DependencyData);
                    }
                    catch (Exception ex)
                    {
                        throw new Cms.Common.CmsException("Could not deserialize packed item in manifest: " + responsiveImageGuid, ex);
                    }

                    if (String.IsNullOrEmpty(responsiveImageDependency.LocalId))
                    {
                        //get folder data, list targeted to
                        Cms.FolderData folderdata = this.FolderManager.GetItem(containerFolderId, false);
                        if (folderdata == null)
                        {
                            throw new Jallavik.Cms.Common.CmsException("Target folder does not exist: " + containerFolderId);
                        }

                        try
                        {
                            // The file is written before the library entry is added, so a failure
                            // in AddLibraryEntry leaves the uploaded file without an entry.
                            UnpackResponsiveImageFile(packedResponsiveImage, folderdata);
                        }
                        catch (Exception ex)
                        {
                            throw new Cms.Common.CmsException("Could not add responsive image to folder " + containerFolderId, ex);
                        }

                        LibraryData responsiveImageLibraryData;
                        try
                        {
                            responsiveImageLibraryData = AddLibraryEntry(packedResponsiveImage, folderdata);
                        }
                        catch (Exception ex)
                        {
                            throw new Cms.Common.CmsException("Could not add library entry for responsive image to folder " + containerFolderId, ex);
                        }

                        if (responsiveImageLibraryData == null)
                        {
                            throw new Jallavik.Cms.Common.CmsException("Could not add library entry for responsive image to folder " + containerFolderId);
                        }

                        // Sets LocalId on the shared entry object, so later widgets that reuse
                        // this dependency skip creating the image again.
                        responsiveImageDependency.LocalId = responsiveImageLibraryData.Id.ToString(CultureInfo.InvariantCulture);
                    }
                }

                // The settings now point at the local library item instead of the manifest Guid.
                contentBlockId.Value = responsiveImageDependency.LocalId.ToString(CultureInfo.InvariantCulture);

                StringBuilder settingsBuilder = new StringBuilder();
                TextWriter tw = new StringWriter(settingsBuilder);

                settings.Save(tw, SaveOptions.DisableFormatting);
                currentWidget.Settings = settingsBuilder.ToString().Replace("<?xml version=\"1.0\" encoding=\"utf-16\"?>", "");
            }

            // Returns the same list instance it received, including any LocalId values set above.
            return new Interfaces.PageBuilder.DependencyResolvers.DependencyResolverData() { DependencyState = dependencyState, CurrentWidget = currentWidget };
        }

        #endregion
    }
}
