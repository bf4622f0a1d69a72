using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Sent to provider to request query suggestions
    /// </summary>
    [Serializable, DataContract]
    public class QuerySuggestionRequest
    {
        /// <summary>
        /// Loaded lazily by RequestInfo on first use, and never included in the data contract.
        /// </summary>
        private Jallavik.Cms.Common.EkRequestInformation requestInfo;

        /// <summary>
        /// Constructor for QuerySuggestionRequest class
        /// </summary>
        public QuerySuggestionRequest()
        {
            Query = string.Empty;
            // The default is 10 suggestions with an empty query. The other constructor does not
            // check its count, so zero or a negative value is passed on as is.
            MaxCount = 10;
        }

        /// <summary>
        /// Constructor for QuerySuggestionRequest class
        /// </summary>
        /// <param name="query">The query to get suggestions for</param>
        /// <param name="maxCount">Maximum number of results to return</param>
        public QuerySuggestionRequest(string query, int maxCount)
        {
            // No null check is made, so Query can be null here even though the parameterless
            // constructor makes it empty.
            Query = query;
            MaxCount = maxCount;
        }

        /// <summary>
        /// The request information object for the site
        /// </summary>
        private Jallavik.Cms.Common.EkRequestInformation RequestInfo
        {
            get
            {
                if (requestInfo == null)
                {
                    // Fetched once per request object and then cached. It is private, and nothing
                    // in this class reads it.
                    requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return requestInfo;
            }
        }

        /// <summary>
        /// The query term used to generate query suggestions
        /// </summary>
        [DataMember]
        public string Query
        {
            get;
            set;
        }

        /// <summary>
        /// The maximum number of suggestions to return
        /// </summary>
        [DataMember]
        public int MaxCount
        {
            get;
            set;
        }
    }
}
