/*
 * Holds the package XML parameter for a taxonomy-scope query and a result wrapper whose rows are
 * ContentFilterEntity items, the row type the UGC scope query also returns.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetEntitiesForTaxonomyScopeParameter : QueryParameter
    {     
        /// <summary>
        /// Passed on as a raw string; nothing here parses or checks it.
        /// </summary>
        [DataMember]
        public string PackageXML { get; set; }
    }    

    [Serializable]
    [DataContract]
    public class GetContentsForTaxonomyScopeResult : QueryResult<ContentFilterEntity>
    {
        public GetContentsForTaxonomyScopeExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetContentsForTaxonomyScopeExecutionResult result);

            return (isParseable) ? result : GetContentsForTaxonomyScopeExecutionResult.UnParseable;
        }
    }
}
