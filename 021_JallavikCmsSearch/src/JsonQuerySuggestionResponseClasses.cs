namespace Jallavik.Cms.Search
{
    using System.Collections.Generic;
    using Newtonsoft.Json;

    /// <summary>
    /// Contains the top level response
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class JsonQuerySuggestionResponse
    {
        public JsonQuerySuggestionResponse()
        {
            // Created up front so a reply missing this section still gives a non-null object.
            QuerySuggestionForCultureResult = new JsonQuerySuggestionForCultureResult();
        }

        /// <summary>
        /// Contains a section of the JSON response that holds the query suggestions
        /// </summary>
        [JsonProperty("QuerySuggestionForCultureResult")]
        public JsonQuerySuggestionForCultureResult QuerySuggestionForCultureResult { get; set; }
    }

    /// <summary>
    /// Contains a collection of suggestions
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class JsonQuerySuggestionForCultureResult
    {
        public JsonQuerySuggestionForCultureResult()
        {
            // Empty by default so callers can enumerate without a null check when the reply omits
            // suggestions.
            Suggestions = new List<string>();
        }

        /// <summary>
        /// The individual search suggestions
        /// </summary>
        [JsonProperty("Suggestions")]
        public List<string> Suggestions { get; set; }
    }
}
