using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Describes a packaged file.
    /// </summary>
    [Serializable]
    [DataContract]
    public class FileIdentifier
    {
        /// <summary>
        /// Used to determine which root folder the file is stored.
        /// </summary>
        [DataMember]
        public SyncedFolder? FileFolderType { get; set; }

        /// <summary>
        /// FileFolder relative url, includes folder and filename.
        /// </summary>
        [DataMember]
        public string FileRelativeUrl { get; set; }
    }
}
