using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data transfer object containing rules for allowing files to be excluded from being synced.
    /// </summary>
    /// <remarks>Includes excluded folders, by name, and FlagFile and filename exclusions.</remarks>
    [Serializable]
    [DataContract]
    public class FileSyncScopeFilter
    {
        /// <summary>
        /// Initializes the FileSyncScopeFilter.
        /// </summary>
        public FileSyncScopeFilter()
        {
            // All four lists start empty rather than null, so the filter can be read without null
            // checks.
            ExcludedFileNames = new List<string>();
            IncludedFileNames = new List<string>();
            ExcludedSubFolders = new List<string>();
            IncludedSubFolders = new List<string>();
        }

        /// <summary>
        /// An optional value that determines which files the file sync operation should ignore when synchronizing files.
        /// </summary>
        [DataMember]
        public FileAttributes? FileAttributeExcludeMask { get; set; }

        /// <summary>
        /// List of specific file names to exclude from the file synchronization operation.
        /// <remarks>Entries can contain wild cards.</remarks>
        /// </summary>
        [DataMember]
        public List<string> ExcludedFileNames { get; set; }

        /// <summary>
        /// List of specific file names to include in the file synchronization operation.
        /// </summary>
        [DataMember]
        public List<string> IncludedFileNames { get; set; }

        /// <summary>
        /// List of the subfolders to exclude based upon folder name.
        /// </summary>
        [DataMember]
        public List<string> ExcludedSubFolders { get; set; }

        /// <summary>
        /// List of the subfolders to include based upon folder name.
        /// </summary>
        [DataMember]
        public List<string> IncludedSubFolders { get; set; }
    }
}
