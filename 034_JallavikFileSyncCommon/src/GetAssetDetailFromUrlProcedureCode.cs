/*
 * Describes a query that looks up an asset by language and file name without extension. It also
 * defines the rows that query returns (asset id and version, content id, folder path) and a result
 * wrapper whose GetExecutionResult turns the raw status into a typed enum.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetAssetDetailFromUrlParameter : QueryParameter
    {
        [DataMember]
        public string AssetLanguage { get; set; }

        [DataMember]
        public string FileNameWithoutExtension { get; set; }
    }


    [Serializable]
    [DataContract]
    public class GetAssetDetailFromUrlEntity
    {
        [DataMember]
        public string AssetId { get; set; }

        [DataMember]
        public string AssetVersion { get; set; }

        [DataMember]
        public Int64? ContentId { get; set; }

        [DataMember]
        public string FolderPath { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetAssetDetailFromUrlResult : QueryResult<GetAssetDetailFromUrlEntity>
    {
        public GetAssetDetailFromUrlExecutionResult GetExecutionResult()
        {
            // The raw status is matched to an enum name as text, ignoring case, and text that
            // matches no name yields UnParseable instead of throwing. Enum.TryParse also accepts a
            // numeric string, so a number parses even if no member defines it.
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetAssetDetailFromUrlExecutionResult result);
            return (isParseable) ? result : GetAssetDetailFromUrlExecutionResult.UnParseable;
        }
    }
}
