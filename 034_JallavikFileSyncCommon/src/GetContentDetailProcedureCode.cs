/*
 * Defines the query for one content item by id and language, and a result wrapper that maps the
 * raw status to a typed enum. ContentDetail holds the item's HTML bodies, metadata image path and
 * sync envelope. GetContentDetailEntity adds nothing to ContentDetail and serves as the result's
 * row type.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetContentDetailParameter : QueryParameter
    {
        [DataMember]
        public Int64? ContentId { get; set; }

        [DataMember]
        public Int32? ContentLanguageId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class ContentDetail : ICloneable
    {
        [DataMember]
        public Int64? ContentId { get; set; }

        [DataMember]
        public Int64? FolderId { get; set; }

        [DataMember]
        public Int64? SiteId { get; set; }

        [DataMember]
        public Int32? LanguageId { get; set; }

        [DataMember]
        public string ContentHtml { get; set; }

        [DataMember]
        public string SummaryHtml { get; set; }

        [DataMember]
        public string MetadataImageRelPath { get; set; }

        /// <summary>
        /// Clone copies only this reference, so the original and the clone share one envelope, and
        /// a change to its members through either is seen by both.
        /// </summary>
        [DataMember]
        public ContentSyncEnvelope SyncDetail { get; set; }

        /// <summary>
        /// This is backing up some historical externally exposed behavior. 
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // do shallow copy for these kind of broken, undocumented API behavior we have to support
            return MemberwiseClone();
        }
    }

    /// <summary>
    /// Adds no members, so rows keep ContentDetail's shape and its shallow Clone.
    /// </summary>
    [Serializable]
    [DataContract]
    public class GetContentDetailEntity : ContentDetail
    {
    }

    [Serializable]
    [DataContract]
    public class GetContentDetailResult : QueryResult<GetContentDetailEntity>
    {
        public GetContentDetailExecutionResult GetExecutionResult()
        {
            // Status text that matches no enum name yields UnParseable.
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetContentDetailExecutionResult result);

            return (isParseable) ? result : GetContentDetailExecutionResult.UnParseable;
        }
    }
}
