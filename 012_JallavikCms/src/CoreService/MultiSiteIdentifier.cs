using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A portion of a multisite folder that has been marked as being Common by a multisite admin.
    /// </summary>
    [Serializable]
    [DataContract]
    public class MultiSiteIdentifier
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public MultiSiteIdentifier()
        {
            // Both lists start empty. The ids and paths are two separate lists, and nothing here
            // keeps them the same length or in the same order.
            CommonFolderIds = new List<long>();
            CommonFolderPaths = new List<string>();
        }

        /// <summary>
        /// Folder ID of the topmost parent multisite folder (can be nested multisite) for the context of this operation.
        /// </summary>
        [DataMember]
        public long? MultiSiteId { get; set; }
        /// <summary>
        /// FolderPath of the multisite folder relative to topmost parent multisite folder.
        /// </summary>
        [DataMember]
        public string MultiSiteFolderPath { get; set; }
        /// <summary>
        /// Folder IDs of the common folders under the multisite folder.
        /// </summary>
        [DataMember]
        public List<long> CommonFolderIds { get; set; }
        /// <summary>
        /// FolderPaths of the common folders under the multisite folder.
        /// </summary>
        [DataMember]
        public List<string> CommonFolderPaths { get; set; }
    }
}
