/*
 * Describes a query for metadata rows tied to one content item, filtered by content id and
 * language. It defines the row shape (meta type, language, content id, value, active flag) and a
 * result wrapper whose GetExecutionResult maps the raw status to a typed enum, falling back to
 * UnParseable.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetContentDependentMetadataDetailParameter : QueryParameter
    {
        [DataMember]
        public Int64? ContentIdFilter { get; set; }

        [DataMember]
        public Int32? ContentLanguageId { get; set; }
    }


    [Serializable]
    [DataContract]
    public class GetContentDependentMetadataDetailEntity
    {
        /// <summary>
        /// Every column is nullable, so a missing value arrives as null rather than zero.
        /// </summary>
        [DataMember]
        public Int64? MetaTypeId { get; set; }

        [DataMember]
        public Int32? LanguageId { get; set; }

        [DataMember]
        public Int64? ContentId { get; set; }

        [DataMember]
        public string MetaValue { get; set; }

        [DataMember]
        public Int32? Active { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetContentDependentMetadataDetailResult : QueryResult<GetContentDependentMetadataDetailEntity>
    {
        public GetContentDependentMetadataDetailExecutionResult GetExecutionResult()
        {
            // Callers must check for UnParseable, since a failed parse is reported through that
            // value and not as an exception.
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetContentDependentMetadataDetailExecutionResult result);

            return (isParseable) ? result : GetContentDependentMetadataDetailExecutionResult.UnParseable;
        }
    }
}
