namespace Jallavik.Cloud.Sync
{
    /// <summary>
    /// Sync session change data
    /// </summary>
    public class SessionChangeData
    {
        /// <summary>
        /// File
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Change type
        /// </summary>
        public string ChangeType { get; set; }
    }
}
