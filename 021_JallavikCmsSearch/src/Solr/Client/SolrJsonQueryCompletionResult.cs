namespace Jallavik.Cms.Search.Solr.Client
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// The result of a spell check response, from the SOLR web service.
    /// </summary>
    [DataContract]
    public class SolrJsonQueryCompletionResult
    {
        #region Public Properties

        /// <summary>
        /// Gets or sets the query completions.
        /// </summary>
        /// <value>The query completions.</value>
        [DataMember(Name = "QueryCompletions")]
        public List<SolrJsonQueryCompletion> QueryCompletions
        {
            get;
            set;
        }

        #endregion
    }
}
