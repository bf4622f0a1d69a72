using System;
using System.Linq;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Passed to ISearchQueryCompletionOrchestrator to generate a response containing query completions from the dictionary according to the criteria
    /// specified in this class.
    /// </summary>
    [Serializable]
    [DataContract]
    public class QueryCompletionRequest
    {
        #region Constructor

        /// <summary>
        /// Required parameterless constructor. This is how the browser-server contract library deserializes this class.
        /// </summary>
        public QueryCompletionRequest()
        {
            // The default constructor is the one deserialisers and callers without arguments
            // reach, so every property gets a usable value here rather than null.
            Query = string.Empty;
            // Ten suggestions unless the caller asks for more or fewer.
            MaxCount = 10;
            // Reading ContentLanguage resolves the request information on first use, so
            // constructing this object needs a request information provider to be available.
            Language = RequestInfo.ContentLanguage;
            SortOrder = QueryCompletionSortOrder.Text;
            // DictionaryName and HandlerName start empty rather than null in every constructor, so
            // no particular dictionary or handler is selected by default.
            InitQueryProposition();
        }

        /// <summary>
        /// Constructor to use if all of the properties are needed.
        /// </summary>
        /// <param name="query"></param>
        /// <param name="maxCount"></param>
        /// <param name="language"></param>
        /// <param name="sortOrder"></param>
        public QueryCompletionRequest(string query, int maxCount, int language, QueryCompletionSortOrder sortOrder)
        {
            Query = query;
            MaxCount = maxCount;
            SortOrder = sortOrder;            
            // The language is taken exactly as passed; no check is made that it is a known
            // language id.
            Language = language;
            InitQueryProposition();
        }

        /// <summary>
        /// Constructor to use if using the default language, which is set to this object from "current language" (current_content_language) context, which
        /// is set from the SiteApi.
        /// </summary>
        /// <param name="query"></param>
        /// <param name="maxCount"></param>
        /// <param name="sortOrder"></param>
        public QueryCompletionRequest(string query, int maxCount, QueryCompletionSortOrder sortOrder)
        {
            Query = query;
            MaxCount = maxCount;
            SortOrder = sortOrder;
            // The language comes from the current request's content language at construction time,
            // not when the request is later used.
            Language = RequestInfo.ContentLanguage;
            InitQueryProposition();
        }

        /// <summary>
        /// Constructor to use if using the default SortOrder and language, which is set to this object from "current language" (current_content_language)
        /// context, which is set from the SiteApi.
        /// </summary>
        /// <param name="query"></param>
        /// <param name="maxCount"></param>
        public QueryCompletionRequest(string query, int maxCount)
        {
            Query = query;
            MaxCount = maxCount;
            SortOrder = QueryCompletionSortOrder.Text;
            Language = RequestInfo.ContentLanguage;
            InitQueryProposition();
        }

        /// <summary>
        /// Shared by all constructors so the optional properties are initialised the same way
        /// whichever overload is used.
        /// </summary>
        private void InitQueryProposition()
        {
            DictionaryName = string.Empty;
            HandlerName = string.Empty;
        }

        #endregion Constructor

        #region Fields

        /// <summary>
        /// The query to match against the dictionary to find related matches in the dictionary.
        /// </summary>
        [DataMember]
        public string Query { get; set; }

        /// <summary>
        /// The maximum number of result to return from the query completion dictionary.
        /// </summary>
        [DataMember]
        public int MaxCount { get; set; }

        /// <summary>
        /// The language to limit returned query completions to.
        /// </summary>
        [DataMember]
        internal int Language { get; set; }

        /// <summary>
        /// The specific dictionary, by name, that we want query completions from. If this parameter is null, we return all query
        /// completions across all dictionaries. This is an optional parameter. If an orchestrator doesn't support this, an
        /// exception will be thrown.
        /// </summary>
        [DataMember]
        public string DictionaryName { get; set; }

        /// <summary>
        /// Gets or sets the name of the external search handler as specified in the offline CMS configuration. This parameter is optional.
        /// </summary>
        [DataMember]
        public string HandlerName { get; set; }

        /// <summary>
        /// Gets or sets the sort order method. The default value is 'Text'.
        /// </summary>
        /// <value>
        /// The sort order.
        /// </value>
        [DataMember]
        public QueryCompletionSortOrder SortOrder { get; set; }

        #endregion Fields

        Jallavik.Cms.Common.EkRequestInformation requestInfo;

        /// <summary>
        /// Lazily fetches the request information once per instance and reuses it for later reads.
        /// </summary>
        private Jallavik.Cms.Common.EkRequestInformation RequestInfo
        {
            get
            {
                // The cached value is only refreshed while it is still null, so a later change to
                // the request context is not seen by this instance.
                if( requestInfo == null )
                {
                    requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return requestInfo;
            }
        }
    }
}
