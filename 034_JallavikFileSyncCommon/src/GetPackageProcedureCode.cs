/*
 * Describes a query that fetches one package by its Guid id and returns rows holding the package
 * detail as an XML document. Its result wrapper maps the raw status to a typed enum.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetPackageParameter : QueryParameter
    {
        [DataMember]
        public Guid PackageId { get; set; }        
    }


    [Serializable]
    [DataContract]
    public class PackageEntity
    {
        /// <summary>
        /// Parsed XML, unlike the raw PackageXML string the package queries take.
        /// </summary>
        [DataMember]
        public System.Xml.Linq.XDocument CmsPackageDetail { get; set; }
    }
        
    [Serializable]
    [DataContract]
    public class GetPackageResult : QueryResult<PackageEntity>
    {        
        public GetPackageExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetPackageExecutionResult result);

            return (isParseable) ? result : GetPackageExecutionResult.UnParseable;
        }
    }
}
