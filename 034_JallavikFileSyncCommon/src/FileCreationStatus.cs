namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Container for status immediately after a file has been created in the file system.
    /// </summary>
    [Serializable]
    [DataContract]
    public class FileCreationStatus
    {

        /// <summary>
        /// Status code
        /// </summary>
        [DataMember]
        public Nullable<Jallavik.FileSync.Common.StatusOfCreationProcess> Status { get; set; } 

        /// <summary>
        /// Get/Set the process error if file creation ran into problems
        /// </summary>
        [DataMember]
        public Exception ProcessError { get; set; } 
    }
}
