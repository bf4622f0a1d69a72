/*
 * Data-contract classes that describe what a package sync selects: criteria for menus and
 * collections, template file and folder paths, and a PackageSyncCriteria that gathers these into
 * lists. The constructors create every list, so a newly built object has empty collections rather
 * than null ones. DataContractSerializer does not run constructors, though, so after
 * deserialization any list the message leaves out is null. The CreateInstance factories copy only
 * the arguments that have a value and leave the other fields at zero.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>A menu to sync (id and language).</summary>
    [DataContract]
    [Serializable]
    public class MenuSyncCriteria
    {
        [DataMember]
        public long MenuID { get; set; }

        [DataMember]
        public int MenuLanguage { get; set; }

        public static MenuSyncCriteria CreateInstance(long? menuId, int? menuLanguage)
        {
            MenuSyncCriteria reference = new MenuSyncCriteria();
            // A null argument leaves its field at 0. For example, CreateInstance(null, 5) gives
            // MenuID 0 and MenuLanguage 5.
            if (menuId != null)
            {
                reference.MenuID = (long)menuId;
            }

            if (menuLanguage != null)
            {
                reference.MenuLanguage = (int)menuLanguage;
            }

            return reference;
        }

        public override string ToString()
        {
            // Prints id then language, so MenuID 42 with MenuLanguage 5 gives "[42, 5]".
            return string.Format("[{0}, {1}]", MenuID, MenuLanguage);
        }
    }

    /// <summary>A collection to sync (id and language).</summary>
    [DataContract]
    [Serializable]
    public class CollectionSyncCriteria
    {
        [DataMember]
        public long CollectionID { get; set; }

        [DataMember]
        public int CollectionLanguage { get; set; }

        /// <summary>
        /// There is no language argument, so CollectionLanguage stays 0 unless it is set
        /// afterwards. A null collectionId also leaves CollectionID at 0.
        /// </summary>
        public static CollectionSyncCriteria CreateInstance(long? collectionId)
        {
            CollectionSyncCriteria reference = new CollectionSyncCriteria();
            if (collectionId != null)
            {
                reference.CollectionID = (long)collectionId;
            }

            return reference;
        }

        public override string ToString()
        {
            return string.Format("[{0}, {1}]", CollectionID, CollectionLanguage);
        }
    }

    /// <summary>The template files and folders to sync, by local path.</summary>
    [DataContract]
    [Serializable]
    public class TemplateFileSyncCriteria
    {
        public TemplateFileSyncCriteria()
        {
            // Both lists start empty, so callers can add paths at once without a null check.
            this.LocalFilePaths = new List<string>();
            this.LocalFolderPaths = new List<string>();
        }

        [DataMember]
        public List<string> LocalFilePaths { get; set; }

        [DataMember]
        public List<string> LocalFolderPaths { get; set; }
    }

    /// <summary>Everything a package sync selects, entity by entity.</summary>
    [DataContract]
    [Serializable]
    public class PackageSyncCriteria
    {
        public PackageSyncCriteria()
        {
            this.SyncedContentCriteria = new List<ContentSyncCriteria>();
            this.SyncedFolderCriteria = new List<FolderSyncCriteria>();
            this.SyncedTaxonomyCriteria = new List<TaxonomySyncCriteria>();
            this.SyncedMenuCriteria = new List<MenuSyncCriteria>();
            this.SyncedCollectionCriteria = new List<CollectionSyncCriteria>();
            this.SyncedTemplateFileCriteria = new TemplateFileSyncCriteria();
            this.SyncedPackageDefnCriteria = new PackageDefnSyncCriteria();
        }

        /// <summary>
        /// The constructor leaves PackageId null, so a package with no id keeps it null.
        /// </summary>
        [DataMember]
        public Guid? PackageId { get; set; }

        [DataMember]
        public List<ContentSyncCriteria> SyncedContentCriteria { get; set; }

        [DataMember]
        public List<FolderSyncCriteria> SyncedFolderCriteria { get; set; }

        [DataMember]
        public List<TaxonomySyncCriteria> SyncedTaxonomyCriteria { get; set; }

        [DataMember]
        public List<MenuSyncCriteria> SyncedMenuCriteria { get; set; }

        [DataMember]
        public List<CollectionSyncCriteria> SyncedCollectionCriteria { get; set; }

        [DataMember]
        public TemplateFileSyncCriteria SyncedTemplateFileCriteria { get; set; }

        [DataMember]
        public PackageDefnSyncCriteria SyncedPackageDefnCriteria { get; set; }
    }
}
