/*
 * Holds a sync profile and package criteria and converts between those criteria and a SyncPackage.
 * ToSyncPackageInstance builds a package from each entity kind that ContainsCriteria reports as
 * non-empty, while UpdateState goes the other way after a sync, emptying the criteria through
 * Reset and refilling them from the synced package. The incoming direction guards each list with
 * List() checks instead of ContainsCriteria. Clone tries a deep copy through ObjectSerializer and
 * falls back to a shallow copy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System.Xml.Schema;
using Jallavik.Cms.CoreService;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// This class contains all the information required to sync all types of entities between two sites.
    /// It contains a list of all profiles required to sync all entities and a list of all entities to sync for each entity type.
    /// It is also able to maintain state after a given sync operation, allowing us to create a set of all entities synced.
    /// </summary>
    [DataContract]
    [Serializable]
    public class PackageSyncEnvelope : ICloneable
    {
        /// <summary>
        /// Public constructor, compatible with serialization, also prepopulates certin paramaters
        /// </summary>
        public PackageSyncEnvelope()
        {
            SyncProfile = new SyncProfileActions();
            PackageCriteria = new PackageSyncCriteria();
        }

        /// <summary>
        /// Validates the envelope. Throws an argument exception if no profile or package criteria is found
        /// </summary>
        public void Validate()
        {
            if (SyncProfile == null)
            {
                throw new ArgumentNullException("SyncProfile", "SyncProfile cannot be NULL.");
            }

            if (PackageCriteria == null)
            {
                throw new ArgumentNullException("PackageCriteria", "PackageCriteria cannot be NULL.");
            }
        }

        /// <summary>
        /// Verifies that the envelope contains a specific entity type 
        /// </summary>
        /// <param name="entity">the entity type to look for</param>
        public bool ContainsCriteria(PackagedEntity entity)
        {
            // Each case returns true only when PackageCriteria, the relevant collection and, for
            // package definitions, its PackageIds are non-null and hold at least one item; a null
            // PackageCriteria gives false for every entity.
            switch (entity)
            {
                case PackagedEntity.Content:
                    return PackageCriteria != null && PackageCriteria.SyncedContentCriteria != null &&
                        PackageCriteria.SyncedContentCriteria.Count > 0;
                case PackagedEntity.Folder:
                    return PackageCriteria != null && PackageCriteria.SyncedFolderCriteria != null &&
                        PackageCriteria.SyncedFolderCriteria.Count > 0;
                // Template files count as present when either the file path list or the folder
                // path list is non-empty, e.g. no files but one folder path gives true.
                case PackagedEntity.TemplateFile:
                    return PackageCriteria != null && PackageCriteria.SyncedTemplateFileCriteria != null
                        && ((PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths != null && PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths.Count > 0)
                        || ((PackageCriteria.SyncedTemplateFileCriteria.LocalFolderPaths != null && PackageCriteria.SyncedTemplateFileCriteria.LocalFolderPaths.Count > 0)));
                case PackagedEntity.PackageDefinition:
                    return PackageCriteria != null && PackageCriteria.SyncedPackageDefnCriteria != null 
                        && PackageCriteria.SyncedPackageDefnCriteria.PackageIds != null && PackageCriteria.SyncedPackageDefnCriteria.PackageIds.Count > 0;
                case PackagedEntity.Taxonomy:
                    return PackageCriteria != null && PackageCriteria.SyncedTaxonomyCriteria != null &&
                        PackageCriteria.SyncedTaxonomyCriteria.Count > 0;
                case PackagedEntity.Menu:
                    return PackageCriteria != null && PackageCriteria.SyncedMenuCriteria != null &&
                        PackageCriteria.SyncedMenuCriteria.Count > 0;
                case PackagedEntity.Collection:
                    return PackageCriteria != null && PackageCriteria.SyncedCollectionCriteria != null &&
                        PackageCriteria.SyncedCollectionCriteria.Count > 0;
                // Any PackagedEntity value not listed above reports false, so
                // ToSyncPackageInstance skips it.
                default:
                    return false;
            }
        }

        #region Serialized members

        /// <summary>
        /// the sync profile of the current envelope
        /// </summary>
        [DataMember]
        public SyncProfileActions SyncProfile { get; set; }

        /// <summary>
        /// the package criteria of the current envelope
        /// </summary>
        [DataMember]
        public PackageSyncCriteria PackageCriteria { get; set; }

        #endregion // Serialized members

        /// <summary>
        /// Converts the current syncpackage to a sync package package definition, required for package definition sync operations
        /// </summary>
        public SyncPackage ToSyncPackageInstance()
        {
            // PackageCriteria is read directly for PackageId, so it must be non-null here or this
            // throws NullReferenceException; Validate checks that.
            SyncPackage package = new SyncPackage();
            package.PackageId = PackageCriteria.PackageId;

            // Collections, menus and taxonomies are mapped field by field into new Packaged
            // objects, while content and folder criteria go through APITypeConverter.Convert.
            if (ContainsCriteria(PackagedEntity.Collection))
            {
                package.PackagedCollections = PackageCriteria.SyncedCollectionCriteria.Select(p => new PackagedCollection()
                {
                    CollectionId = p.CollectionID,
                    CollectionLanguage = p.CollectionLanguage
                }).ToList();
            }

            if (ContainsCriteria(PackagedEntity.Content))
            {
                package.PackagedContents = PackageCriteria.SyncedContentCriteria.Select(p => APITypeConverter.Convert(p)).ToList();
            }

            if (ContainsCriteria(PackagedEntity.Folder))
            {
                package.PackagedFolders = PackageCriteria.SyncedFolderCriteria.Select(p => APITypeConverter.Convert(p)).ToList();
            }

            if (ContainsCriteria(PackagedEntity.Menu))
            {
                package.PackagedMenus = PackageCriteria.SyncedMenuCriteria.Select(p => new PackagedMenu()
                {
                    MenuId = p.MenuID,
                    MenuLanguage = p.MenuLanguage
                }).ToList();
            }

            // Package ids are appended to the PackageDefinitions list of the new package rather
            // than assigned, and only when the extra List() check on the id list also passes.
            if (ContainsCriteria(PackagedEntity.PackageDefinition) && PackageCriteria.SyncedPackageDefnCriteria.PackageIds.List())
            {
                package.PackageDefinitions.PackageIds.AddRange(PackageCriteria.SyncedPackageDefnCriteria.PackageIds);
            }

            if (ContainsCriteria(PackagedEntity.Taxonomy))
            {
                package.PackagedTaxonomies = PackageCriteria.SyncedTaxonomyCriteria.Select(p => new PackagedTaxonomy()
                {
                    TaxonomyId = p.TaxonomyId,
                    TaxonomyLanguage = p.TaxonomyLanguage
                }).ToList();
            }

            // A fresh TemplateFileIdentifiers is assigned first, then file and folder paths are
            // appended separately, each only if its own list passes List(); ContainsCriteria has
            // already ensured at least one of them is non-empty.
            if (ContainsCriteria(PackagedEntity.TemplateFile))
            {
                package.PackagedTemplateFiles = new TemplateFileIdentifiers();

                if (PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths.List())
                {
                    package.PackagedTemplateFiles.LocalFilePaths.AddRange(PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths);
                }

                if (PackageCriteria.SyncedTemplateFileCriteria.LocalFolderPaths.List())
                {
                    package.PackagedTemplateFiles.LocalFolderPaths.AddRange(PackageCriteria.SyncedTemplateFileCriteria.LocalFolderPaths);
                }
            }

            return package;
        }

        /// <summary>
        /// Resets all of the criteria, in the event of an error in resetting the state.
        /// </summary>
        public void Reset()
        {
            // Every list is cleared in place rather than replaced, so other references to these
            // lists see them empty too; PackageCriteria and each nested list must be non-null,
            // otherwise this throws partway with the earlier lists already cleared.
            PackageCriteria.SyncedCollectionCriteria.Clear();
            PackageCriteria.SyncedContentCriteria.Clear();
            PackageCriteria.SyncedFolderCriteria.Clear();
            PackageCriteria.SyncedMenuCriteria.Clear();
            PackageCriteria.SyncedPackageDefnCriteria.PackageIds.Clear();
            PackageCriteria.SyncedTaxonomyCriteria.Clear();
            PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths.Clear();
            PackageCriteria.SyncedTemplateFileCriteria.LocalFolderPaths.Clear();
        }

        /// <summary>
        /// Updates the state of the sync profile.
        /// PropagateStateChanges = false: Do nothing.
        /// Otherwise: Updates all of the criteria (call Reset) and updates any entities that were found to be changed based on the criteria.
        /// </summary>
        /// <param name="details">the sync details to update state from</param>
        public void UpdateState(SyncSpecificDetails details)
        {
            // PropagateStateChanges is nullable and only an explicit false skips the update; null
            // counts as propagate, and a null details object still goes on to Reset.
            if (details != null && details.PropagateStateChanges != null && details.PropagateStateChanges == false)
            {
                return;
            }

            // Reset runs before the null check on details, so a null details or a null
            // SyncedPackage leaves the envelope with all criteria emptied.
            this.Reset();

            if (details == null || details.SyncedPackage == null)
            {
                return;
            }

            if (details.SyncedPackage.PackagedCollections.List())
            {
                // One new criteria is added per packaged collection; a null CollectionId or
                // CollectionLanguage leaves that property as CollectionSyncCriteria's constructor
                // set it.
                for (int i = 0; i < details.SyncedPackage.PackagedCollections.Count; i++)
                {
                    CollectionSyncCriteria criteria = new CollectionSyncCriteria();

                    if (details.SyncedPackage.PackagedCollections[i].CollectionId != null)
                    {
                        criteria.CollectionID = (long)details.SyncedPackage.PackagedCollections[i].CollectionId;
                    }

                    if (details.SyncedPackage.PackagedCollections[i].CollectionLanguage != null)
                    {
                        criteria.CollectionLanguage = (int)details.SyncedPackage.PackagedCollections[i].CollectionLanguage;
                    }

                    this.PackageCriteria.SyncedCollectionCriteria.Add(criteria);
                }
            }

            if (details.SyncedPackage.PackagedContents.List())
            {
                // Content and folder criteria are replaced by new converted lists, while the other
                // kinds are appended to the lists that Reset cleared.
                this.PackageCriteria.SyncedContentCriteria = details.SyncedPackage.PackagedContents.Select(p => Jallavik.FileSync.Common.APITypeConverter.Convert(p)).ToList();
            }

            if (details.SyncedPackage.PackagedFolders.List())
            {
                this.PackageCriteria.SyncedFolderCriteria = details.SyncedPackage.PackagedFolders.Select(p => Jallavik.FileSync.Common.APITypeConverter.Convert(p)).ToList();
            }

            if (details.SyncedPackage.PackagedMenus.List())
            {
                for (int i = 0; i < details.SyncedPackage.PackagedMenus.Count; i++)
                {
                    MenuSyncCriteria criteria = new MenuSyncCriteria();

                    if (details.SyncedPackage.PackagedMenus[i].MenuId != null)
                    {
                        criteria.MenuID = (long)details.SyncedPackage.PackagedMenus[i].MenuId;
                    }
                    
                    if (details.SyncedPackage.PackagedMenus[i].MenuLanguage != null)
                    {
                        criteria.MenuLanguage = (int)details.SyncedPackage.PackagedMenus[i].MenuLanguage;
                    }

                    this.PackageCriteria.SyncedMenuCriteria.Add(criteria);
                }
            }

            // PackageDefinitions is read before the List() check, so it must be non-null on the
            // synced package.
            if (details.SyncedPackage.PackageDefinitions.PackageIds.List())
            {
                this.PackageCriteria.SyncedPackageDefnCriteria.PackageIds.AddRange(details.SyncedPackage.PackageDefinitions.PackageIds);
            }

            if (details.SyncedPackage.PackagedTaxonomies.List())
            {
                foreach (PackagedTaxonomy taxonomy in details.SyncedPackage.PackagedTaxonomies)
                {
                    // CreateInstance maps a null id or language to 0; e.g. id 7 with a null
                    // language becomes the criteria [7, 0].
                    this.PackageCriteria.SyncedTaxonomyCriteria.Add(TaxonomySyncCriteria.CreateInstance(taxonomy.TaxonomyId, taxonomy.TaxonomyLanguage));
                }
            }
            
            // PackagedTemplateFiles is read for both path lists, so it must be non-null whenever
            // SyncedPackage is.
            if (details.SyncedPackage.PackagedTemplateFiles.LocalFilePaths.List())
            {
                this.PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths.AddRange(details.SyncedPackage.PackagedTemplateFiles.LocalFilePaths);
            }

            if (details.SyncedPackage.PackagedTemplateFiles.LocalFolderPaths.List())
            {
                this.PackageCriteria.SyncedTemplateFileCriteria.LocalFolderPaths.AddRange(details.SyncedPackage.PackagedTemplateFiles.LocalFolderPaths);
            }
        }

        /// <summary>
        /// Clones the current instance
        /// </summary>
        public object Clone()
        {
            try
            {
                // DeepClone gives an independent copy, so Reset or UpdateState on the clone leaves
                // the original's criteria lists untouched.
                return ObjectSerializer.DeepClone(this);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }

            // Fallback after the failure is written out: MemberwiseClone is shallow, so the copy
            // shares SyncProfile and PackageCriteria with this instance and changes to either show
            // in both.
            return this.MemberwiseClone();
        }
    }
}
