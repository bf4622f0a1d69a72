using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Describes a packaged collection.
    /// </summary>
    [Serializable]
    [DataContract]
    public class PackagedCollection
    {
        /// <summary>
        /// The collection's unique Id.
        /// </summary>
        [DataMember]
        public long? CollectionId { get; set; }

        /// <summary>
        /// The content language id of the collection.
        /// </summary>
        [DataMember]
        public int? CollectionLanguage { get; set; }
    }
}
