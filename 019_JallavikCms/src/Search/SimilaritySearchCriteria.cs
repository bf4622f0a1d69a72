using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Stores similarity criteria parameters for including Similarity searches in searches.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SimilaritySearchCriteria
    {
        /// <summary>
        /// Default constructor SimilaritySearchCriteria, specifies the qyuery type as 'Require';
        /// </summary>
        public SimilaritySearchCriteria()
        {
            // New instances default to Require. Data contract deserialization does not run this
            // constructor, so a missing QueryType member comes back as the enum's default value.
            this.QueryType = SimilarityQueryType.Require;
        }

        /// <summary>
        /// Set to 'true' to enable Similarity searches, 'false' to disable. 
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }

        /// <summary>
        /// Specifies the Document Vector to query.
        /// </summary>
        [DataMember]
        public DocumentVector SimilarityVector { get; set; }

        /// <summary>
        /// Specifies the specifics used to build the query.
        /// </summary>
        [DataMember]
        public SimilarityQueryType QueryType { get; set; }
    }
}
