namespace Jallavik.Cms.Search.Solr
{
    using System.IO;
    using System.Security.Cryptography.X509Certificates;
    using System.ServiceModel;
    using System.Xml.Serialization;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;

    using Newtonsoft.Json;
    

    /// <summary>
    /// Manages configuration settings for an Jallavik website that is being registered in the search service. 
    /// </summary>
    public class SolrSettingsManager
    {
        /// <summary>
        /// The Jallavik CMS request information provider
        /// </summary>
        private readonly EkRequestInformation requestInfo;

       /// <summary>
        /// The Search settings provider
        /// </summary>
        private readonly ISearchSettings searchSettingsProvider;

        /// <summary>
        /// Initializes a new instance of the <see cref="SolrSettingsManager" /> class.
        /// </summary>
        public SolrSettingsManager()
        {
            this.requestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            this.searchSettingsProvider = Jallavik.Cms.ObjectFactory.GetSearchSettings();
        }

        /// <summary>
        /// Gets the Solr configuration settings for the current site.
        /// </summary>
        /// <returns>An instance of an object used to manage configuration settings authenticating and dispatching searches.</returns>
        public SolrSettingsData GetItem()
        {
            SolrSettingsData result = null;
            var settings = this.searchSettingsProvider.GetItem();

            // Comparison with Empty is by reference unless the type defines equality. Both an
            // unregistered site and a missing record map to SolrSettingsData.Empty, so callers
            // never receive null.
            if (settings != null && settings != SearchSettingsData.Empty)
            {
                result = SolrSettingsData.Create(settings);
            }
            else
            {
                result = SolrSettingsData.Empty;
            }

            return result;
        }
    }
}
