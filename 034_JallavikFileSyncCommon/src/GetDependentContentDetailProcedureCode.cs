/*
 * Describes a query keyed by content id, language and parent content id. It defines the row shape
 * (content id, language, asset id and version, physical relative folder path, asset flag) and a
 * result wrapper that maps the raw status to a typed enum, with UnParseable when no name matches.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetDependentContentDetailParameter : QueryParameter
    {
        [DataMember]
        public Int64? ContentIdFilter { get; set; }

        [DataMember]
        public Int32? ContentLanguageId { get; set; }

        [DataMember]
        public Int64? ParentContentId { get; set; }
    }


    [Serializable]
    [DataContract]
    public class GetDependentContentDetailEntity
    {
        [DataMember]
        public Int64? ContentId { get; set; }

        [DataMember]
        public Int32? LanguageId { get; set; }

        [DataMember]
        public string AssetId { get; set; }

        [DataMember]
        public string AssetVersion { get; set; }

        [DataMember]
        public string PhysicalRelativeFolderPath { get; set; }

        /// <summary>
        /// Nullable, so a row may state neither true nor false, and null is not the same as a
        /// non-asset.
        /// </summary>
        [DataMember]
        public bool? IsAsset { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetDependentContentDetailResult : QueryResult<GetDependentContentDetailEntity>
    {
        public GetDependentContentDetailExecutionResult GetExecutionResult()
        {
            // Unmatched status text yields UnParseable.
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetDependentContentDetailExecutionResult result);

            return (isParseable) ? result : GetDependentContentDetailExecutionResult.UnParseable;
        }
    }
}
