/*
 * Describes a query that takes package XML and returns PackageContentsEntity rows, each a
 * ContentSyncCriteria naming one content item, asset or file. Its result wrapper maps the raw
 * status to a typed enum.
 */
namespace Jallavik.FileSync.Common {
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetPackageContentsParameter : QueryParameter {
        [DataMember]
        public string PackageXML {
            get;
            set;
        }
    }

    [Serializable]
    [DataContract]
    public class PackageContentsEntity : ContentSyncCriteria {
        public PackageContentsEntity() {
        }
    }
        
    [Serializable]
    [DataContract]
    public class GetPackageContentsResult : QueryResult<PackageContentsEntity> {        
        public GetPackageContentsExecutionResult GetExecutionResult() {
            GetPackageContentsExecutionResult result;

            // Status text that matches no enum name yields UnParseable rather than an exception.
            bool isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out result);

            return (isParseable) ? result : GetPackageContentsExecutionResult.UnParseable;
        }
    }
}
