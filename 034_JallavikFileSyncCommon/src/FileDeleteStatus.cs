namespace Jallavik.FileSync.Common
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Container for status immediately after a file has been deleted from the file system.
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class FileDeleteStatus
    {
        /// <summary>
        /// File name
        /// </summary>
        [DataMember]
        public string FileName { get; set; }

        /// <summary>
        /// Delete process returns true/false to indicate successful operation
        /// </summary>
        [DataMember]
        public bool DeleteSuccessful { get; set; }

    }
}
