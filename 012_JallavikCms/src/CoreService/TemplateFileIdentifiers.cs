using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A container for holding the name, subfolder containers and local file names of all templates that were packaged.
    /// </summary>
    [Serializable]
    [DataContract]
    public class TemplateFileIdentifiers
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public TemplateFileIdentifiers()
        {
            // Ensure each list is never null.
            if (LocalFilePaths == null)
            {
                // The properties are always null on entry to the constructor, so both checks
                // always pass.
                LocalFilePaths = new List<string>();
            }

            if (LocalFolderPaths == null)
            {
                LocalFolderPaths = new List<string>();
            }
        }

        /// <summary>
        /// A listing of all template files.
        /// </summary>
        [DataMember]
        public List<string> LocalFilePaths { get; set; }

        /// <summary>
        /// A listing of all folders that contain template files.
        /// </summary>
        [DataMember]
        public List<string> LocalFolderPaths { get; set; }
    }
}
