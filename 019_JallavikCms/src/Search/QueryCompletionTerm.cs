using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents a single completion item.
    /// </summary>
    [Serializable, DataContract]
    public class QueryCompletionTerm
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="QueryCompletionTerm"/> class.
        /// </summary>
        public QueryCompletionTerm()
        {
            // Defaults to an empty string, so a term built without a value never has a null
            // Completion.
            Completion = string.Empty;
        }

        /// <summary>
        /// The text of a single completion match.
        /// </summary>
        [DataMember]
        public string Completion
        {
            get;
            set;
        }
    }
}
