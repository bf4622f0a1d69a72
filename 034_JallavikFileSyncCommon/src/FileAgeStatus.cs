namespace Jallavik.FileSync.Common
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Contains a status indicating age of a file
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class FileAgeStatus
    {
        /// <summary>
        /// Status 
        /// </summary>
        [DataMember]
        public System.Nullable<Jallavik.FileSync.Common.StatusOfFileAge> Status { get; set; }
    }
}
