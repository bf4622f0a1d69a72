using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Describes a packaged folder.
    /// </summary>
    [Serializable]
    [DataContract]
    public class FolderIdentifier
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public FolderIdentifier()
        {
            // The list starts empty. It may stay empty for a special folder, because ancestry is
            // only guaranteed for content folders.
            ParentFolderIds = new List<long>();
        }

        /// <summary>
        /// A listing of all ancestral folders starting at the content root. Guaranteed for a content folder, not guaranteed for a special folder.
        /// </summary>
        [DataMember]
        public List<long> ParentFolderIds { get; set; }

        /// <summary>
        /// The leaf folder's unique Id.
        /// </summary>
        [DataMember]
        public long? FolderId { get; set; }

        /// <summary>
        /// This folder's relative path, /parent/child key.
        /// </summary>
        [DataMember]
        public string FolderPath { get; set; }
    }
}
