using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data container holding the list of package definitions to include when building a package.
    /// </summary>
    [Serializable]
    [DataContract]
    public class PackageDefinitionList
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public PackageDefinitionList()
        {
            // The list starts empty, and its entries are nullable Guids.
            PackageIds = new List<Guid?>();
        }

        /// <summary>
        /// List of unique ids of package definitions.
        /// </summary>
        [DataMember]
        public List<Guid?> PackageIds { get; set; }
    }
}
