namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Represents a root workarea folder of the website.
    /// This is a helper class. It replaces the use of primitive type strings.
    /// </summary>
    public class FileSyncOrchestratorRootFolder
    {
        /// <summary>
        /// A folder on the local server owned by Jallavik website. This is usually assetupload folder of the Workarea, if Jallavik is installed.
        /// Can be a sub-folder of the Jallavik install folder.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// IsRemote is true if the folder is hosted on Remote Server. Null if not specified.
        /// </summary>
        public bool? IsRemote { get; set; }
    }
}
