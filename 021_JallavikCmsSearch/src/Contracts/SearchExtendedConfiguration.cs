namespace Jallavik.Cms.Search.Contracts
{
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// The site's extended search configuration, stored as XML with the search settings: the
    /// endpoints of the query suggestion and query statistics services.
    /// </summary>
    [Serializable]
    [XmlRoot("SearchExtendedConfiguration")]
    public class SearchExtendedConfiguration : ExtendedConfiguration
    {
        [XmlElement("QuerySuggestionServiceEndpoint")]
        public string QuerySuggestionServiceEndpoint { get; set; }

        [XmlElement("QueryStatisticsServiceEndpoint")]
        public string QueryStatisticsServiceEndpoint { get; set; }

        public static SearchExtendedConfiguration FromXml(string xml)
        {
            return Deserialize<SearchExtendedConfiguration>(xml);
        }
    }
}
