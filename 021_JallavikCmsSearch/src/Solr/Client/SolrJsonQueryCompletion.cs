namespace Jallavik.Cms.Search.Solr.Client
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Data for a spell check response from the SOLR web service.
    /// </summary>
    [DataContract]
    public class SolrJsonQueryCompletion
    {
        #region Public Properties

        /// <summary>
        /// Gets or sets the suggestion.
        /// </summary>
        /// <value>The suggestion.</value>
        [DataMember(Name = "Suggestion")]
        public string Suggestion
        {
            get;
            set;
        }

        #endregion
    }
}
