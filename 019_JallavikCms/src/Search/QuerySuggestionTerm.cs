using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents a single suggestion item.
    /// </summary>
    [Serializable, DataContract]
    public class QuerySuggestionTerm
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="QuerySuggestionTerm"/> class.
        /// </summary>
        public QuerySuggestionTerm()
        {
            // Defaults to an empty string, so a term built without a value never has a null
            // Suggestion.
            Suggestion = string.Empty;
        }

        /// <summary>
        /// The text of a single suggestion match.
        /// </summary>
        [DataMember]
        public string Suggestion
        {
            get;
            set;
        }
    }
}
