using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Describes a packaged asset.
    /// </summary>
    [Serializable]
    [DataContract]
    public class AssetIdentifier
    {
        /// <summary>
        /// The asset's unique id.
        /// </summary>
        [DataMember]
        public string AssetId { get; set; }

        /// <summary>
        /// The asset's version string representation.
        /// </summary>
        [DataMember]
        public string AssetVersion { get; set; }
    }
}
