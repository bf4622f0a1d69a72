using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.Packaging.Entities;

namespace Jallavik.Cms.Contracts.Packaging
{
    /// <summary>
    /// A package is a collection of assets or pieces of site code/settings which expose a corresponding dependency system used to define
    /// transfer bundles which can be imported and exported.
    /// </summary>
    [Serializable]
    public class Package
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Package"/> class.
        /// </summary>
        public Package()
        {
            // Every string and list starts non-null, so callers can add entries or read Name and
            // Description without null checks. A serializer that writes null over a property
            // undoes this.
            Name = String.Empty;
            Description = String.Empty;
            // Guid.Empty marks a package with no identifier yet; nothing here assigns a new Guid.
            Id = Guid.Empty;
            // Each list is a separate new instance, so two packages never share one list.
            // Duplicates are not rejected; the identifier types define Equals so callers can
            // detect them.
            Content = new List<ContentDataIdentifier>();
            Folders = new List<FolderDataIdentifier>();
            Files = new List<TemplateFileIdentifier>();
            LibraryFiles = new List<LibraryContentIdentifier>();
            PackageDefinitions = new List<PackageDataIdentifier>();
            Taxonomy = new List<TaxonomyIdentifier>();
            Menu = new List<MenuIdentifier>();
            Collection = new List<CollectionIdentifier>();
        }

        /// <summary>
        /// A unique identifier for the package.
        /// </summary>
        public Guid Id { get; set; }
        
        /// <summary>
        /// An identifying name for the package.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// A description of the package contents.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// The package last modified timestamp.
        /// </summary>
        public DateTime DateModified { get; set; }

        /// <summary>
        /// A collection of content identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<ContentDataIdentifier> Content { get; set; }
        /// <summary>
        /// A collection of folder identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<FolderDataIdentifier> Folders { get; set; }
        /// <summary>
        /// A collection of template (web form template) identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<TemplateFileIdentifier> Files { get; set; }
        /// <summary>
        /// A collection of library (assets stored on the server) file identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<LibraryContentIdentifier> LibraryFiles { get; set; }
        /// <summary>
        /// A collection of package identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<PackageDataIdentifier> PackageDefinitions { get; set; }
        /// <summary>
        /// A collection of taxonomy identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<TaxonomyIdentifier> Taxonomy { get; set; }
        /// <summary>
        /// A collection of menu identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<MenuIdentifier> Menu { get; set; }
        /// <summary>
        /// A collection of collection identifiers used to define assets or content entries which form a dependency tree for the package.
        /// </summary>
        public List<CollectionIdentifier> Collection { get; set; }
    }
}
