/*
 * Paging response record: a request id, an invalid-parameter flag, a success flag, and row,
 * page-size and page counts.
 */
namespace Jallavik.FileSync.Common
{
    using System.Runtime.Serialization;

    #region Request/Response ..................................

    /// <summary>
    /// Data container for a response
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class GetAllSubFoldersResponse
    {
        [DataMember]
        public System.Guid? RequestId { get; set; }
        [DataMember]
        public System.Nullable<bool> InvalidParameter { get; set; }
        /// <summary>
        /// Success is the only non-nullable member, so an instance that is never filled in reports
        /// false, while the others stay null.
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
    #endregion
}
