namespace Jallavik.Cms.Search.Solr.Client
{
    using System.Runtime.Serialization;

    /// <summary>
    /// A spell completion JSON response from the SOLR web service.
    /// </summary>
    [DataContract]
    public class SolrJsonQueryCompletionResponse
    {
        #region Public Properties

        /// <summary>
        /// Gets or sets the query completion result.
        /// </summary>
        /// <value>The query completion result.</value>
        [DataMember(Name = "QueryCompletionResult")]
        public SolrJsonQueryCompletionResult QueryCompletionResult
        {
            get;
            set;
        }

        #endregion
    }
}
