using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Returned from search service as result of query suggestion request
    /// </summary>
    [Serializable, DataContract]
    public class QuerySuggestionResponse
    {
        /// <summary>
        /// Constructor for QuerySuggestionResponse
        /// </summary>
        public QuerySuggestionResponse()
        {
            // Starts empty instead of null, so a response with no suggestions can be enumerated
            // without a null check, unless the setter replaces the list.
            QuerySuggestions = new List<QuerySuggestionTerm>();
        }

        /// <summary>
        /// Query suggestions returned from search service
        /// </summary>
        [DataMember]
        public ICollection<QuerySuggestionTerm> QuerySuggestions
        {
            get;
            set;
        }
    }
}
