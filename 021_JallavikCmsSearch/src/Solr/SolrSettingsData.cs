namespace Jallavik.Cms.Search.Solr
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Search.Contracts.Solr;

    /// <summary>
    /// Defines configuration settings for an Jallavik website that is to be registered in the search service.
    /// </summary>
    /// <remarks>
    /// You can retrieve values by calling <see cref="SolrSettingsManager.GetItem()"/>.
    /// </remarks>
    public class SolrSettingsData
    {
        /// <summary>
        /// Shared singleton. Its setters are private except QueryPropositionComponent, which is
        /// public, so a caller could change that component for every user of Empty.
        /// </summary>
        private static readonly SolrSettingsData empty;

        static SolrSettingsData()
        {
            // The empty list and empty component are set so code reading Empty need not check
            // those members for null. IdField and CoreId stay null.
            empty = new SolrSettingsData() 
            { 
                QueryService = string.Empty, 
                HighlightFields = new List<string>(), 
                QueryPropositionComponent = new QueryPropositionComponent() 
            };    
        }

        /// <summary>
        /// Gets an instance of <see cref="SolrSettingsData"/> that represents configuration settings.
        /// </summary>
        /// <param name="settings">Configuration settings for a Search Extension provider.</param>
        /// <returns>A new instance of <see cref="SolrSettingsData"/>.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="settings"/> is null.</exception>
        /// <exception cref="ArgumentException"><paramref name="settings"/> has no provider.</exception>
        public static SolrSettingsData Create(SearchSettingsData settings)
        {
            if (settings == null)
            {
                throw new ArgumentNullException("settings");
            }

            if (settings.Provider == null)
            {
                throw new ArgumentException("Settings must have a 'Provider'.");
            }

            SolrSettingsData result = new SolrSettingsData();

            result.CoreId = settings.ContentSource;
            result.QueryService = settings.QueryService;

            // Without extended configuration, IdField, HighlightFields and
            // QueryPropositionComponent remain null, unlike in Empty.
            if (!string.IsNullOrWhiteSpace(settings.Provider.ExtendedConfiguration))
            {
                var extended = Contracts.Solr.SolrExtendedConfiguration.FromXml(settings.Provider.ExtendedConfiguration);

                result.IdField = extended.IdField;
                result.HighlightFields = extended.Highlighting;
                result.QueryPropositionComponent = extended.QueryPropositionComponent;
            }

            return result;
        }

        /// <summary>
        /// Gets an empty instance of <see cref="SolrSettingsData"/>.
        /// </summary>
        public static SolrSettingsData Empty
        {
            get
            {
                return empty;
            }
        }

        /// <summary>
        /// Gets the name of the unique document identifier set for storing Jallavik CMS content in communicating with the Search Farm or Solr core.
        /// </summary>
        /// <value>The ID field.</value>
        public string IdField { get; private set; }

        /// <summary>
        /// Gets the address of the query service that this website will use for issuing queries and requests against to the Search Farm.
        /// </summary>
        public string QueryService { get; private set; }

        /// <summary>
        /// Gets the highlight fields.
        /// </summary>
        public List<string> HighlightFields { get; private set; }

        /// <summary>
        /// Gets the GUID of the content source the Search Farm is to communicate with when storing or querying for Jallavik CMS content.
        /// </summary>
        public string CoreId { get; private set; }

        /// <summary>
        /// Gets or sets the query proposition component associated with these search settings.
        /// </summary>
        /// <value>The query proposition component.</value>
        public QueryPropositionComponent QueryPropositionComponent { get; set; }
    }
}
