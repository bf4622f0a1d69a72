/*
 * Describes a query for relative URLs, taking a content id filter plus a parent content id and
 * language. It defines the row shape (URL, asset id and version, private flag, content id) and a
 * result wrapper that maps the raw status to a typed enum.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetContentRelUrlParameter : QueryParameter
    {
        [DataMember]
        public Int64? ContentIdFilter { get; set; }

        [DataMember]
        public Int64? ParentContentId { get; set; }

        [DataMember]
        public Int32? ParentContentLanguageId { get; set; }
    }


    [Serializable]
    [DataContract]
    public class GetContentRelUrlEntity
    {
        [DataMember]
        public string RelativeUrl { get; set; }

        [DataMember]
        public string AssetId { get; set; }

        [DataMember]
        public string AssetVersion { get; set; }

        /// <summary>
        /// Nullable, so a row may carry no flag at all, and null must be handled apart from false.
        /// </summary>
        [DataMember]
        public bool? IsPrivate { get; set; }

        [DataMember]
        public Int64? ContentId { get; set; }
    }


    [Serializable]
    [DataContract]
    public class GetContentRelUrlResult : QueryResult<GetContentRelUrlEntity>
    {
        public GetContentRelUrlExecutionResult GetExecutionResult()
        {
            // Status text matching no enum name yields UnParseable.
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetContentRelUrlExecutionResult result);

            return (isParseable) ? result : GetContentRelUrlExecutionResult.UnParseable;
        }
    }
}
