using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Describes a packaged taxonomy.
    /// </summary>
    [Serializable]
    [DataContract]
    public class PackagedTaxonomy
    {
        /// <summary>
        /// The taxonomy's unique id.
        /// </summary>
        [DataMember]
        public long? TaxonomyId { get; set; }

        /// <summary>
        /// The content language id of the taxonomy.
        /// </summary>
        [DataMember]
        public int? TaxonomyLanguage { get; set; }
    }
}
