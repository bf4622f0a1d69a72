using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data transfer container for a packaged items.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncPackage
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public SyncPackage()
        {
            // Every collection starts empty, so a new package serializes with empty lists rather
            // than nulls.
            PackagedContents = new List<ContentIdentifier>();
            PackagedFolders = new List<FolderIdentifier>();
            PackagedTemplateFiles = new TemplateFileIdentifiers();
            PackagedTaxonomies = new List<PackagedTaxonomy>();
            PackagedMenus = new List<PackagedMenu>();
            PackagedCollections = new List<PackagedCollection>();
            PackageDefinitions = new PackageDefinitionList();
        }

        /// <summary>
        /// Unique Id of this package.
        /// </summary>
        [DataMember]
        public Guid? PackageId { get; set; }

        /// <summary>
        /// Lists all of the contents packaged.
        /// </summary>
        [DataMember]
        public List<ContentIdentifier> PackagedContents { get; set; }

        /// <summary>
        /// Lists all of the folders packaged.
        /// </summary>
        [DataMember]
        public List<FolderIdentifier> PackagedFolders { get; set; }

        /// <summary>
        /// Lists all of the templates packaged.
        /// </summary>
        [DataMember]
        public TemplateFileIdentifiers PackagedTemplateFiles { get; set; }

        /// <summary>
        /// Lists all of the taxonomies packaged.
        /// </summary>
        [DataMember]
        public List<PackagedTaxonomy> PackagedTaxonomies { get; set; }

        /// <summary>
        /// Lists all of the menus packaged.
        /// </summary>
        [DataMember]
        public List<PackagedMenu> PackagedMenus { get; set; }

        /// <summary>
        /// Lists all of the collections packaged.
        /// </summary>
        [DataMember]
        public List<PackagedCollection> PackagedCollections { get; set; }

        /// <summary>
        /// Lists all of the packaged definitions.
        /// </summary>
        [DataMember]
        public PackageDefinitionList PackageDefinitions { get; set; }
    }
}
