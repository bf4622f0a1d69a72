/*
 * Describes a query that classifies a link URL, returning rows with an EntityType and a name, plus
 * a result wrapper that maps the raw status to a typed enum. EntityTypeIndexes gives the lowest
 * and highest EntityType values as constants.
 */
namespace Jallavik.FileSync.Common {
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetUrlEntityTypeParameter : QueryParameter {
        [DataMember]
        public string LinkUrl {
            get;
            set;
        }
    }

    [Serializable]
    [DataContract]
    public class GetUrlEntityTypeEntity {
        public class EntityTypeIndexes {
            public const int MinValue = 0;
            public const int MaxValue = 3; // must be one less than the number of EntityType enumeration values
        }

        /// <summary>
        /// Values run Unknown 0, ContentBlock 1, Library 2 and AssetOrPrivateAsset 3. AssetData and
        /// ContentDesigner are aliases for 3 and 2, so ToString on those values may give either
        /// name.
        /// </summary>
        public enum EntityType {
            Unknown = EntityTypeIndexes.MinValue,
            ContentBlock,
            Library,
            AssetOrPrivateAsset = EntityTypeIndexes.MaxValue,
            // The names 038 gives the types.
            AssetData = AssetOrPrivateAsset,
            /// <summary>
            /// A new member added after this line with no explicit value would get 3 and collide
            /// with AssetOrPrivateAsset.
            /// </summary>
            ContentDesigner = Library,
        }

        /// <summary>
        /// Nullable, so a row with no type reads as null, not Unknown.
        /// </summary>
        [DataMember]
        public EntityType? EntityTypeValue {
            get;
            set;
        }

        [DataMember]
        public string EntityName {
            get;
            set;
        }
    }
        
    [Serializable]
    [DataContract]
    public class GetUrlEntityTypeResult : QueryResult<GetUrlEntityTypeEntity> {
        public GetUrlEntityTypeExecutionResult GetExecutionResult() {
            GetUrlEntityTypeExecutionResult result;

            bool isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out result);

            return (isParseable) ? result : GetUrlEntityTypeExecutionResult.UnParseable;
        }
    }
}
