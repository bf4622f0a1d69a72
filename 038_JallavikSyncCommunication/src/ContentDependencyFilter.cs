using Jallavik.FileSync.Common;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Extension methods related to the ContentDependencyLink type
    /// </summary>
    public static class ContentDependencyFilter
    {

        /// <summary>
        /// Get the list of folders to sync for the given dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of folders matching the dependencies</returns>
        public static List<FolderToSync> GetFoldersForDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            // Folders are appended in the fixed order of the checks below, so callers see that
            // order. Each folder appears at most once however many links point to it. A null or
            // empty list gives an empty list, never null, because every check returns false.
            List<FolderToSync> folders = new List<FolderToSync>();
            // This check runs before the public and private checks, so AssetLibrary always
            // precedes PublicFiles and PrivateFiles when they are present.
            if (ContainsAssetLibraryDependency(dependencyLinks))
            {
                folders.Add(FolderToSync.AssetLibrary);
            }
            if (ContainsAssetsDependency(dependencyLinks))
            {
                folders.Add(FolderToSync.PublicFiles);
            }
            if (ContainsCustomDependency(dependencyLinks))
            {
                folders.Add(FolderToSync.CustomFolders);
            }
            if (ContainsPrivateAssetsDependency(dependencyLinks))
            {
                folders.Add(FolderToSync.PrivateFiles);
            }
            if (ContainsUploadedFilesDependency(dependencyLinks))
            {
                folders.Add(FolderToSync.Files);
            }
            if (ContainsUploadedImagesDependency(dependencyLinks))
            {
                folders.Add(FolderToSync.Images);
            }
            if (ContainsWorkAreaDependency(dependencyLinks))
            {
                folders.Add(FolderToSync.WorkArea);
            }
            return folders;
        }

        /// <summary>
        /// Get the list of non-content block dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetNonContentBlockDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            // A null or empty input gives null rather than an empty list. A non-empty input with
            // no match gives an empty list, so callers must handle both.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                return null;
            }

            // A link whose IsContentBlock is unset counts as a non-content block. Only an explicit
            // true excludes it. For example, links flagged null, false and true give the first
            // two.
            return dependencyLinks.Where(
                p => (
                        (null == p.IsContentBlock) || 
                        (null != p.IsContentBlock && !p.IsContentBlock.Value)
                    )).ToList();
        }

        /// <summary>
        /// Determine whether the list holds custom folder dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>true if any dependency matches rule criteria</returns>
        public static bool ContainsCustomDependency(List<ContentDependencyLink> dependencyLinks)
        {
            bool retVal = false;
            // A null or empty list is treated as having no dependency rather than throwing.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = false;
            }

            else
            {
                // Where(...).Count() > 0 walks the whole list even after a match is found. The
                // result is the same as Any(), only slower on long lists.
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.CustomFolders == p.SpecialFolderType))).Count() > 0;
            }

            return retVal;
        }

        /// <summary>
        /// Get the list of custom folder dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetCustomDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            List<ContentDependencyLink> retVal = null;
            // A null or empty input gives null, while a list without custom links gives an empty
            // list. Callers must tell apart "no input" and "no match".
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = null;
            }
            else
            {
                // The null test on SpecialFolderType keeps links without a folder type out of the
                // result.
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.CustomFolders == p.SpecialFolderType))).ToList();
            }

            return retVal;
        }

        /// <summary>
        /// Determine whether the list holds uploaded images dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>true if any dependency matches rule criteria</returns>
        public static bool ContainsUploadedImagesDependency(List<ContentDependencyLink> dependencyLinks)
        {
            bool retVal = false;
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = false;
            }

            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.Images == p.SpecialFolderType))).Count() > 0;
            }

            return retVal;
        }

        /// <summary>
        /// Get the list of uploaded images dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetUploadedImagesDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            List<ContentDependencyLink> retVal = null;
            // This follows the same null-versus-empty rule as the other Get methods: null only for
            // null or empty input.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = null;
            }
            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.Images == p.SpecialFolderType))).ToList();
            }

            return retVal;
        }

        /// <summary>
        /// Determine whether the list holds uploaded files dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>true if any dependency matches rule criteria</returns>
        public static bool ContainsUploadedFilesDependency(List<ContentDependencyLink> dependencyLinks)
        {
            bool retVal = false;
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = false;
            }

            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.Files == p.SpecialFolderType))).Count() > 0;
            }

            return retVal;
        }

        /// <summary>
        /// Get the list of uploaded files dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetUploadedFilesDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            List<ContentDependencyLink> retVal = null;
            // This follows the same null-versus-empty rule as the other Get methods: null only for
            // null or empty input.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = null;
            }

            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.Files == p.SpecialFolderType))).ToList();
            }

            return retVal;
        }

        /// <summary>
        /// Determine whether the list holds assets dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>true if any dependency matches rule criteria</returns>
        public static bool ContainsAssetsDependency(List<ContentDependencyLink> dependencyLinks)
        {
            bool retVal = false;
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = false;
            }

            else
            {
                // PublicFiles links drive both this check and, through GetFoldersForDependencies,
                // the PublicFiles folder.
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.PublicFiles == p.SpecialFolderType))).Count() > 0;
            }

            return retVal;
        }

        /// <summary>
        /// Get the list of assets dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetAssetsDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            List<ContentDependencyLink> retVal = null;
            // This follows the same null-versus-empty rule as the other Get methods: null only for
            // null or empty input.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = null;
            }

            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.PublicFiles == p.SpecialFolderType))).ToList();
            }

            return retVal;
        }

        /// <summary>
        /// Determine whether the list holds private assets dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>true if any dependency matches rule criteria</returns>
        public static bool ContainsPrivateAssetsDependency(List<ContentDependencyLink> dependencyLinks)
        {
            bool retVal = false;
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = false;
            }
            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.PrivateFiles == p.SpecialFolderType))).Count() > 0;
            }

            return retVal;
        }

        /// <summary>
        /// Get the list of private assets dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetPrivateAssetsDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            List<ContentDependencyLink> retVal = null;
            // This follows the same null-versus-empty rule as the other Get methods: null only for
            // null or empty input.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = null;
            }
            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.PrivateFiles == p.SpecialFolderType))).ToList();
            }

            return retVal;
        }

        /// <summary>
        /// Determine whether the list holds workarea dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>true if any dependency matches rule criteria</returns>
        public static bool ContainsWorkAreaDependency(List<ContentDependencyLink> dependencyLinks)
        {
            bool retVal = false;
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = false;
            }
            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.WorkArea == p.SpecialFolderType))).Count() > 0;
            }

            return retVal;
        }

        /// <summary>
        /// Get the list of workarea dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetWorkAreaDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            List<ContentDependencyLink> retVal = null;
            // This follows the same null-versus-empty rule as the other Get methods: null only for
            // null or empty input.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = null;
            }
            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.WorkArea == p.SpecialFolderType))).ToList();
            }

            return retVal;
        }

        /// <summary>
        /// Determine whether the list holds public or private asset library dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>true if any dependency matches rule criteria</returns>
        public static bool ContainsAssetLibraryDependency(List<ContentDependencyLink> dependencyLinks)
        {
            bool retVal = false;
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                retVal = false;
            }
            else
            {
                retVal = dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.PublicFiles == p.SpecialFolderType) || (FolderToSync.PrivateFiles == p.SpecialFolderType))).Count() > 0;
            }

            return retVal;
        }

        /// <summary>
        /// Get the list of public or private asset library dependencies.
        /// </summary>
        /// <param name="dependencyLinks">dependency list to query</param>
        /// <returns>list of dependencies matching rule criteria</returns>
        public static List<ContentDependencyLink> GetAssetLibraryDependencies(List<ContentDependencyLink> dependencyLinks)
        {
            // Unlike the other Get methods, this one returns straight from each branch. The
            // null-versus-empty rule is the same.
            if (null == dependencyLinks || dependencyLinks.Count == 0)
            {
                return null;
            }
            else
            {
                return dependencyLinks.Where(p => ((null != p.SpecialFolderType) && (FolderToSync.PublicFiles == p.SpecialFolderType) || (FolderToSync.PrivateFiles == p.SpecialFolderType))).ToList();
            }
        }
    }
}
