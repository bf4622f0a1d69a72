using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Container object for related calculated vector information for similarty searches.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SimilarityResponseData
    {
        /// <summary>
        /// Describes a structure (DocumentVector) that is used to cache vector information in the Search Index.
        /// </summary>
        [DataMember]
        public DocumentVector SimilarityVector { get; set; }
    }
}
