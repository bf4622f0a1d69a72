namespace Jallavik.Cms.BusinessObjects.Search
{
    using System.Configuration;
    using System.Xml;
    using System.Xml.Serialization;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Search;

    /// <summary>
    /// The site's search settings (ObjectFactory.GetSearchSettings): the site's registration with
    /// its search server. They are kept in the site's configuration section "searchSettings",
    /// whose elements are the members of SearchSettingsData (Provider with its endpoint,
    /// credentials, extended configuration and components; ContentSource, UniqueId, Interval,
    /// AdminService, QueryService, Filter, IsActive, ExtendedConfiguration); this class also reads
    /// that section. A site without the section is not registered: GetItem gives
    /// SearchSettingsData.Empty.
    /// </summary>
    public class SearchSettings : CmsBusinessObject, ISearchSettings, IConfigurationSectionHandler
    {
        private const string SectionName = "searchSettings";

        /// <summary>
        /// The section as first read; a changed Web.config starts the site anew.
        /// </summary>
        private static SearchSettingsData settings;

        public SearchSettings() : base() { }
        public SearchSettings(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Gets the search settings of the site.
        /// </summary>
        /// <returns>The settings of the configuration section, or SearchSettingsData.Empty.</returns>
        public SearchSettingsData GetItem()
        {
            return settings ?? (settings = ConfigurationManager.GetSection(SectionName) as SearchSettingsData ?? SearchSettingsData.Empty);
        }

        /// <summary>
        /// Reads the configuration section as a SearchSettingsData; a member the section leaves out
        /// keeps the value a new SearchSettingsData gives it.
        /// </summary>
        object IConfigurationSectionHandler.Create(object parent, object configContext, XmlNode section)
        {
            var serializer = new XmlSerializer(typeof(SearchSettingsData), new XmlRootAttribute(section.Name));
            using (var reader = new XmlNodeReader(section))
            {
                return serializer.Deserialize(reader);
            }
        }
    }
}
