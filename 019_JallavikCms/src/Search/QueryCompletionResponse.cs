using System;
using System.Runtime.Serialization;
using System.Collections.Generic;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Returned from search service as result of query completion request
    /// </summary>
    [Serializable, DataContract]
    public class QueryCompletionResponse
    {
        /// <summary>
        /// Constructor for QueryCompletionResponse class
        /// </summary>
        public QueryCompletionResponse()
        {
            // Starts as an empty list, so callers can enumerate it without a null check unless the
            // setter replaces it.
            QueryCompletions = new List<QueryCompletionTerm>();
        }

        /// <summary>
        /// Query completions returned from search service
        /// </summary>
        [DataMember]
        public ICollection<QueryCompletionTerm> QueryCompletions
        {
            get;
            set;
        }
    }
}
