/*
 * Describes a query that takes package XML and returns PackageLibraryEntity rows, each a
 * ContentSyncCriteria naming one item. Its result wrapper maps the raw status to a typed enum.
 */
namespace Jallavik.FileSync.Common {
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetPackageLibraryParameter : QueryParameter {
        [DataMember]
        public string PackageXML {
            get;
            set;
        }
    }

    [Serializable]
    [DataContract]
    public class PackageLibraryEntity : ContentSyncCriteria {
        public PackageLibraryEntity() {
        }
    }
        
    [Serializable]
    [DataContract]
    public class GetPackageLibraryResult : QueryResult<PackageLibraryEntity> {        
        public GetPackageLibraryExecutionResult GetExecutionResult() {
            GetPackageLibraryExecutionResult result;

            // Unmatched status text yields UnParseable rather than an exception.
            bool isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out result);

            return (isParseable) ? result : GetPackageLibraryExecutionResult.UnParseable;
        }
    }
}
