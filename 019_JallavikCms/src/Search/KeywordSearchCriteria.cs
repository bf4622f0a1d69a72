using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// A class derived from SearchCriteria. It is used to contain fields that are relevant to a keyword search.
    /// </summary>
    [Serializable]
    [DataContract]
    public class KeywordSearchCriteria : SearchCriteria
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="KeywordSearchCriteria"/> class.
        /// </summary>
        public KeywordSearchCriteria()
        {
            // Query text defaults to empty rather than null.
            QueryText = string.Empty;
            // ImplicitAnd defaults to true.
            ImplicitAnd = true;
        }

        /// <summary>
        /// Gets or sets the query text.
        /// </summary>
        /// <value>
        /// The query text.
        /// </value>
        [DataMember]
        public string QueryText { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [implicit and].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [implicit and]; otherwise, <c>false</c>.
        /// </value>
        [DataMember]
        public bool ImplicitAnd { get; set; }
    }
}
