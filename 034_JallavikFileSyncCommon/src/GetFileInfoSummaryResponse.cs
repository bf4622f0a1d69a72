/*
 * Response record with the same shape as the sub-folder response: a request id, validity and
 * success flags, and paging counts.
 */
namespace Jallavik.FileSync.Common
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Data container for a response
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class GetFileInfoSummaryResponse
    {
        [DataMember]
        public System.Guid? RequestId { get; set; }
        [DataMember]
        public System.Nullable<bool> InvalidParameter { get; set; }
        /// <summary>
        /// Success defaults to false; the nullable members stay null until they are set.
        /// </summary>
        [DataMember]
        public bool Success { get; set; }
        [DataMember]
        public System.Nullable<int> TotalRows { get; set; }
        [DataMember]
        public System.Nullable<int> PageSize { get; set; }
        [DataMember]
        public System.Nullable<int> PageCount { get; set; }
    }
}
