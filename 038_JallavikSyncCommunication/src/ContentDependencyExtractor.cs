using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Jallavik.Sync.SyncServices;
using System.IO;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Stateless: every method works only on the lists and objects passed in, so concurrent calls
    /// share nothing here.
    /// </summary>
    public static class ContentDependencyExtractor
    {
        #region Main Manager

        /// <summary>
        /// Every early exit returns the same empty list instead of null, so callers can always
        /// enumerate the result.
        /// </summary>
        public static List<ContentDependencyLink> Process(ContentDetail masterContentDetail, BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, ContentSyncCriteria criteria = null, bool isUnitTest = false)
        {
            var links = new List<ContentDependencyLink>();

            try
            {
                if (masterContentDetail == null)
                {
                    // A null master detail is accepted only when criteria carries a non-empty
                    // AssetID, AssetVersion and FolderPath. A library-file criteria without all
                    // three still exits here when the master detail is null.
                    if (criteria == null || (criteria != null && (string.IsNullOrEmpty(criteria.AssetID) || string.IsNullOrEmpty(criteria.AssetVersion) || string.IsNullOrEmpty(criteria.FolderPath))))
                    {
                        if (profile != null && profile.RequestState != null)
                        {
                            // The skipped status is recorded only when both the profile and its
                            // request state exist. The method returns either way.
                            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.DependencySyncSkipped, profile.RequestState.StatusInfo);
                        }
                        DebugWriter.WriteLine("contentdp", "Exiting as the content does not have any HTML to parse AND the content was not a managed asset OR a file either.");
                        return links;
                    }
                }

                if (profile == null)
                {
                    DebugWriter.WriteLine("contentdp", "Exiting as profile is NULL.");
                    return links;
                }

                // Each direction needs the paths that GetUrlsForComparison later lowercases:
                // Upstream needs both, Downstream the remote one, Direct the local one. A
                // direction not listed here passes without any path check.
                if (profile.SyncDirection == SyncDirection.Upstream)
                {
                    if (string.IsNullOrEmpty(profile.WebSitePath) || string.IsNullOrEmpty(profile.RemoteWebSitePath))
                    {
                        DebugWriter.WriteLine("contentdp", "Exiting as profile.WebSitePath OR profile.RemoteWebSitePath is NULL or BLANK in a bi-directional sync.");
                        return links;
                    }
                }
                else if (profile.SyncDirection == SyncDirection.Downstream)
                {
                    if (string.IsNullOrEmpty(profile.RemoteWebSitePath))
                    {
                        DebugWriter.WriteLine("contentdp", "Exiting as profile.RemoteWebSitePath is NULL or BLANK in a download sync.");
                        return links;
                    }
                }
                else if (profile.SyncDirection == SyncDirection.Direct)
                {
                    if (string.IsNullOrEmpty(profile.WebSitePath))
                    {
                        DebugWriter.WriteLine("contentdp", "Exiting as profile.WebSitePath is NULL or BLANK in a upload sync.");
                        return links;
                    }
                }

                // Full asset criteria take precedence over FileFolderType. A criteria that has
                // both is handled as a managed asset.
                if (criteria != null && (!string.IsNullOrEmpty(criteria.AssetID) && !string.IsNullOrEmpty(criteria.AssetVersion) && !string.IsNullOrEmpty(criteria.FolderPath)))
                {
                    HandleAssetOrFileContent(criteria, links);
                }
                else if (criteria != null && (criteria.FileFolderType.HasValue && (criteria.FileFolderType.Value == FolderToSync.AssetFile || criteria.FileFolderType.Value == FolderToSync.ImageFile || criteria.FileFolderType.Value == FolderToSync.ThumbnailImage)))
                {
                    // Only AssetFile, ImageFile and ThumbnailImage folder types reach this branch.
                    // Any other value falls through to HTML parsing.
                    HandleLibraryFileContent(criteria, links);
                }
                else
                {
                    // The master detail is never null here. A null detail with incomplete criteria
                    // returned at the first check, and a null detail with complete criteria took
                    // the asset branch.
                    HandleHtmlContent(masterContentDetail, profile, siteDbCommonData, isUnitTest, links);
                }

                // This runs before the parsers, so a thumbnail seeded above gains its full-size
                // image, and the parsers below then see both links.
                AddRealImageForThumbnailsToDependencyList(links);
                DebugWriter.WriteLine("contentdp", "Added images for thumbnails to links..");

                // The alias, library-link, asset and content-block steps all receive the same list
                // in turn, so each one sees whatever the earlier steps left in it.
                AliasTargetUrlExtractor.ExtractAliasTargetUrls(profile, links, siteDbCommonData);

                LibraryUrlLinkHandler.GetEntityTypeDetailsForUnknownLinks(profile, links, siteDbCommonData);

                AssetLinkParser.ParseEmbeddedAssetLinks(profile, links, siteDbCommonData);
                DebugWriter.WriteLine("contentdp", "Parsed embedded asset links.");

                LibraryLinkParser.ParseLibraryLinks(profile, links, siteDbCommonData);
                DebugWriter.WriteLine("contentdp", "Parsed library links.");

                EmbeddedContentBlockParser.ParseEmbeddedContentBlocks(profile, links, siteDbCommonData);
                DebugWriter.WriteLine("contentdp", "Parsed embedded content blocks.");

                // This must stay last so that thumbnail variants are made for image links added by
                // any earlier step. It skips names starting with "thumb_", so the links added at
                // the top are not thumbnailed again.
                AddImageThumbnailsToDependencyList(links);
                DebugWriter.WriteLine("contentdp", "Added image thumbnails to links, if images were present..");
            }
            catch (Exception exception)
            {
                // Any failure in the steps above is logged with every input, and the partly filled
                // list is still returned below.
                ConsoleWriter.WriteLine(exception, masterContentDetail, profile, siteDbCommonData, criteria, isUnitTest);
            }
            DebugWriter.WriteLine("contentdp", string.Format("Retrieved {0} distinct URLs from contents.", links.Count));
            return links;
        }

        /// <summary>
        /// Handle Library File Content. This is an uploaded library file (image or thumbnail image) in its own right.
        /// </summary>
        /// 
        /// <remarks>
        /// If the master content ID is being processed and it's type is uploaded image file, thumbnail image or file,
        /// the content (usually a PDF or image file) need to be pushed downstream and there is no HTML to parse.
        /// </remarks>
        /// 
        /// <param name="criteria">The content sync criteria.</param>
        /// <param name="links">The content dependency links list.</param>
        private static void HandleLibraryFileContent(ContentSyncCriteria criteria, List<ContentDependencyLink> links)
        {
            try
            {
                DebugWriter.WriteLine("contentdp", "The item is a library file (uploaded image/ file) in its own right.");

                // Only the ID and language are set on this parent detail, because there is no HTML
                // to read for a library file.
                var detail = new ContentDetail();
                detail.ContentId = criteria.ContentId;
                detail.LanguageId = criteria.ContentLanguage;

                var link = new ContentDependencyLink();
                link.ParentContent = detail;
                // The folder type comes straight from the criteria, so the link is already
                // classified and never goes through folder matching.
                link.SpecialFolderType = criteria.FileFolderType;
                link.IsRelativePath = true;
                // FileRelativeUrl is used as given and is flagged relative without checking for a
                // leading slash.
                link.FullLinkUrl = criteria.FileRelativeUrl;
                links.Add(link);
                DebugWriter.WriteLine("contentdp", string.Format("Added link: {0}", StateExtractor.GetPropertyValues(link, 200, 2)), 2);
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception, criteria, links);
            }
        }

        /// <summary>
        /// Handle HTML Content.
        /// </summary>
        /// 
        /// <remarks>
        /// All other content types with the exception of library files (uploaded image/ file).
        /// </remarks>
        /// 
        /// <param name="masterContentDetail">The master content detail.</param>
        /// <param name="profile">The profile.</param>
        /// <param name="siteDbCommonData">The site Db common data.</param>
        /// <param name="isUnitTest">true to is unit test, false to is not unit test.</param>
        /// <param name="links">The content dependency links list.</param>
        private static void HandleHtmlContent(ContentDetail masterContentDetail, BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, bool isUnitTest, List<ContentDependencyLink> links)
        {
            try
            {
                DebugWriter.WriteLine("contentdp", "The item is an HTML content block.");
                // The list and the map are filled together, so every name in the list is also a
                // key in the map. FindDependencyFoldersForLinks indexes the map by those names and
                // relies on this.
                var dependencyPhysicalFolders = new List<string>();
                var dependencyFolderLookUp = new Dictionary<string, FolderToSync>();
                CreateDependencyFoldersMetadata(profile, dependencyPhysicalFolders, dependencyFolderLookUp, isUnitTest);
                // Returns only the site roots required by the profile's direction, which Process
                // has already checked are non-empty.
                var urlsToCompareAgainst = GetUrlsForComparison(profile);
                ParseContentBlockHTMLForLinks(masterContentDetail, profile, siteDbCommonData, links, dependencyPhysicalFolders, 
                                              dependencyFolderLookUp, urlsToCompareAgainst);
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception, masterContentDetail, profile, siteDbCommonData, isUnitTest, links);
            }
        }

        /// <summary>
        /// Handle Asset File Content. This is an managed asset or file in its own right.
        /// </summary>
        /// 
        /// <remarks>
        /// If the master content ID is being processed and it's type is managed asset or file,
        /// the content (usually a PDF or image file) need to be pushed downstream and there is no HTML to parse.
        /// </remarks>
        /// 
        /// <param name="criteria">The content sync criteria.</param>
        /// <param name="links">The content dependency links list.</param>
        private static void HandleAssetOrFileContent(ContentSyncCriteria criteria, List<ContentDependencyLink> links)
        {
            try
            {
                DebugWriter.WriteLine("contentdp", "The item is a managed asset or file in its own right.");

                var detail = new ContentDetail();
                detail.ContentId = criteria.ContentId;
                detail.LanguageId = criteria.ContentLanguage;

                var link = new ContentDependencyLink();
                link.ParentContent = detail;
                link.SpecialFolderType = FolderToSync.ManagedAssetFile;
                link.IsRelativePath = true;
                // The URL is built from the content ID alone. For example, ContentId 42 gives
                // "/workarea/downloadasset.aspx?id=42". AssetVersion and FolderPath are only used
                // to choose this branch.
                link.FullLinkUrl = string.Format("/workarea/downloadasset.aspx?id={0}", criteria.ContentId);
                links.Add(link);
                DebugWriter.WriteLine("contentdp", string.Format("Added link: {0}", StateExtractor.GetPropertyValues(link, 200, 2)), 2);
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception, criteria, links);
            }
        }
        #endregion
        #region Helper methods

        /// <summary>
        /// Parses content block HTML for links
        /// </summary>
        /// 
        /// <param name="masterContentDetail">The master content detail.</param>
        /// <param name="profile">The profile.</param>
        /// <param name="siteDbCommonData">The site Db common data.</param>
        /// <param name="links">The links list to add links to.</param>
        /// <param name="dependencyPhysicalFolders">Physical folder names to compare against.</param>
        /// <param name="dependencyFolderLookUp">The lookup for URLs to special folder enum.</param>
        /// <param name="urlsToCompareAgainst">The URLs to compare against.</param>
        private static void ParseContentBlockHTMLForLinks(ContentDetail masterContentDetail, BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, List<ContentDependencyLink> links,
                                                          List<string> dependencyPhysicalFolders, Dictionary<string, FolderToSync> dependencyFolderLookUp, List<string> urlsToCompareAgainst)
        {
            // Without an ID, the list is left as it was, and no metadata, HTML or folder step
            // runs.
            if (!masterContentDetail.ContentId.HasValue)
            {
                DebugWriter.WriteLine("contentdp", "Skipping execution as content id is NULL.");
                return;
            }

            DebugWriter.WriteLine("contentdp", string.Format("Master Content Details: {0}", StateExtractor.GetPropertyValues(masterContentDetail, 200, 2)), 2);

            // The metadata parser runs first, so the duplicate checks in the extraction steps
            // below also see the links it added.
            if (CommonConfig.EnableMetadataEvalInDependencySync())
            {
                ContentBlockMetadataParser.ParseMetadata(profile, links, siteDbCommonData, masterContentDetail);
                DebugWriter.WriteLine("contentdp", "Parsed Content Metadata.");
            }
            else
            {
                DebugWriter.WriteLine("contentdp", "Skipped parsing content metadata as configured.");
            }

            // Content and summary HTML append to the same list. A URL found in both is kept once,
            // because stored URLs are lowercased and compared before each add.
            ExtractUrlsFromHtml(masterContentDetail.ContentHtml, links, masterContentDetail);
            DebugWriter.WriteLine("contentdp", "Extracted URLs from content HTML.");

            ExtractUrlsFromHtml(masterContentDetail.SummaryHtml, links, masterContentDetail);
            DebugWriter.WriteLine("contentdp", "Extracted URLs from summary HTML.");

            ExtractMetadataImageUrl(links, masterContentDetail);
            DebugWriter.WriteLine("contentdp", "Extracted metadata image URL if it exists.");
            
            // Normalizing must come after every extraction step so that all links, including the
            // metadata image, are made relative or removed.
            RemoveUnwantedAbsoluteUrls(urlsToCompareAgainst, links);
            DebugWriter.WriteLine("contentdp", "Removed unwanted absolute URLs from content links.");

            // Folder matching looks for "/name/" segments, so it must run after absolute URLs have
            // been reduced to relative paths.
            FindDependencyFoldersForLinks(links, dependencyPhysicalFolders, dependencyFolderLookUp);
            DebugWriter.WriteLine("contentdp", "Mapped folders to URL links.");
        }

        /// <summary>
        /// Adds the real image for the thumbnails to the dependency list
        /// </summary>
        /// 
        /// <param name="links">The links list to add links to.</param>
        internal static void AddRealImageForThumbnailsToDependencyList(List<ContentDependencyLink> links)
        {
            // New links are collected apart from the list, so the loop below never visits or
            // re-matches a link it has just created.
            var linksToAdd = new List<ContentDependencyLink>();

            for (int linksCtr = 0; linksCtr < links.Count; linksCtr++)
            {
                string fileName = links[linksCtr].GetFileName();

                // For example, the file name "thumb_logo.png" gives "logo.png". Every link's file
                // name is then searched for "/logo.png", and a clone is added only when none
                // contains it.
                if (!string.IsNullOrEmpty(fileName) && fileName.ToLower().StartsWith("thumb_"))
                {
                    string regularImageName = fileName.ToLower().Replace("thumb_", "");
                    int numRegularImage = links.Where(p => !string.IsNullOrEmpty(p.GetFileName()) && p.GetFileName().ToLower().IndexOf("/" + regularImageName) > -1).Count();
                    if (numRegularImage == 0)
                    {
                        DebugWriter.WriteLine("contentdp", string.Format("Thumbnail '{0}' detected, but not real image for it.", links[linksCtr].GetFileName()));

                        //Adds the real image link for the thumbnail.
                        var clone = links[linksCtr].Clone() as ContentDependencyLink;
                        // The whole URL is lowercased and every "thumb_" is removed, including any
                        // in folder names. For example, "/Images/thumb_Logo.png" becomes
                        // "/images/logo.png".
                        clone.FullLinkUrl = clone.FullLinkUrl.ToLower().Replace("thumb_", "");
                        linksToAdd.Add(clone);
                    }
                }
            }

            if (linksToAdd.Count > 0)
            {
                links.AddRange(linksToAdd);
            }
        }

        /// <summary>
        /// Adds the image thumbnails to dependency list.
        /// </summary>
        /// 
        /// <param name="links">The links list to add links to.</param>
        internal static void AddImageThumbnailsToDependencyList(List<ContentDependencyLink> links)
        {
            try
            {
                // An empty list returns at once, without reading the image extension
                // configuration.
                if (links.Count == 0)
                {
                    return;
                }

                // Matching uses Path.GetExtension on the lowercased name, which keeps the dot
                // (".jpg"), so the configured entries must have the same form to match.
                var imageExtList = CommonConfig.GetImageExtensionListForDependencySync();
                var linksToAdd = new List<ContentDependencyLink>();

                for (int linksCtr = 0; linksCtr < links.Count; linksCtr++)
                {
                    var fileName = links[linksCtr].GetFileName();

                    // Names already starting with "thumb_" are skipped, so a thumbnail never gets
                    // a thumbnail of its own.
                    if (!string.IsNullOrEmpty(fileName) && !fileName.ToLower().StartsWith("thumb_") && imageExtList.Contains(System.IO.Path.GetExtension(fileName.ToLower())))
                    {
                        DebugWriter.WriteLine("contentdp", string.Format("{0} is recognized as an image from the extension.", fileName));

                        var clone = links[linksCtr].Clone() as ContentDependencyLink;
                        // A case-sensitive replace of every occurrence of the file name. For
                        // example, "/uploadedimages/photo.jpg" becomes
                        // "/uploadedimages/thumb_photo.jpg".
                        clone.FullLinkUrl = clone.FullLinkUrl.Replace(fileName, "thumb_" + fileName);
                        linksToAdd.Add(clone);

                        DebugWriter.WriteLine("contentdp", string.Format("The thumbnail URL is: {0}", clone.FullLinkUrl));

                        ContentDependencyLink thumbnailForPNG = null;
                        // A .jpg image also gets a .png thumbnail. For example, "photo.jpg" adds
                        // "thumb_photo.png".
                        if(fileName.ToLower().EndsWith(".jpg"))
                        {
                            thumbnailForPNG = links[linksCtr].Clone() as ContentDependencyLink;
                            thumbnailForPNG.FullLinkUrl = thumbnailForPNG.FullLinkUrl.Replace(fileName, "thumb_" + fileName.Replace(".jpg", ".png"));
                            linksToAdd.Add(thumbnailForPNG);

                            DebugWriter.WriteLine("contentdp", string.Format("The additional thumbnail URL is: {0}", thumbnailForPNG.FullLinkUrl));
                        }
                        
                        thumbnailForPNG = links[linksCtr].Clone() as ContentDependencyLink;
                        // A wildcard thumbnail is added for every recognized image. For example,
                        // "photo.gif" adds "thumb_photo.*". A .jpg image therefore adds three
                        // links in all, and any other image adds two.
                        thumbnailForPNG.FullLinkUrl = thumbnailForPNG.FullLinkUrl.Replace(fileName, "thumb_" + fileName.Replace(Path.GetExtension(fileName), ".*"));
                        linksToAdd.Add(thumbnailForPNG);

                        DebugWriter.WriteLine("contentdp", string.Format("The additional thumbnail URL is: {0}", thumbnailForPNG.FullLinkUrl));
                    }
                }

                if (linksToAdd.Count > 0)
                {
                    links.AddRange(linksToAdd);
                }
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception, links);
            }
        }

        /// <summary>
        /// Creates directory metadata for known directories.
        /// </summary>
        /// 
        /// <param name="profile">The profile.</param>
        /// <param name="dependencyPhysicalFolders">The directories list.</param>
        /// <param name="dependencyFolderLookUp">The URL to folder mapping.</param>
        /// <param name="isUnitTest">true to is unit test, false to is not unit test.</param>
        private static void CreateDependencyFoldersMetadata(BasicSyncProfile profile, List<string> dependencyPhysicalFolders, Dictionary<string, FolderToSync> dependencyFolderLookUp, bool isUnitTest)
        {
            AddToDependencyFolders(profile.UploadedImagesPath, FolderToSync.ImageFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.RemoteUploadedImagesPath, FolderToSync.ImageFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.UploadedFilesPath, FolderToSync.AssetFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.RemoteUploadedFilesPath, FolderToSync.AssetFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.PrivateAssetsPath, FolderToSync.PrivateAssetFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.RemotePrivateAssetsPath, FolderToSync.PrivateAssetFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.AssetsPath, FolderToSync.StandardAssetFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.RemoteAssetsPath, FolderToSync.StandardAssetFile, dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.WorkareaPath, FolderToSync.WorkareaFile,  dependencyPhysicalFolders, dependencyFolderLookUp);
            AddToDependencyFolders(profile.RemoteWorkareaPath, FolderToSync.WorkareaFile, dependencyPhysicalFolders, dependencyFolderLookUp);

            // A missing site path ends discovery after the known folders, so the remote
            // subdirectory lookup below is skipped as well.
            if (!Directory.Exists(profile.SitePath))
            {
                DebugWriter.WriteLine("warning", string.Format("The site path '{0}' does NOT exist. This is very unusual, but normal for Azure EWS.", profile.SitePath));
                return;
            }

            var directories = new DirectoryInfo(profile.SitePath).GetDirectories("*.*", SearchOption.TopDirectoryOnly);
            // A directory is skipped when its own name is already registered. It is kept only when
            // at least one registered name does not appear after a backslash in its full path. If
            // no profile path was set, the list is empty, Exists is false, and nothing is added.
            // ToList finishes the filter before the loop below adds to the list.
            var localSubDirectories = directories.Where(p => !dependencyPhysicalFolders.Contains(Path.GetFileName(p.FullName).ToLower()) && dependencyPhysicalFolders.Exists(d => p.FullName.ToLower().IndexOf("\\" + d.ToLower()) == -1)).ToList();
            for (int loopCtr = 0; loopCtr < localSubDirectories.Count; loopCtr++)
            {
                // The site path is passed as the prefix, so the stored name is relative to it. For
                // example, "C:\site\products" with prefix "C:\site" is stored as "products" with
                // type VirtualDirectoryPath.
                AddToDependencyFolders(localSubDirectories[loopCtr].FullName, FolderToSync.VirtualDirectoryPath, dependencyPhysicalFolders, dependencyFolderLookUp, profile.SitePath);
            }

            // Unit tests stop here, so the remote site is never contacted.
            if (!isUnitTest)
            {
                var remoteSubDirectories = default(DirectoryInfo[]);
                var siteCmmServiceUrl = ServerUrlParser.GetSiteCommServiceUrl(profile.RemoteUrl);
                // If the service URL points at the local server, the directories are read
                // in-process. Otherwise they are fetched through the helper using that URL.
                if (EnvironmentHelper.IsLocalServerCall(siteCmmServiceUrl))
                {
                    var siteCommunicationService = new SiteCommunicationService();
                    remoteSubDirectories = siteCommunicationService.GetAllSubDirectories(profile.RemoteSitePath, SearchOption.TopDirectoryOnly);
                }
                else
                {
                    var directoryList = SiteCommServiceHelper.GetRemoteSubFolders(profile.RemoteSitePath, siteCmmServiceUrl, SearchOption.TopDirectoryOnly);
                    remoteSubDirectories = directoryList.ToArray();
                }
                // The same filter as for local directories, applied to the remote list, which now
                // also includes the local names just registered.
                var remoteSubDirectoriesList = remoteSubDirectories.Where(p => !dependencyPhysicalFolders.Contains(Path.GetFileName(p.FullName).ToLower()) && dependencyPhysicalFolders.Exists(d => p.FullName.ToLower().IndexOf("\\"+d.ToLower()) == -1)).ToList();

                for(int loopCtr = 0; loopCtr < remoteSubDirectoriesList.Count; loopCtr++)
                {
                    // Names are made relative to the remote site path, the same way local ones are
                    // made relative to the site path.
                    AddToDependencyFolders(remoteSubDirectoriesList[loopCtr].FullName, FolderToSync.VirtualDirectoryPath, dependencyPhysicalFolders, dependencyFolderLookUp, profile.RemoteSitePath);
                }
            }
        }

        /// <summary>
        /// Adds to dependency folders.
        /// </summary>
        /// 
        /// <param name="path">The path.</param>
        /// <param name="specialFolder">The special folder.</param>
        /// <param name="dependencyPhysicalFolders">The directories list.</param>
        /// <param name="dependencyFolderLookUp">The URL to folder mapping.</param>
        /// <param name="pathPrefix">The path prefix.</param>
        private static void AddToDependencyFolders(string path, FolderToSync specialFolder, List<string> dependencyPhysicalFolders, Dictionary<string, FolderToSync> dependencyFolderLookUp, string pathPrefix = null)
        {
            // A null or empty path is ignored, so unset profile folders add nothing.
            if (!string.IsNullOrEmpty(path))
            {
                string pathToAdd = null;

                if (pathPrefix == null)
                {
                    // Without a prefix, only the last segment is kept and lowercased.
                    pathToAdd = Path.GetFileName(path).ToLower();
                }
                else
                {
                    // The prefix and its trailing backslash are removed before lowercasing, so the
                    // removal is case-sensitive. A path that does not start with the prefix is
                    // kept whole.
                    pathToAdd = path.Replace(pathPrefix + "\\", "").ToLower();
                }

                // The first registration of a name wins, and later calls with another folder type
                // for that name change nothing.
                if (!dependencyPhysicalFolders.Contains(pathToAdd))
                {
                    dependencyPhysicalFolders.Add(pathToAdd);

                    if (!dependencyFolderLookUp.ContainsKey(dependencyPhysicalFolders[dependencyPhysicalFolders.Count - 1]))
                    {
                        dependencyFolderLookUp.Add(dependencyPhysicalFolders[dependencyPhysicalFolders.Count - 1], specialFolder);
                    }
                }
            }
        }

        /// <summary>
        /// This returns the absolute URLs to compare and replace relative URLs for.
        /// </summary>
        /// 
        /// <param name="profile">The profile.</param>
        /// 
        /// <returns>
        /// Known absolute URLs for the profile, which will be 
        /// compared against to remove absolute URLs.
        /// </returns>
        private static List<string> GetUrlsForComparison(BasicSyncProfile profile)
        {
            var urlsForComparison = new List<string>();

            // Values are lowercased because extracted links are stored in lowercase, and
            // RemoveUnwantedAbsoluteUrls compares them by substring. Any other direction returns
            // an empty list, which leaves absolute links untouched later.
            if (profile.SyncDirection == SyncDirection.Upstream)
            {
                urlsForComparison.Add(profile.WebSitePath.ToLower());
                urlsForComparison.Add(profile.RemoteWebSitePath.ToLower());
            }
            else if (profile.SyncDirection == SyncDirection.Downstream)
            {
                urlsForComparison.Add(profile.RemoteWebSitePath.ToLower());
            }
            else if (profile.SyncDirection == SyncDirection.Direct)
            {
                urlsForComparison.Add(profile.WebSitePath.ToLower());
            }

            return urlsForComparison;
        }

        /// <summary>
        /// Extracts relative URLs from HTML strings
        /// </summary>
        /// 
        /// <param name="targetHtml">The target HTML.</param>
        /// <param name="links">The links list to add matches to.</param>
        /// <param name="detail">The parent detail object.</param>
        private static void ExtractUrlsFromHtml(string targetHtml, List<ContentDependencyLink> links, ContentDetail detail)
        {
            // A null list is left alone instead of being created here, so the caller always owns
            // the list.
            if (links == null)
            {
                return;
            }
            if (!string.IsNullOrEmpty(targetHtml))
            {
                // Matches the double-quoted value right after href=" or src=". The value must
                // start with a slash or backslash, optionally preceded by http: or https:, and may
                // end in a limited query string. For example, src="/uploadedimages/a.png" yields
                // "/uploadedimages/a.png". Values such as "images/a.png" without a leading slash
                // are not matched.
                const string emailRegex = @"(?<=(href|src)="")(http:|https:)?[/\\](?:[A-Za-z0-9-._~!$&'()*+,;=:@ ]|%[0-9a-fA-F]{2})*([/\\](?:([A-Za-z0-9-._~!$&'()*+,;=:@ ]|%[0-9a-fA-F]{2}))*)*(?:\?[a-zA-Z0-9=/\\&;]+)?(?="")";
                var matches = Regex.Matches(targetHtml, emailRegex, RegexOptions.IgnoreCase);
                if (matches != null && matches.Count > 0)
                {
                    for (int k = 0; k < matches.Count; k++)
                    {
                        if (matches[k].Value != null)
                        {
                            // Because stored URLs are lowercase, comparing the lowercased match
                            // keeps the list free of repeats across both HTML fields.
                            if (!links.Exists(link => link.FullLinkUrl == matches[k].Value.ToLower()))
                            {
                                var fullLinkUrl = matches[k].Value.ToLower();
                                // Only a leading forward slash counts as relative. An http, https
                                // or backslash match is flagged false and is later removed or made
                                // relative.
                                var isRelativePath = fullLinkUrl.StartsWith("/");
                                links.Add(new ContentDependencyLink { FullLinkUrl = fullLinkUrl, IsRelativePath = isRelativePath, ParentContent = detail });
                            }
                        }
                    }
                }
                else
                {
                    // This branch runs only when nothing matched, so it logs a count of zero.
                    DebugWriter.WriteLine("contentdp", string.Format("{0} matches found.", matches.Count));
                }
            }
        }

        /// <summary>
        /// Extract Metadata image URL and add it to links list.
        /// </summary>
        /// 
        /// <param name="links">The links list to add links to.</param>
        /// <param name="detail">The parent detail object.</param>
        private static void ExtractMetadataImageUrl(List<ContentDependencyLink> links, ContentDetail detail)
        {
            if (detail != null && !string.IsNullOrEmpty(detail.MetadataImageRelPath))
            {
                if (!links.Exists(link => link.FullLinkUrl == detail.MetadataImageRelPath.ToLower()))
                {
                    var fullLinkUrl = detail.MetadataImageRelPath.ToLower();
                    // A leading slash is added. For example, "uploadedimages/og.png" becomes
                    // "/uploadedimages/og.png", so the relative flag below is always true.
                    if (!fullLinkUrl.StartsWith("/"))
                    {
                        fullLinkUrl = "/" + fullLinkUrl;
                    }
                    var isRelativePath = fullLinkUrl.StartsWith("/");
                    links.Add(new ContentDependencyLink { FullLinkUrl = fullLinkUrl, IsRelativePath = isRelativePath, ParentContent = detail });
                }
            }
            else
            {
                DebugWriter.WriteLine("contentdp", "detail is NULL or detail.MetadataImageRelPath is NULL or EMPTY.");
            }
        }

        /// <summary>
        /// Removes URLs that are absolute, that are not needed in (Content) dependency links.
        /// </summary>
        /// <param name="urlsToCompareAgainst">The URLs to compare against.</param>
        /// <param name="links">The links to process.</param>
        private static void RemoveUnwantedAbsoluteUrls(List<string> urlsToCompareAgainst, List<ContentDependencyLink> links)
        {
            // With no site roots to compare against, absolute links are neither removed nor
            // rewritten.
            if (urlsToCompareAgainst == null || urlsToCompareAgainst.Count == 0)
            {
                return;
            }
            if (links == null)
            {
                return;
            }
            // Iterating backwards lets RemoveAt drop entries without shifting links that have not
            // been visited yet.
            for (int k = links.Count - 1; k > -1; k--)
            {
                // Takes the first site root that appears inside the link but is not the whole
                // link. A link equal to a bare site root therefore finds no prefix, and since it
                // is flagged non-relative it is removed.
                var prefix = urlsToCompareAgainst.Where(p => links[k].FullLinkUrl.IndexOf(p) > -1 && links[k].FullLinkUrl != p).FirstOrDefault();
                if (string.IsNullOrEmpty(prefix))
                {
                    // Links with a null relative flag, which can come from other steps, are kept
                    // as they are.
                    if (links[k].IsRelativePath != null)
                    {
                        //If URL is not absolute, and not relative, remove it.
                        if (!links[k].IsRelativePath.Value)
                        {
                            // An absolute URL for a site outside the profile, or a backslash path,
                            // is dropped here.
                            links.RemoveAt(k);
                        }
                    }
                }
                else
                {
                    //Replace the URL prefix with an empty string in the URL string.
                    links[k].FullLinkUrl = links[k].FullLinkUrl.Replace(prefix, "");

                    // A root ending in a slash leaves "uploadedimages/a.png", so the slash is
                    // restored here to keep the "/name/" folder matching working.
                    if (!links[k].FullLinkUrl.StartsWith("/"))
                    {
                        links[k].FullLinkUrl = "/" + links[k].FullLinkUrl;
                    }

                    links[k].IsRelativePath = true;
                }
            }
        }

        /// <summary>
        /// Finds dependency folders for links.
        /// </summary>
        /// 
        /// <param name="links">The links to extract special folder to.</param>
        /// <param name="folderNames">The directory names.</param>
        /// <param name="dependencyFolderLookUp">The URL to folder mapping.</param>
        private static void FindDependencyFoldersForLinks(List<ContentDependencyLink> links, List<string> folderNames, Dictionary<string, FolderToSync> dependencyFolderLookUp)
        {
            if (links == null)
            {
                return;
            }

            // Without a lookup, no links are classified. Every name in folderNames must be a key
            // in the lookup, or the indexer below throws.
            if (dependencyFolderLookUp == null || dependencyFolderLookUp.Count == 0)
            {
                return;
            }
            var matchingFolders = new List<MatchedDependencyFolder>();
            for (int k = 0; k < links.Count; k++)
            {
                var firstMatch = default(MatchedDependencyFolder);
      
                // A folder matches only as a whole path segment. For example,
                // "/uploadedimages/a.png" matches "uploadedimages", but "/myuploadedimages/a.png"
                // does not.
                matchingFolders = folderNames.Where(p => links[k].FullLinkUrl.ToLower().IndexOf("/" + p + "/") > -1).Select(p => new MatchedDependencyFolder { FolderName = p, SpecialFolderType = dependencyFolderLookUp[p] }).ToList();

                if (matchingFolders.Count == 1)
                {
                    // A match overwrites any folder type already set on the link, for example one
                    // set by the metadata parser.
                    links[k].FolderName = matchingFolders[0].FolderName.Replace("/", @"\").ToLower();
                    links[k].SpecialFolderType = matchingFolders[0].SpecialFolderType;
                }
                else if (matchingFolders.Count > 1)
                {
                    // With several matches, the longest name wins. For example,
                    // "/uploadedimages/files/a.pdf" matching both "uploadedimages" and "files"
                    // picks "uploadedimages". On a tie in length, the name that comes first in
                    // folderNames is kept.
                    firstMatch = matchingFolders.OrderByDescending(p => p.FolderName.Length).FirstOrDefault();
                    links[k].FolderName = firstMatch.FolderName.Replace("/", @"\").ToLower();
                    links[k].SpecialFolderType = firstMatch.SpecialFolderType;
                }
                else
                {
                    DebugWriter.WriteLine("contentdp", string.Format("No folder match found for: {0}", links[k].FullLinkUrl));
                }

                //If special folder type has not been evaluated in above steps.
                if (links[k].SpecialFolderType == null)
                {
                    firstMatch = folderNames.Where(p => links[k].FullLinkUrl.ToLower().IndexOf("/" + p + "/") > -1).Select(p => new MatchedDependencyFolder { FolderName = p, SpecialFolderType = dependencyFolderLookUp[p] }).FirstOrDefault();
                    if (firstMatch != null)
                    {
                        links[k].FolderName = firstMatch.FolderName.ToLower();
                        links[k].SpecialFolderType = firstMatch.SpecialFolderType;
                    }
                }
            }
        }
        #endregion

        #region For unit tests

        /// <summary>
        /// This purely exists for unit tests, so some arbitrary private methods can be tested.
        /// </summary>
        /// 
        /// <param name="target">The target.</param>
        /// <param name="links">The links.</param>
        /// <param name="folderNames">The folder names.</param>
        /// <param name="dependencyFolderLookUp">The dependency folder look up.</param>
        /// <param name="urlsToCompareAgainst">The URLs to compare against.</param>
        /// <param name="detail">The detail.</param>
        public static void TestExtractRelativeUrlPaths(string target, List<ContentDependencyLink> links, List<string> folderNames, Dictionary<string, FolderToSync> dependencyFolderLookUp, List<string> urlsToCompareAgainst, ContentDetail detail)
        {
            // Runs the same extraction, normalization and folder matching as the HTML path, but
            // with folder data supplied by the caller, and without metadata parsing or directory
            // discovery.
            ExtractUrlsFromHtml(target, links, detail);
            RemoveUnwantedAbsoluteUrls(urlsToCompareAgainst, links);
            FindDependencyFoldersForLinks(links, folderNames, dependencyFolderLookUp);
        }

        /// <summary>
        /// This purely exists for unit tests, so some arbitrary private methods can be tested.
        /// </summary>
        /// 
        /// <param name="target">The target.</param>
        /// <param name="urlsToCompareAgainst">The URLs to compare against.</param>
        /// <param name="links">The links.</param>
        /// <param name="detail">The detail.</param>
        public static void TestExtractAbsoluteUrlPaths(string target, List<string> urlsToCompareAgainst,
                                                       List<ContentDependencyLink> links, ContentDetail detail)
        {
            // Only extraction and absolute URL handling run, so the links are left without folder
            // types.
            ExtractUrlsFromHtml(target, links, detail);
            RemoveUnwantedAbsoluteUrls(urlsToCompareAgainst, links);
        }

        #endregion

        /// <summary>
        /// "Dependency folder" used only for storing dependency information when a folder match is found.
        /// </summary>
        /// 
        /// <remarks>
        /// Do NOT move this to another class.
        /// </remarks>
        public class MatchedDependencyFolder
        {
            /// <summary>
            /// Nullable, but in this file it is always set from a lookup value.
            /// </summary>
            public FolderToSync? SpecialFolderType { get; set; }
            /// <summary>
            /// The registered lowercase name. Links receive it with forward slashes turned into
            /// backslashes on the main match path.
            /// </summary>
            public string FolderName { get; set; }
        }
    }
}
